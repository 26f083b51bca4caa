/*
 * Declares the property cells used for column data. Each class derives from a base property type
 * that fixes the kind of value held: integer, double, string, object, a nullable option from a
 * values list, an enum, or a specialised type such as ElPropTKnobs. The derived class gives that
 * value its own type. Five classes add members: ElColPropEvCENumComEvLinks publishes bounds,
 * ElColPropSwtCooId exposes a column, and ElColPropPowerTag, ElColPropFitting and ElColPropCoil
 * capture a TColType through their constructor. The other classes have empty bodies, so all their
 * behaviour comes from their base type, and apart from the two bounds no static state exists here.
 */
namespace dalviVo
{
    /// <summary>
    /// These three cells share the ElPropInt base but are separate types, so each value can be told
    /// apart by its class rather than by a key or position.
    /// </summary>
    public class ElColPropEngCoord : ElPropInt {}

    public class ElColPropEngCooDev : ElPropInt {}

    public class ElColPropEngCooTyp : ElPropInt {}

    /// <summary>
    /// Start of power delivery - 0: at request 1: permanent
    /// </summary>
    public class ElColPropEngStart : ElPropInt {}

    /// <summary>
    /// Generator type (see ElColDataEngine.GetEngineConstructors)
    /// </summary>
    public class ElColPropEngType : ElPropInt {}

    /// <summary>
    /// Generator power (in kW)
    /// </summary>
    public class ElColPropEngSiz : ElPropDbl {}

    /// <summary>
    /// The lamp type is held as an integer, while the companion ElColPropMrgLamps holds its lamps
    /// as a string, so the two cells are read and written through different base types.
    /// </summary>
    public class ElColPropMrgLampType : ElPropInt { }

    /// <summary>
    /// The lamps which are used
    /// </summary>
    public class ElColPropMrgLamps : ElPropStr { }

    /// <summary>
    /// ElColPropRbxBus, Net and ModId are integer cells, whereas ElColPropRbxSwt and
    /// ElColPropRbxOut are string cells, so the latter two carry text rather than numeric
    /// identifiers.
    /// </summary>
    public class ElColPropRbxBus : ElPropInt {}

    public class ElColPropRbxNet : ElPropInt {}

    public class ElColPropRbxModId : ElPropInt { }

    public class ElColPropRbxSwt : ElPropStr {}

    public class ElColPropRbxOut : ElPropStr {}

    public class ElColPropUsrPow : ElPropDbl {}

    /// <summary>
    /// Icc is stored as a double, while the hybrid cell below is an integer, so any on/off or mode
    /// reading of it works on whole numbers.
    /// </summary>
    public class ElColPropInverterIcc : ElPropDbl { }

    public class ElColPropInverterHybrid : ElPropInt { }

    /// <summary>
    /// Four separate double cells rather than one shared type, so each coefficient keeps its own
    /// type identity even though all hold the same kind of value.
    /// </summary>
    public class ElColPropUsrKu : ElPropDbl { }
    public class ElColPropUsrKc : ElPropDbl { }
    public class ElColPropUsrKe : ElPropDbl { }
    public class ElColPropUsrCosPhi : ElPropDbl { }

    public class ElColPropUsrMaxDv : ElPropDbl { }

    public class ElColPropUsrCppTyp : ElPropInt { }

    /// <summary>
    /// Within this group only ElColPropUsrCppLen is a double; the load-distribution and temperature
    /// cells hold integers.
    /// </summary>
    public class ElColPropUsrCppLoaDist : ElPropInt {}

    public class ElColPropUsrCppLen : ElPropDbl {}

    public class ElColPropUsrCppTemp : ElPropInt {}

    /// <summary>
    /// Integer, double and string bases are mixed through this block; changing a cell's base would
    /// change the kind of value it can hold and every place that reads it.
    /// </summary>
    public class ElColPropPhasesBal : ElPropInt {}
    public class ElColPropPowNactMain : ElPropInt {}
    public class ElColPropPowNactRsrv : ElPropInt {}
    public class ElColPropPowLinIcc : ElPropDbl {} 
    public class ElColPropPowLinDv : ElPropDbl {} 
    public class ElColPropPowLinPhiCc : ElPropDbl {} 
    public class ElColPropPowLinContrP : ElPropDbl {}   
    public class ElColPropPowTraFam : ElPropStr {}
    public class ElColPropPowTraTyp : ElPropInt {}
    public class ElColPropPowTraScc : ElPropDbl {}
    public class ElColPropPowTraSn : ElPropDbl {}
    public class ElColPropPowTraUcc : ElPropDbl {}
    public class ElColPropPowTraPcu : ElPropDbl {}
    public class ElColPropPowGenXsub : ElPropDbl {}
    public class ElColPropPowGenXo : ElPropDbl {}
    public class ElColPropPowGenP : ElPropDbl {}
    public class ElColPropUsrCppModId : ElPropInt {}
    public class ElColPropUsrCppPosId : ElPropInt {}
    public class ElColPropUsrCppIP : ElPropInt {}
    public class ElColPropUsrCanTap : ElPropInt {}
    public class ElColPropFuseTypId : ElPropInt {}
    public class ElColPropFuseModId : ElPropInt {}
    public class ElColPropPsuTypId : ElPropInt {}
    public class ElColPropPsuModId : ElPropInt {}
    public class ElColPropSpcTypId : ElPropInt {}
    public class ElColPropSpcModId : ElPropInt {}
    public class ElColPropSpcQty : ElPropInt {}
    public class ElColPropSelfLampQty : ElPropInt {}
    public class ElColPropSelfLampVersion : ElPropStr {}
    public class ElColPropSelfLampType : ElPropStr {}
    public class ElColPropSelfLampAutonomy : ElPropStr {}
    /// <summary>
    /// The distance type is an integer while ElColPropSelfLampDistance is a string, so the distance
    /// text is not parsed into a number by these types.
    /// </summary>
    public class ElColPropSelfLampDistanceType : ElPropInt {}
    public class ElColPropSelfLampDistance : ElPropStr {}
    public class ElColPropSelfLampId : ElPropInt {}
    public class ElColPropEvLinkDC : ElPropInt {}
    public class ElColPropEvLinkCom : ElPropInt {}
    public class ElColPropEvLinkMID : ElPropInt {}
    public class ElColPropEvLinkProtTyp : ElPropInt {}
    public class ElColPropEvLinkModId : ElPropInt {}

    /// <summary>
    /// Holds a nullable EvCEBalanceMode taken from a values list, so null is a possible value
    /// alongside the enum members.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    public class ElColPropEvCECom : ValuesListProp<EvCEBalanceMode?> { }

    /// <summary>
    /// Integer cell that also exposes a lower and an upper bound for the count it holds.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    public class ElColPropEvCENumComEvLinks : ElPropInt
    {
        /// <summary>
        /// Declared static readonly rather than const, so the value is read at run time and
        /// assemblies compiled against it see a changed bound without being recompiled.
        /// </summary>
        public static readonly int MIN = 0;
        public static readonly int MAX = 1000;
    }

    /// <summary>
    /// Total power is held as a double, unlike the count cell above, so fractional values are kept.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    public class ElColPropEvCETotalPowComEvLinks : ElPropDbl { }

    /// <summary>
    /// Value type is int?, so a null selection can be stored alongside the integer options.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    /// <summary>
    /// Contains the selected model option (managed advanced, static or simple)
    /// </summary>
    public class ElColPropEvCEModel : ValuesListProp<int?> { }

    /// <summary>
    /// The limit is held as a string, so any conversion to a number happens outside this type.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    /// <summary>
    /// Value limit given by customer
    /// </summary>
    public class ElColPropEvCEPowerLimit : ElPropStr { }

    /// <summary>
    /// Three distinct string cell types, so each of the three names can be addressed separately by
    /// its class.
    /// </summary>
    public class ElColPropColName : ElPropStr { }
    public class ElColPropColName2 : ElPropStr { }
    public class ElColPropColName3 : ElPropStr { }
    public class ElColPropCriticalLine : ElPropInt { }
    public class ElColPropColLockedMark : ElPropInt { }
    public class ElColPropSpdRod : ElPropInt { }
    public class ElColPropSpdTyp1 : ElPropInt { }
    public class ElColPropSpdLim : ElPropInt { }
    public class ElColPropSpdRisk : ElPropInt { }
    public class ElColPropSpdModId : ElPropInt { }
    public class ElColPropSwtCutTyp : ElPropInt { }
    public class ElColPropSwtDifTyp : ElPropInt { }

    public class ElColPropSwtDifTypPreferML : ElPropInt { }

    public class ElColPropIsoDifTyp : ElPropInt { }

    public class ElColPropCntTyp : ElPropInt { }

    public class ElColPropSwtFuseType : ElPropInt { }
    public class ElColPropSwtFuseBaseId : ElPropInt { }
    public class ElColPropSwtFuseBaseAux : ElPropInt { }
    public class ElColPropSwtFuseDisconnectorId : ElPropInt { }
    public class ElColPropSwtFuseDisconnectorAux : ElPropInt { }
    public class ElColPropSwtFusePolId : ElPropInt { }

    public class ElColPropSwtFuseLinkSize : ElPropStr { }

    public class ElColPropSwtFuseId : ElPropInt { }
    public class ElColPropSwtRulId : ElPropInt { }
    /// <summary>
    /// Integer cell that also exposes a column of type TElColData through CoordCol.
    /// </summary>
    public class ElColPropSwtCooId : ElPropInt
    {
        /// <summary>
        /// IgnoreDataMember keeps CoordCol out of data-contract serialization, and the private
        /// setter means only code inside this class can assign it.
        /// </summary>
        [System.Runtime.Serialization.IgnoreDataMember]
        public TElColData CoordCol { get; private set; }
    }
    public class ElColPropSwtSelCron : ElPropInt { }
    public class ElColPropSwtSelDif : ElPropInt { }
    public class ElColPropSwtUpsCoord : ElPropInt { }

    /// <summary>
    /// Uses ElPropTSwtId as its base instead of ElPropInt, so its value type comes from that
    /// specialised base.
    /// </summary>
    public class ElColPropSwtId : ElPropTSwtId { }
    public class ElColPropSwtAppLink : ElPropInt { }
    public class ElColPropSwtPolId : ElPropInt { }

    public class ElColPropSwtCutId : ElPropInt { }

    public class ElColPropSwtDigitalMods : ElPropInt { }
    public class ElColPropSwtCutRelId : ElPropInt { }
    public class ElColPropSwtCutSizId : ElPropInt { }
    public class ElColPropSwtCutRgIoId : ElPropInt { }

    /// <summary>
    /// ElPropTKnobs backs four cells in this file: this one, ElColPropSwtCutRgM, ElColPropSwtDifSet
    /// and ElColPropIsoDifSet.
    /// </summary>
    public class ElColPropSwtCutRgT : ElPropTKnobs { }

    public class ElColPropSwtCutRgM : ElPropTKnobs { }
    public class ElColPropSwtCutTrId : ElPropInt { }
    public class ElColPropSwtCutTsdId : ElPropInt { }
    public class ElColPropSwtCutIiId : ElPropInt { }
    public class ElColPropSwtCutTgId : ElPropInt { }
    public class ElColPropSwtCutEngClsId : ElPropInt { }
    public class ElColPropSwtDifId : ElPropInt { }
    public class ElColPropSwtDifToroidType : ElPropStr { }
    public class ElColPropSwtDifToroidId : ElPropInt { }

    public class ElColPropSwtDifClsId : ElPropInt { }

    public class ElColPropSwtDifSet : ElPropTKnobs { }

    public class ElColPropSwtDifCat : ElPropInt { }

    public class ElColPropSwtDifTdnId : ElPropInt { }

    public class ElColPropSwtExe : ElPropInt { }
    public class ElColPropSwtCmd : ElPropInt { }
    public class ElColPropSwtActi9Com : ElPropInt { }
    public class ElColPropSwtAux : ElPropInt { }
    public class ElColPropSwtCom : ElPropInt { }
    public class ElColPropSwtAuxCom : ElPropInt { }

    /// <summary>
    /// IsReference = true makes the data-contract serializer preserve object identity, so an
    /// instance referenced several times in a graph is written once and later occurrences refer
    /// back to it.
    /// </summary>
    [System.Runtime.Serialization.DataContract(IsReference = true)]
    public class ElColPropPowerTag : ElPropInt
    {
        /// <summary>
        /// DataMember on a private field still includes it in the data contract, so the type passed
        /// to the constructor survives a round trip.
        /// </summary>
        [System.Runtime.Serialization.DataMember]
        private TColType objType;

        /// <summary>
        /// This is the only constructor, so code creating a power tag must supply a TColType;
        /// deserialization through the data-contract serializer does not call constructors and
        /// restores the field from data instead.
        /// </summary>
        public ElColPropPowerTag(TColType _objType)
        {
            objType = _objType;
        }
    }

    public class ElColPropSwtAclReg : ElPropDbl { }

    public class ElColPropSwtMldId : ElPropInt { }

    public class ElColPropFuseDesc : ElPropStr { }
    public class ElColPropDischargerDesc : ElPropStr { }
    public class ElColPropNeutralDesc : ElPropStr { }

    public class ElColPropIsoTypId : ElPropInt { }

    /// <summary>
    /// Uses ElPropTIsoId as its base, in the same way ElColPropSwtId uses ElPropTSwtId.
    /// </summary>
    public class ElColPropIsoId : ElPropTIsoId { }
    public class ElColPropIsoPolID : ElPropInt { }
    public class ElColPropIsoDifClsId : ElPropInt { }
    public class ElColPropIsoDifSet : ElPropTKnobs { }
    public class ElColPropIsoDifCat : ElPropInt { }

    public class ElColPropIsoSizId : ElPropInt { }
    public class ElColPropIsoExe : ElPropInt { }
    public class ElColPropIsoCmd : ElPropInt { }
    public class ElColPropIsoAux : ElPropInt { }
    public class ElColPropIsoAuxCom : ElPropInt { }
    public class ElColPropTransferPactHMI : ElPropInt { }
    public class ElColPropTransferPactCartridges : ElPropInt { }
    public class ElColPropEngStarter : ElPropInt { }

    /// <summary>
    /// Stores both a choice id and the TColType being fitted; both private fields are data members,
    /// so both are serialized with reference tracking enabled.
    /// </summary>
    [System.Runtime.Serialization.DataContract(IsReference = true)]
    public class ElColPropFitting : ElPropInt
    {
        [System.Runtime.Serialization.DataMember]
        private int choiceId;

        [System.Runtime.Serialization.DataMember]
        private TColType objToFit;

        /// <summary>
        /// Both values are fixed at construction and this class exposes no setter for them.
        /// </summary>
        public ElColPropFitting(int _choiceId, TColType _objToFit)
        {
            choiceId = _choiceId;
            objToFit = _objToFit;
        }
    }

    /// <summary>
    /// Same pattern as ElColPropFitting but with only the TColType being fitted, captured in the
    /// constructor and kept as a data member.
    /// </summary>
    [System.Runtime.Serialization.DataContract(IsReference = true)]
    public class ElColPropCoil : ElPropInt
    {
        [System.Runtime.Serialization.DataMember]
        private TColType objToFit;

        public ElColPropCoil(TColType _objToFit)
        {
            objToFit = _objToFit;
        }
    }

    public class ElColPropCntKnxConn : ElPropInt { }
    public class ElColPropCntModId : ElPropInt { }
    public class ElColPropCntActi9Com : ElPropInt { }
    public class ElColPropCntAuxCom : ElPropInt { }

    public class ElColPropCntCat : ElPropInt { }
    public class ElColPropCntPolId : ElPropInt { }
    /// <summary>
    /// Current values here and the min/max pair below are doubles, while ElColPropCntTerId is an
    /// integer identifier.
    /// </summary>
    public class ElColPropCntIn : ElPropDbl { }
    public class ElColPropCntTerId : ElPropInt { }
    public class ElColPropCntTerInMin : ElPropDbl { }
    public class ElColPropCntTerInMax : ElPropDbl { }
    public class ElColPropCntTerIn : ElPropDbl { }

    public class ElColPropKnxCntId : ElPropInt { }
    /// <summary>
    /// ElPropObj base, so the value held is not narrowed to a number or string by this type.
    /// </summary>
    public class ElColPropCntKnxAct : ElPropObj { }

    public class ElColPropCblMetalId : ElPropInt { }
    public class ElColPropCblLen : ElPropDbl { }
    public class ElColPropCblTemp : ElPropInt { }
    public class ElColPropCblTempUnderground : ElPropInt { }
    public class ElColPropCblTypId : ElPropInt { }
    public class ElColPropCblCoaId : ElPropInt { }
    public class ElColPropCblCPR : ElPropInt { }
    public class ElColPropCblMarkId : ElPropInt { }
    public class ElColPropCblPosId : ElPropInt { }
    public class ElColPropCblLayId : ElPropInt { }
    public class ElColPropCblLayOth : ElPropInt { }
    public class ElColPropCblLayers : ElPropInt { }
    public class ElColPropCblK7Id : ElPropInt { }
    public class ElColPropCblK8Id : ElPropInt { }
    public class ElColPropCblKs : ElPropDbl { }
    public class ElColPropCblOptPE : ElPropInt { }
    /// <summary>
    /// Three cells share the ElPropTCblSect base, so all three section values use the same
    /// specialised value type.
    /// </summary>
    public class ElColPropCblSecF : ElPropTCblSect { }
    public class ElColPropCblSecN : ElPropTCblSect { }
    public class ElColPropCblSecP : ElPropTCblSect { }


    public class ElColPropCblPowLoaDist : ElPropInt { }
    public class ElColPropCblPowModId : ElPropInt { }

    public class ElColPropCblPowPosId : ElPropInt { }
    public class ElColPropCblPowIP : ElPropInt { }


    /// <summary>
    /// Autonomy and reserve factor are double cells, so fractional values are kept.
    /// </summary>
    public class ElColPropSocAutonomy : ElPropDbl { }
    public class ElColPropSocReserveK : ElPropDbl { }

    public class ElColPropUpsMod : ElPropInt { }
    public class ElColPropUpsAn : ElPropDbl { }
    public class ElColPropSocAn : ElPropDbl { }
    public class ElColPropSocMaxFeeders : ElPropInt { }
    /// <summary>
    /// Battery type and ElColPropUpsBatt are strings, while ElColPropUpsTime and ElColPropUpsTHDI
    /// are integers.
    /// </summary>
    public class ElColPropUpsBattType : ElPropStr { }
    public class ElColPropUpsTime : ElPropInt { }
    public class ElColPropUpsBatt : ElPropStr { }
    public class ElColPropUpsTHDI : ElPropInt { }

    /// <summary>
    /// Cellule pour coView associée au cos phi de la charge UPS
    /// </summary>
    public class ElColPropUpsCosPhi : ElPropDbl { }

    /// <summary>
    /// Nombre de carte réseau dans l'UPS
    /// </summary>
    public class ElColPropUpsNetworkCard : ElPropInt { }

    /// <summary>
    /// Nombre de carte avec contact sec dans l'UPS
    /// </summary>
    public class ElColPropUpsContactCard : ElPropInt { }

    /// <summary>
    /// Plain integer cell with no members of its own.
    /// </summary>
    public class ElColPropIQHelper : ElPropInt { }

    /// <summary>
    /// Holds an AFDDType value through the EnumValueProp base, so the cell is restricted to that
    /// enum's type.
    /// </summary>
    [System.Reflection.Obfuscation(Exclude = true)]
    /// <summary>
    /// Cell for coDif corresponding to the AFDD type
    /// </summary>
    public class ElColPropDifAFDDTyp : EnumValueProp<AFDDType> { }

}
