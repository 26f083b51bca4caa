/*
 * A named, serializable, ordered list of TElPlnData plants that raises PropertyChanged. Adding a
 * plant takes it out of the Root's PlantsNotInAGroup list, and removing one puts it back. Each add
 * or remove also recomputes whether the group mixes plant types, and a change to that flag asks
 * Root to refresh its own aggregate flag. Root is null until a TElPlantGroups sets it, and until
 * then the unassigned-list bookkeeping is skipped.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// IsReference keeps object identity, so a plant or group reached twice in the graph is written
    /// once and restored as one shared instance.
    /// </summary>
    [DataContract(IsReference = true)]
    public class TElPlantGroup : INotifyPropertyChanged
    {
        /// <summary>
        /// Root stays null until the owning TElPlantGroups assigns it, either when the group is
        /// added to Groups or in UpdateAll.
        /// </summary>
        public TElPlantGroup(String name)
        {
            Root = null;
            Name = name;
        }
        /// <summary>
        /// Used by MovePlant to pick the direction in which a plant is shifted by one slot.
        /// </summary>
        public enum Direction {Up, Down};

        /// <summary>
        /// Back-reference to the owning collection; it is used to keep PlantsNotInAGroup and the
        /// aggregate flag in step.
        /// </summary>
        [DataMember]
        public TElPlantGroups Root { get; set; }

        [DataMember]
        private string name = "";

        public string Name 
        { 
            get => name; 
            set 
            {
                // PropertyChanged is raised only on an actual change, so assigning the same name
                // again is silent.
                if (value != name)
                {
                    name = value;
                    NotifyPropertyChanged(nameof(Name));
                }
            }
        }



        [DataMember]
        private ObservableCollection<TElPlnData> plants = new ObservableCollection<TElPlnData>();
        /// <summary>
        /// Returns the live collection. Changing it directly skips the PlantsNotInAGroup and
        /// type-flag updates that AddPlant and RemovePlant perform.
        /// </summary>
        public ObservableCollection<TElPlnData> Plants
        {
            get
            {
                return plants;
            }

        }

        /// <summary>
        /// A cached result of UpdateContainsSeveralPlantsTypes; it is not kept current by direct
        /// edits to Plants.
        /// </summary>
        [DataMember]
        private bool containsSeveralPlantsTypes = false;
        public bool ContainsSeveralPlantsTypes
        {
            get => containsSeveralPlantsTypes;
            private set
            {
                if(value != containsSeveralPlantsTypes)
                {
                    containsSeveralPlantsTypes = value;
                    // The field is assigned before this call, so when Root scans the groups it
                    // already sees this group's new value. Passing false stops Root from
                    // re-running every group's update and recursing back here.
                    Root?.UpdateGroupsWithSeveralPlantsTypes(false);
                    NotifyPropertyChanged(nameof(ContainsSeveralPlantsTypes));
                }
            }
        }

        /// <summary>
        /// There is no check for duplicates or for membership in another group, so the same plant
        /// can end up listed twice. Removing it from an unassigned list it is not in has no effect.
        /// </summary>
        public void AddPlant(TElPlnData pln)
        {
            if (Root != null) Root.PlantsNotInAGroup.Remove(pln);
            plants.Add(pln);
            UpdateContainsSeveralPlantsTypes();
        }
        /// <summary>
        /// Does nothing if the plant is not in this group, so Root's unassigned list is never given
        /// a plant from outside the group.
        /// </summary>
        public void RemovePlant(TElPlnData pln)
        {
            if (plants.Contains(pln))
            {
                plants.Remove(pln);
                if (Root != null)
                    Root.PlantsNotInAGroup.Add(pln);
                UpdateContainsSeveralPlantsTypes();
            }
        }

        /// <summary>
        /// Example: with plants [A,B,C], moving B Up turns index 1 into Move(1,0), giving [B,A,C].
        /// Moving A Up or C Down does nothing, and a plant that is not in the list (index -1) is
        /// ignored.
        /// </summary>
        public void MovePlant(TElPlnData pln, Direction dir)
        {
            int index = plants.IndexOf(pln);

            if (index >= 0)
            {
                switch(dir)
                {
                    case Direction.Up:
                        {
                            if(index >0)
                            {
                                plants.Move(index, index - 1);
                            }
                            break;
                        }
                    case Direction.Down:
                        {
                            if(index < plants.Count - 1)
                            {
                                plants.Move(index, index + 1);
                            }
                            break;
                        } 
                }
            }
        }

        /// <summary>
        /// The first plant's type is the reference. Example: types [X,X,Y] make
        /// TestContainJustPlanType(X) false, so the flag becomes true. An empty group is false.
        /// </summary>
        public void UpdateContainsSeveralPlantsTypes()
        {
            if (plants.Count > 0)
            {
                TElPlnData firstwantedType = plants.First();
                ContainsSeveralPlantsTypes = !TestContainJustPlanType(firstwantedType.type);
            }
            else
            {
                ContainsSeveralPlantsTypes = false;
            }

        }

        /// <summary>
        /// Stops at the first plant whose type differs from t. An empty group returns true.
        /// </summary>
        public bool TestContainJustPlanType(PlantType t)
        {
            foreach (TElPlnData pln in plants)
            {
                if (pln.type != t)
                {
                    return false;
                }
            }
            return true;
        }


        public event PropertyChangedEventHandler PropertyChanged;

        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }

        }

    }
}
