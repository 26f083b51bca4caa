using System.Runtime.Serialization;
using System.Collections.ObjectModel;

namespace dalviVo
{
    //è la classe delle unità centrali
    [DataContract(IsReference = true)]
    public class HVACMachine : HVACContainer
    {
        //è lo scatolone dell'unità centrale
        //contiene user selectet busses e device


        //set dei bus consentiti dalla unità centrale
        [DataMember]
        private HvacBus userSelectedBusses;
        //lista di device per l'unita centrale
        [DataMember]
        private ObservableCollection<HVACDevice> devices;

        /// <summary>
        /// Readonly, but the serializer can still fill it when loading.
        /// </summary>
        [DataMember]
        private readonly HvacUsage usage;
    }
}
