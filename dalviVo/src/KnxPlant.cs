using System.Runtime.Serialization;

namespace dalviVo
{
    // ############################
    // KnxPlant

    /// <summary>
    /// Summary description for KnxPlant.
    /// </summary>
    [DataContract(IsReference = true)]
    public class KnxPlant : KnxItem
    {
        /// <summary>
        /// Links the plant item to its container data.
        /// </summary>
        [DataMember]
        public TElPlnData ContainerPlant { get; set; }
    }
}
