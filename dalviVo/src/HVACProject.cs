/*
 * Groups a project's serialized state: containers, container views, view connections, a building
 * grid, a templateClone flag and a TElPrjData; reference preservation keeps shared objects single
 * after a round trip.
 */
using dalviVo.HVACView;
using System.Collections.ObjectModel;
using System.Runtime.Serialization;

namespace dalviVo
{       
    [DataContract(IsReference = true)]
    public class HVACProject
    {
        [DataMember]
        private ObservableCollection<HVACContainer> nodes;

        [DataMember]
        private ObservableCollection<HVACContainerView> nodesViews;
        [DataMember]
        private ObservableCollection<HVACContainerViewConnection> nodesViewConnections;
        [DataMember]
        private HVACBuildingGrid buildingGrid;

        [DataMember]
        private bool templateClone;

        [DataMember]
        public TElPrjData btProject;
    }
}
