/*
 * Keeps a project's plant groups and a list of plants that belong to no group, and keeps the two
 * consistent. The constructor subscribes to Groups changes. Through that subscription, added
 * groups get Root pointed here, and removed or replaced groups give their plants back to the
 * unassigned list. Every change then recomputes GroupsWithSeveralPlantsTypes from the groups' own
 * flags. After a project loads, UpdateAll restores group roots, takes plants of excluded types out
 * of groups, rebuilds the unassigned list from prj.GetFlatPlnList and refreshes all flags.
 * FixHandler re-attaches the change handler on instances whose constructor did not run.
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
    [DataContract(IsReference = true)]
    public class TElPlantGroups : INotifyPropertyChanged
    {

        /// <summary>
        /// The subscription made here is what keeps group Root links and the unassigned list
        /// updated as Groups changes.
        /// </summary>
        public TElPlantGroups(TElPrjData p)
        {
            prj = p;
            groups.CollectionChanged += groups_CollectionChanged;
        }

        /// <summary>
        /// The project whose GetFlatPlnList supplies every plant that may be grouped or unassigned.
        /// </summary>
        [DataMember]
        TElPrjData prj;

        [DataMember]
        private ObservableCollection<TElPlantGroup> groups = new ObservableCollection<TElPlantGroup>();
        public ObservableCollection<TElPlantGroup> Groups => groups;

        /// <summary>
        /// True when at least one group reports ContainsSeveralPlantsTypes.
        /// </summary>
        [DataMember]
        bool groupsWithSeveralPlantsTypes = false;
        public bool GroupsWithSeveralPlantsTypes
        {
            get => groupsWithSeveralPlantsTypes;
            private set
            {
                if( value != groupsWithSeveralPlantsTypes)
                {
                    groupsWithSeveralPlantsTypes = value;
                    NotifyPropertyChanged(nameof(GroupsWithSeveralPlantsTypes));
                }
            }
        }
        /// <summary>
        /// With force set, every group first recomputes its own flag, and each group whose flag
        /// changes calls back here with force false. The second loop is not under the if and always
        /// runs, so the final assignment settles the result from the groups' current flags.
        /// </summary>
        public void UpdateGroupsWithSeveralPlantsTypes(bool force = false)
        {
            bool tmp = false;
            if (force)
                foreach (TElPlantGroup group in groups)
                    group.UpdateContainsSeveralPlantsTypes();
        
                foreach (TElPlantGroup group in groups)
                {
                    if (group.ContainsSeveralPlantsTypes)
                    {
                        tmp = true;
                        break;
                    }
                }
            GroupsWithSeveralPlantsTypes = tmp;
        }

        /// <summary>
        /// Plants that may be grouped but are in no group. It is rebuilt by UpdatePlantNotInAGroup
        /// and edited by group AddPlant and RemovePlant and by the Groups change handler.
        /// </summary>
        [DataMember]
        private ObservableCollection<TElPlnData> plantsNotInAGroup = new ObservableCollection<TElPlnData>();

        public ObservableCollection<TElPlnData> PlantsNotInAGroup => plantsNotInAGroup;

        /// <summary>
        /// DataContractSerializer does not run constructors, so a deserialized instance has no
        /// handler on Groups until this runs. Calling it on a constructed instance adds a second
        /// subscription, and each change is then handled twice.
        /// </summary>
        public void FixHandler()
        {
            groups.CollectionChanged += groups_CollectionChanged;

        }

        /// <summary>
        /// Computed fresh without touching plantsNotInAGroup. Unlike UpdatePlantNotInAGroup it does
        /// not filter with PlantCanStayInAGroup, and Except returns distinct plants only.
        /// </summary>
        public List<TElPlnData> GetAllPlantNotInAGroup()
        {
            var p = groups.SelectMany(g => g.Plants).ToList();
            return prj.GetFlatPlnList.Except(p).ToList();
        }

        /// <summary>
        /// Clears the list, gathers every grouped plant, then adds each allowed project plant that
        /// is not among them, in GetFlatPlnList order. The Contains lookup is a linear scan for
        /// each plant.
        /// </summary>
        public void UpdatePlantNotInAGroup()
        {
            plantsNotInAGroup.Clear();

            List< TElPlnData> l = new List<TElPlnData>();
            foreach (TElPlantGroup group in groups)
            {
                l.AddRange(group.Plants);
            }
            var listplants = prj.GetFlatPlnList.Where(x => PlantCanStayInAGroup(x)).ToList();

            foreach (TElPlnData pln in listplants)
            {
                if (!l.Contains(pln))
                {
                    plantsNotInAGroup.Add(pln);
                }
            }
        }

        
        /// <summary>
        /// Null and any type inside either inclusive PlantType range are rejected. This relies on
        /// the enum's declaration order, so moving enum members changes which plants are allowed.
        /// </summary>
        private bool PlantCanStayInAGroup(TElPlnData plant)
        {
            if(plant == null) { return false; }

            PlantType type = plant.type;

            //we make sure that non-plant object are not in a group
            if ((type >= PlantType.PNOTE_BEGIN && type <= PlantType.PNOTE_END) || (type >= PlantType.PNO_PHOTOVOLTAICPLANT && type <= PlantType.PNO_SCREENNOTE)) 
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Needed after loading so that each group's AddPlant and RemovePlant reach this instance's
        /// unassigned list.
        /// </summary>
        private void FixChildrenRoots()
        {
            foreach (TElPlantGroup g in groups)
            {
                g.Root = this;
            }
        }
        /// <summary>
        /// The ToList calls take snapshots, so removing plants does not change a collection while
        /// it is being enumerated. The first pass calls RemovePlant, which clears an excluded plant
        /// and its children out of any group; the list itself is rebuilt later by
        /// UpdatePlantNotInAGroup. The second pass moves excluded plants out of their groups.
        /// </summary>
        private void FixPlantThatCanNoLongerStayInAGroup()
        {
            plantsNotInAGroup?.Where(x => !PlantCanStayInAGroup(x)).ToList().ForEach(x => {
                RemovePlant(x);
            }); 


            groups?.SelectMany(x => x.Plants).Where(x => !PlantCanStayInAGroup(x)).ToList().ForEach(x =>
            {
                GetGroupForPlant(x)?.RemovePlant(x);
            });
        }

        /// <summary>
        /// Should be called after the whole project was loaded
        /// </summary>
        public void UpdateAll()
        {

            // Order matters: roots must be set before the group removals in the next step can
            // reach plantsNotInAGroup. The rebuild then drops the excluded plants from that list
            // again, and the forced update refreshes every flag.
            FixChildrenRoots();
            FixPlantThatCanNoLongerStayInAGroup();
            UpdatePlantNotInAGroup();
            UpdateGroupsWithSeveralPlantsTypes(true);
        }

        /// <summary>
        /// Removes pln from the first group that contains it, then recurses into its children, so a
        /// whole subtree leaves the groups. Plants in no group are skipped, but their children are
        /// still visited.
        /// </summary>
        public void RemovePlant(TElPlnData pln)
        {
            TElPlantGroup g = null;
            foreach (TElPlantGroup group in groups)
            {
                if (group.Plants.Contains(pln))
                {
                    g = group;
                    break;
                }
            }
            if(g != null)
            {
                g.RemovePlant(pln);
            }
            foreach (TElPlnData child in pln.children)
                RemovePlant(child);
        }

        /// <summary>
        /// handler for group changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void groups_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            // Plants of removed or replaced groups return to the unassigned list. A Reset, as
            // raised by Clear, matches neither branch, so plants of cleared groups are not
            // returned.
            if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Remove ||
                e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Replace)
            {
                foreach (TElPlantGroup group in e.OldItems)
                {
                    foreach (TElPlnData pln in group.Plants)
                    {
                        plantsNotInAGroup.Add(pln);
                    }
                    groups.Remove(group);
                }
            }
            if (e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Add ||
                e.Action == System.Collections.Specialized.NotifyCollectionChangedAction.Replace)
            {
                // Setting Root lets the new group's AddPlant and RemovePlant keep this instance's
                // unassigned list updated.
                foreach (TElPlantGroup group in e.NewItems)
                {
                    group.Root = this;
                }
            }
            // Runs after every change, including Move and Reset, and forces each group to
            // recompute its flag.
            UpdateGroupsWithSeveralPlantsTypes(true);
        }

        /// <summary>
        /// Returns the first group listing pln, or null when no group holds it.
        /// </summary>
        public TElPlantGroup GetGroupForPlant(TElPlnData pln)
        {
            foreach (TElPlantGroup group in groups)
            {
                foreach (TElPlnData p in group.Plants)
                {
                    if(p==pln) return group;
                }
            }
            return null;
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
