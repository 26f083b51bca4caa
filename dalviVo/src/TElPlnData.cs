/*
 * A board node of a project tree that is stored with a DataContract serializer: it holds name
 * strings, column links, a parent link, a children collection and a long run of per-board property
 * objects. Both the constructor and the OnDeserialized hook call Init, so the property objects are
 * filled on either path. GetFlatPlnList walks the children recursively to list every descendant.
 * Settable state properties raise PropertyChanged through OnPropertyChanged, and all but
 * TyplicalSchematics do so only when the value really changes.
 */
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// Serialized as a reference, so a board shared by parent, children and groups is written once
    /// and restored as one object.
    /// </summary>
    [DataContract(IsReference = true)]
    public class TElPlnData : IElObject, IContainsTypicalSchematics, INotifyPropertyChanged
    {
        [DataMember] public string reference;

        [DataMember] public string name;

        /// <summary>
        /// Not serialized, so a loaded board reads 0 here until code sets it again.
        /// </summary>
        [IgnoreDataMember] public int NumComEvLinks;

        [DataMember] public TElColData cols;
        /// <summary>
        /// Neither the constructor nor Init assigns these two lists, so they are null after
        /// construction and after loading until set.
        /// </summary>
        [IgnoreDataMember] public List<TElColData> EvLinkColumns { get; set; }
        [IgnoreDataMember] public List<TElColData> EvCEColumns { get; set; }
        /// <summary>
        /// Set to null by the constructor; because the class is serialized as a reference, a loaded
        /// value is the shared project object.
        /// </summary>
        [DataMember] public TElPrjData prjData;

        /// <summary>
        /// A null parent marks a root board, which is exactly what IsRootPlant tests.
        /// </summary>
        [DataMember] public TElPlnData parent;

        /// <summary>
        /// Both start null in the constructor; connIdx and connIdx2 hold the matching indexes and
        /// start at -1.
        /// </summary>
        [DataMember] public TElColData connCol, connCol2;

        [DataMember] public ObservableCollection<TElPlnData> children;

        [DataMember] public int connIdx, connIdx2;

        /// <summary>
        /// A new board gets PAN_PRISMASET from the constructor; a loaded board takes the stored
        /// value, because the constructor is not run then.
        /// </summary>
        [DataMember] public PlantType type;

        /// <summary>
        /// Not a data member, so the state is not saved and reads 0 after loading.
        /// </summary>
        int conState;
        public int ConState
        {
            get { return conState; }
            set
            {
                // Assigning the current value is silent; only a real change raises
                // PropertyChanged.
                if(value != conState)
                {
                    conState = value;
                    OnPropertyChanged(nameof(ConState));
                }
            }
        }

        /// <summary>
        /// Like conState, it is not saved and reads 0 after loading.
        /// </summary>
        int locState;
        public int LocState
        {
            get { return locState; }
            set
            {
                if (value != locState)
                {
                    locState = value;
                    OnPropertyChanged(nameof(LocState));
                }
            }
        }

        /// <summary>
        /// The empty-string initializer only applies to new boards; deserialization skips field
        /// initializers, so a file without this member leaves it null, and Init does not refill it.
        /// </summary>
        [DataMember]
        public string typicalSch = string.Empty;

        /// <summary>
        /// Not saved; after loading it stays at its default until assigned through the property.
        /// </summary>
        TPowLineSource powLineSource;
        [IgnoreDataMember]
        public TPowLineSource PowLineSource
        {
            get { return powLineSource; }
            set
            {
                if (value != powLineSource)
                {
                    powLineSource = value;
                    OnPropertyChanged(nameof(PowLineSource));
                }
            }
        }

        [DataMember] public string barIcc;

        [DataMember] public string barIn;
        [DataMember] public string frame;

        [DataMember] public string ip;
        [DataMember] public string insulationCls;

        /// <summary>
        /// New boards start at 1, but this field is not a data member and initializers are skipped
        /// on load, so a loaded board reads 0 here.
        /// </summary>
        private int barLevels = 1;

        [IgnoreDataMember]
        public int BarLevels
        {
            get => barLevels;
            private set
            {
                if (value != barLevels)
                {
                    barLevels = value;
                    OnPropertyChanged(nameof(BarLevels));
                }
            }
        }

        /// <summary>
        /// The property below carries the data member, so the serializer writes and reads the list
        /// through its getter and setter, not through this field.
        /// </summary>
        [IgnoreDataMember]
        private List<TypicalItem> typlicalSchematics;
        [DataMember]
        public List<TypicalItem> TyplicalSchematics
        {
            get
            {

                return typlicalSchematics;
            }
            // Unlike the other setters, this raises PropertyChanged on every assignment, even when
            // the same list is set again; a null assigned later is only replaced when Init runs.
            set
            {
                typlicalSchematics = value;
                OnPropertyChanged(nameof(TyplicalSchematics));
            }
        }

        /// <summary>
        /// Holds the FireProtection value only as of the last save or load; between those it can
        /// differ from fireProtection.
        /// </summary>
        [DataMember] public bool serializationStatusFireProtection;

        bool fireProtection;
        public bool FireProtection
        {
            get => fireProtection;
            private set 
            {
                if(value != fireProtection)
                {
                    fireProtection = value;
                    OnPropertyChanged(nameof(FireProtection));
                }
            }
        }

        /// <summary>
        /// The field itself is the data member, so loading sets it directly and no notification is
        /// raised.
        /// </summary>
        [DataMember]
        bool photoVoltaic;
        public bool PhotoVoltaic
        {
            get => photoVoltaic;
            set
            {
                if (value != photoVoltaic)
                {
                    photoVoltaic = value;
                    OnPropertyChanged(nameof(PhotoVoltaic));
                }
            }
        }

        #region ElPlnPropPlnLockedMark
        /// <summary>
        /// Each property object below is created by Init when it is null, so after construction or
        /// loading none of them is null unless code assigns null later.
        /// </summary>
        [DataMember] public ElPlnPropPlnLockedMark plnLockedMark;
        #endregion

        #region ElPlnPropUsrKu1
        [DataMember] public ElPlnPropUsrKu1 usrKu1;
        #endregion

        #region ElPlnPropUsrKc1
        [DataMember] public ElPlnPropUsrKc1 usrKc1;
        #endregion

        #region ElPlnPropUsrKe1
        [DataMember] public ElPlnPropUsrKe1 usrKe1;
        #endregion

        #region ElPlnPropUsrMaxDv1
        [DataMember] public ElPlnPropUsrMaxDv1 usrMaxDv1;
        #endregion

        #region ElPlnPropRbxBus1
        [DataMember] public ElPlnPropRbxBus1 rbxBus1;
        #endregion

        #region ElPlnPropSwtRulId1
        [DataMember] public ElPlnPropSwtRulId1 swtRulId1;
        #endregion

        #region ElPlnPropSwtMaxMod1
        [DataMember] public ElPlnPropSwtMaxMod1 swtMaxMod1;
        #endregion

        #region ElPlnPropSwtMaxSca1
        [DataMember] public ElPlnPropSwtMaxSca1 swtMaxSca1;
        #endregion

        #region ElPlnPropSwtMinSca1
        [DataMember] public ElPlnPropSwtMinSca1 swtMinSca1;
        #endregion

        #region ElPlnPropSwtNoPN1
        [DataMember] public ElPlnPropSwtNoPN1 swtNoPN1;
        #endregion

        #region ElPlnPropSwtCutRelId1
        [DataMember] public ElPlnPropSwtCutRelId1 swtCutRelId1;
        #endregion

        #region ElPlnPropSwtCutRelId801
        [DataMember] public ElPlnPropSwtCutRelId801 swtCutRelId801;
        #endregion

        #region ElPlnPropSwtKSize1
        [DataMember] public ElPlnPropSwtKSize1 swtKSize1;
        #endregion;

        #region ElPlnPropSwtFrcDif1
        [DataMember] public ElPlnPropSwtFrcDif1 swtFrcDif1;
        #endregion

        #region ElPlnPropSwtDifClsId1
        [DataMember] public ElPlnPropSwtDifClsId1 swtDifClsId1;
        #endregion

        #region ElPlnPropSwtActi9Com1
        [DataMember] public ElPlnPropSwtActi9Com1 swtActi9Com1;
        #endregion

        #region ElPlnPropCntFNPolId1
        [DataMember] public ElPlnPropCntFNPolId1 cntFNPolId1;
        #endregion

        #region ElPlnPropCblMetalId1
        [DataMember] public ElPlnPropCblMetalId1 cblMetalId1;
        #endregion

        #region ElPlnPropCblTemp1
        [DataMember] public ElPlnPropCblTemp1 cblTemp1;
        #endregion

        #region ElPlnPropCblTempUnderground1
        [DataMember] public ElPlnPropCblTempUnderground1 cblTempUnderground1;
        #endregion

        #region ElPlnPropCblTypId1
        [DataMember] public ElPlnPropCblTypId1 cblTypId1;
        #endregion

        #region ElPlnPropCblCoaId1

        [DataMember] public ElPlnPropCblCoaId1 cblCoaId1;
        #endregion

        #region ElPlnPropCblCPR1
        [DataMember] public ElPlnPropCblCPR1 cblCPR1;
        #endregion

        #region ElPlnPropCblMarkId1
        [DataMember] public ElPlnPropCblMarkId1 cblMarkId1;
        #endregion

        #region ElPlnPropCblPosId1
        [DataMember] public ElPlnPropCblPosId1 cblPosId1;
        #endregion

        #region ElPlnPropCblSecInv1
        [DataMember] public ElPlnPropCblSecInv1 cblSecInv1;
        #endregion

        #region ElPlnPropCblMaxPar1
        [DataMember] public ElPlnPropCblMaxPar1 cblMaxPar1;
        #endregion

        #region ElPlnPropCblOptPE
        [DataMember] public ElPlnPropCblOptPE cblOptPE1;
        #endregion

        /// <summary>
        /// Called before serialisation
        /// </summary>
        /// <param name="context"></param>
        [OnSerializing]
        internal void OnSerializingMethod(StreamingContext context)
        {
            // FireProtection's field is not a data member, so its value is copied to this member
            // just before writing and read back after loading.
            serializationStatusFireProtection = this.fireProtection;
        }

        /// <summary>
        /// Fills every property object that is still null; safe to run twice because existing
        /// values are kept. Loaded files that lack a member come back null here.
        /// </summary>
        void Init()
        {
            typlicalSchematics = typlicalSchematics ?? new List<TypicalItem>();

            plnLockedMark = plnLockedMark ?? new ElPlnPropPlnLockedMark();

            usrKu1 = usrKu1 ?? new ElPlnPropUsrKu1();

            usrKc1 = usrKc1 ?? new ElPlnPropUsrKc1();

            usrKe1 = usrKe1 ?? new ElPlnPropUsrKe1();

            usrMaxDv1 = usrMaxDv1 ?? new ElPlnPropUsrMaxDv1();

            rbxBus1 = rbxBus1 ?? new ElPlnPropRbxBus1();

            swtRulId1 = swtRulId1 ?? new ElPlnPropSwtRulId1();

            swtMaxMod1 = swtMaxMod1 ?? new ElPlnPropSwtMaxMod1();

            swtMaxSca1 = swtMaxSca1 ?? new ElPlnPropSwtMaxSca1();

            swtMinSca1 = swtMinSca1 ?? new ElPlnPropSwtMinSca1();

            swtNoPN1 = swtNoPN1 ?? new ElPlnPropSwtNoPN1();

            swtCutRelId1 = swtCutRelId1 ?? new ElPlnPropSwtCutRelId1();

            swtCutRelId801 = swtCutRelId801 ?? new ElPlnPropSwtCutRelId801();

            swtKSize1 = swtKSize1 ?? new ElPlnPropSwtKSize1();

            swtFrcDif1 = swtFrcDif1 ?? new ElPlnPropSwtFrcDif1();

            swtDifClsId1 = swtDifClsId1 ?? new ElPlnPropSwtDifClsId1();

            swtActi9Com1 = swtActi9Com1 ?? new ElPlnPropSwtActi9Com1();

            cntFNPolId1 = cntFNPolId1 ?? new ElPlnPropCntFNPolId1();

            cblMetalId1 = cblMetalId1 ?? new ElPlnPropCblMetalId1();

            cblTemp1 = cblTemp1 ?? new ElPlnPropCblTemp1();

            cblTempUnderground1 = cblTempUnderground1 ?? new ElPlnPropCblTempUnderground1();

            cblTypId1 = cblTypId1 ?? new ElPlnPropCblTypId1();

            cblCoaId1 = cblCoaId1 ?? new ElPlnPropCblCoaId1();

            cblCPR1 = cblCPR1 ?? new ElPlnPropCblCPR1();

            cblMarkId1 = cblMarkId1 ?? new ElPlnPropCblMarkId1();

            cblPosId1 = cblPosId1 ?? new ElPlnPropCblPosId1();

            cblSecInv1 = cblSecInv1 ?? new ElPlnPropCblSecInv1();

            cblMaxPar1 = cblMaxPar1 ?? new ElPlnPropCblMaxPar1();

            cblOptPE1 = cblOptPE1 ?? new ElPlnPropCblOptPE();
        }

        /// <summary>
        /// Called after deserialization
        /// </summary>
        /// <param name="context"></param>
        [OnDeserialized]
        public void OnDeserialized(StreamingContext context)
        {
            // The serializer does not run the constructor, so Init is needed here to replace
            // members missing from older files.
            Init();
            // Restores the value copied in OnSerializingMethod; the private setter is bypassed, so
            // no change notification is raised.
            fireProtection = serializationStatusFireProtection;

        }

        public TElPlnData()
        {
            Init();

            // The chained assignment sets both strings to empty; a loaded board keeps the stored
            // strings instead.
            name = reference = "";
            cols = null;
            prjData = null;

            connCol = null;
            connCol2 = null;

            // -1 marks a board with no connection index.
            connIdx = connIdx2 = -1;
            // Both fields are already 0 here, so these setters see no change and raise no
            // notification.
            ConState = 0;
            LocState = 0;

            type = PlantType.PAN_PRISMASET;

            // Children always start as a non-null collection, so GetFlatPlnList can iterate
            // without checks.
            children = new ObservableCollection<TElPlnData>();
        }

        /// <summary>
        /// True only while parent is null; it is computed on each read and not stored.
        /// </summary>
        [IgnoreDataMember]
        public bool IsRootPlant => parent == null;

        /// <summary>
        /// Returns false whatever the board's FireProtection value is.
        /// </summary>
        [IgnoreDataMember]
        public bool HasFireProtectedFeeders
        {
            get
            {
                return false;
            }
        }


        /// <summary>
        /// Always false for a board, whatever its children or columns hold.
        /// </summary>
        [IgnoreDataMember]
        public bool IsEmpty => false;

        /// <summary>
        /// Each read returns a new, empty collection; adding to it changes nothing on the board.
        /// </summary>
        [IgnoreDataMember]
        public ObservableCollection<TElColData> GetFlatColList => new ObservableCollection<TElColData>(new List<TElColData>());

        /// <summary>
        /// Pre-order walk that leaves out this board itself: for A with children B and C, where B
        /// has child D, the result is B, D, C.
        /// </summary>
        [IgnoreDataMember]
        public ObservableCollection<TElPlnData> GetFlatPlnList
        {
            get 
            {
                // Each level builds its own list, so a deep tree copies lower levels once per
                // ancestor; the returned collection is a snapshot, not the live children.
                List<TElPlnData> pl = new();
                foreach (TElPlnData plant in children)
                {
                    pl.Add(plant);
                    pl.AddRange(plant.GetFlatPlnList);
                }
                return new ObservableCollection<TElPlnData>(pl);
            }
        }

        [IgnoreDataMember]
        public TElPlnData SchemaUI => this;

        /// <summary>
        /// Throws if cols is null, which is its value after the constructor.
        /// </summary>
        [IgnoreDataMember]
        public IEnumerable UITreeChildren => cols.children;
        /// <summary>
        /// Like UITreeChildren, this dereferences cols, so it also throws while cols is null.
        /// </summary>
        [IgnoreDataMember]
        public IEnumerable UITreeChildrenCbl => cols.GetFlatColList();
        /// <summary>
        /// Returns the live collection, so a bound view sees boards as they are added to or removed
        /// from children.
        /// </summary>
        [IgnoreDataMember]
        public IEnumerable UIPlantTreeChildren => children;
        /// <summary>
        /// SchemaUI and GridValues both return the board itself, so any binding through them edits
        /// this object directly.
        /// </summary>
        [IgnoreDataMember]
        public TElPlnData GridValues => this;
        /// <summary>
        /// Always the empty string, for every board.
        /// </summary>
        [IgnoreDataMember]
        public string LabelProp => "";

        #region data+
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate to a local first keeps the null check and the call on the same
            // snapshot, even if a handler unsubscribes in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
        #endregion
    }
}
