/*
 * Serializable model of a building grid: floor and stairs lines, a ground floor, a roof flag and a
 * link to the owning project. IsReference makes DataContract serialization write an object reached
 * more than once a single time and restore it as a shared reference. For example, if GroundFloor
 * is also in floors, it is written once.
 */
using System.Runtime.Serialization;
using System.Collections.ObjectModel;


namespace dalviVo.HVACView
{
    [DataContract(IsReference = true)]
    public class HVACBuildingGrid
    {
        [DataMember]
        private ObservableCollection<HVACBuildingGridFloor> floors;
        [DataMember]
        private ObservableCollection<HVACBuildingGridStairs> stairs;


        private HVACBuildingGridFloor groundFloor;
        [DataMember]
        public HVACBuildingGridFloor GroundFloor
        {
            get
            { 
                return groundFloor; 
            }

            set
            {
                if (value != groundFloor)
                {
                    HVACBuildingGridFloor oldValue = groundFloor;
                    groundFloor = value;
                }
            }
        }

        private bool hasRoof = false;
        [DataMember]
        public bool HasRoof
        {
            get
            {
                return hasRoof; 
            }
            set
            {
                if (value != hasRoof)
                {
                    hasRoof = value;
                }
            }
        }

        /// <summary>
        /// Not serialized, so it is null after loading until code sets it.
        /// </summary>
        [IgnoreDataMember]
        public HVACProject parent;
    }
}
