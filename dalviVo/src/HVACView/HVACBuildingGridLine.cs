/*
 * Serializable grid lines. The base holds a name, a draggable flag and the owning grid, and floor
 * and stairs lines add a height or a width. DataContract is not inherited, so each subclass
 * carries its own attribute for its extra member to be serialized.
 */
using System.Runtime.Serialization;


namespace dalviVo.HVACView
{
    [DataContract(IsReference = true)]
    public abstract class HVACBuildingGridLineBase
    {
        [DataMember]
        public bool IsDraggable { get; set; } = true;

        [DataMember]
        protected HVACBuildingGrid parent;

        private string name = "";
        [DataMember]
        public string Name
        {
            get
            {
                return name;
            }
            set
            {
                if (value != name)
                {
                    name = value;
                }
            }
        }
    }

    [DataContract(IsReference = true)]
    public class HVACBuildingGridFloor : HVACBuildingGridLineBase
    {
        [DataMember]
        private double height;
    }

    [DataContract(IsReference = true)]
    public class HVACBuildingGridStairs : HVACBuildingGridLineBase
    {
        [DataMember]
        private double width;
    }
}
