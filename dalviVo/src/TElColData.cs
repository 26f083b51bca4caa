/*
 * TElColData is one serializable node in a tree of columns. Each node carries a parent link, a
 * child collection, optional links to panels, and seven stage flags that say which stages the
 * column holds. It also holds a large set of persisted property objects and a group of calculation
 * results that are never serialized. Init fills any property or result object that is still null;
 * the constructor and the post-deserialization hook both call it, so code that reads a property
 * object after creation or after a load does not need a null check. A few read-only properties
 * return the node itself or a child sequence, for binding and tree views.
 */
using System;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace dalviVo
{
	/// <summary>
	/// IsReference = true makes DataContractSerializer write each object once and refer back to it
	/// by id. This keeps the parent and child back-links, and panels referenced from several
	/// columns, as shared instances after a round trip, instead of duplicating them or recursing
	/// without end.
	/// </summary>
	[DataContract(IsReference = true)]
	public class TElColData : IElObject, INotifyPropertyChanged
	{
		/// <summary>
		/// Null on a root node. BarLevelsWithoutLastChildFixUp follows this link upward to count
		/// the depth.
		/// </summary>
		[DataMember]
		public TElColData parent;         // doubly linked tree
		/// <summary>
		/// The constructor sets this to null; it is set only from outside this class.
		/// </summary>
		[DataMember]
		public TElPlnData plnNode;       // doubly linked tree
		/// <summary>
		/// When non-null, UITreeChildren, UITreeChildren2 and UITreeChildrenCbl2 present this
		/// panel's columns instead of this node's own children.
		/// </summary>
		[DataMember]
		public TElPlnData connPln;       // Connected Child Panel
		/// <summary>
		/// Only cleared in the constructor here; no member shown reads it.
		/// </summary>
		[DataMember]
		public TElPlnData connPln2;      // Connected Panel-Bar
		/// <summary>
		/// The constructor creates this collection empty, but Init does not touch it, so after a
		/// load it holds whatever was stored. GetFlatColList and IsEmpty read it directly.
		/// </summary>
		[DataMember]
		public ObservableCollection<TElColData> children;

		/// <summary>
		/// The constructor starts this at ckNon.
		/// </summary>
		[DataMember]
		public TColKind kind;

		/// <summary>
		/// The constructor starts this at dmNone.
		/// </summary>
		[DataMember]
		public TDistrMode distr;

		/// <summary>
		/// This flag and the six Exist flags below start at cNon. IsEmpty treats a column as empty
		/// only when all seven are still cNon.
		/// </summary>
		[DataMember]
		public TColType powExist;

		[DataMember]
		public TColType swtExist;

		[DataMember]
		public TColType ctrExist;

		[DataMember]
		public TColType meaExist;

		[DataMember]
		public TColType cblExist;

		[DataMember]
		public TColType endExist;

		[DataMember]
		public TColType spcExist;

		/// <summary>
		/// The constructor starts this at powGrpNone.
		/// </summary>
		[DataMember]
		public TPowGrp powGrp;

		// status only
		[DataMember]
		public bool reserve;           // tmp status usually set as a result of postpropagation

		/// <summary>
		/// Serialized with the other status members. The constructor does not set it, so a new node
		/// starts with false.
		/// </summary>
		[DataMember]
		public bool specialIntDiff;

		/// <summary>
		/// Has no DataMember attribute, so DataContractSerializer skips it. After a load it keeps
		/// the type default of false, the same value the constructor sets.
		/// </summary>
		public bool usrSumDelayed; // not in Clipboard

		// intermediate results from (COLPROP)
		[IgnoreDataMember]
		public TqEngSiz qEngSiz;       // reset for new propagation

		/// <summary>
		/// Like the other q fields and sum, this is excluded from serialization. After a load it is
		/// null until OnDeserialized runs Init, which gives it a fresh empty instance, so no result
		/// from a previous calculation survives a save and load.
		/// </summary>
		[IgnoreDataMember]
		public TqEngCoo qEngCoo;       // reset for new propagation

		[IgnoreDataMember]
		public TqSwtFil qSwtFil;       // reset for new propagation

		[IgnoreDataMember]
		public TqSwtSel qSwtSel;       // reset for new propagation

		[IgnoreDataMember]
		public TqSwtIcc qSwtIcc;       // reset for new propagation

		[IgnoreDataMember]
		public TqSwtDif qSwtDif;       // reset for new propagation

		[IgnoreDataMember]
		public TqSwtIso qSwtIso;       // reset for new propagation

		[IgnoreDataMember]
		public TqIsoDif qIsoDif;       // reset for new propagation

		[IgnoreDataMember]
		public TqCblLim qCblLim;       // reset for new propagation

		/// <summary>
		/// In a new node the constructor replaces this with a fresh summary whose two balance parts
		/// are zeroed. After a load, Init creates only a bare TColSummary and leaves those parts
		/// unset.
		/// </summary>
		[IgnoreDataMember]
		public TColSummary sum;        // reset for new propagation

		// properties of elenet: SCHEMA
		[DataMember]
		public ElColPropEngCoord engCoord;
		/// <summary>
		/// Each ElColProp field is a persisted property object. DataContractSerializer runs no
		/// constructor, so a member missing from the stored data stays null until Init fills it
		/// with a default instance; this lets files that lack newer members still load.
		/// </summary>
		[DataMember]
		public ElColPropEngCooDev engCooDev;
		[DataMember]
		public ElColPropEngCooTyp engCooTyp;
		[DataMember]
		public ElColPropEngStart engStart;
		[DataMember]
		public ElColPropEngType engType;
		[DataMember]
		public ElColPropEngSiz engSiz;
		[DataMember]
		public ElColPropMrgLampType mrgLampType;
		[DataMember]
		public ElColPropMrgLamps mrgLamps;
		[DataMember]
		public ElColPropRbxBus rbxBus;
		[DataMember]
		public ElColPropRbxNet rbxNet;
		[DataMember]
		public ElColPropRbxModId rbxModId;
		[DataMember]
		public ElColPropRbxSwt rbxSwt;
		[DataMember]
		public ElColPropRbxOut rbxOut;
		[DataMember]
		public ElColPropUsrPow usrPow;
		[DataMember]
		public ElColPropInverterIcc inverterIcc;
		[DataMember]
		public ElColPropInverterHybrid inverterHybrid;
		[DataMember]
		public ElColPropUsrKu usrKu;
		[DataMember]
		public ElColPropUsrKc usrKc;
		[DataMember]
		public ElColPropUsrKe usrKe;
		[DataMember]
		public ElColPropUsrCosPhi usrCosPhi;
		[DataMember]
		public ElColPropUsrMaxDv usrMaxDv;
		[DataMember]
		public ElColPropUsrCppTyp usrCppTyp;
		[DataMember]
		public ElColPropUsrCppLoaDist usrCppLoaDist;
		[DataMember]
		public ElColPropUsrCppLen usrCppLen;
		[DataMember]
		public ElColPropUsrCppTemp usrCppTemp;

		[DataMember]
		public ElColPropSelfLampVersion selfLampVersion;
		[DataMember]
		public ElColPropSelfLampType selfLampType;
		[DataMember]
		public ElColPropSelfLampAutonomy selfLampAutonomy;
		[DataMember]
		public ElColPropSelfLampDistanceType selfLampDistanceType;
		[DataMember]
		public ElColPropSelfLampDistance selfLampDistance;
		[DataMember]
		public ElColPropSelfLampId selfLampId;
		[DataMember]
		public ElColPropSelfLampQty selfLampQty;
		[DataMember]
		public ElColPropEvLinkDC evLinkDC;
		[DataMember]
		public ElColPropEvLinkCom evLinkCom;
		[DataMember]
		public ElColPropEvLinkMID evLinkMID;
		[DataMember]
		public ElColPropEvLinkProtTyp evLinkProtTyp;
		[DataMember]
		public ElColPropEvLinkModId evLinkModId;
		[DataMember]
		public ElColPropEvCECom evCECom;
		[DataMember]
		public ElColPropEvCENumComEvLinks evCENumComEvLinks;
		[DataMember]
		public ElColPropEvCETotalPowComEvLinks evCETotalPowComEvLinks;
		[DataMember]
		public ElColPropEvCEModel evCEModel;
		[DataMember]
		public ElColPropEvCEPowerLimit evCEPowerLimit;
		[DataMember]
		public ElColPropPhasesBal phasesBal;
		[DataMember]
		public ElColPropPowNactMain powNactMain;
		[DataMember]
		public ElColPropPowNactRsrv powNactRsrv;
		[DataMember]
		public ElColPropPowLinIcc powLinIcc;
		[DataMember]
		public ElColPropPowLinDv powLinDv;
		[DataMember]
		public ElColPropPowLinPhiCc powLinPhiCc;
		[DataMember]
		public ElColPropPowLinContrP powLinContrP;
		[DataMember]
		public ElColPropPowTraFam powTraFam;
		[DataMember]
		public ElColPropPowTraTyp powTraTyp;
		[DataMember]
		public ElColPropPowTraScc powTraScc;
		[DataMember]
		public ElColPropPowTraSn powTraSn;
		[DataMember]
		public ElColPropPowTraUcc powTraUcc;
		[DataMember]
		public ElColPropPowTraPcu powTraPcu;
		[DataMember]
		public ElColPropPowGenXsub powGenXsub;
		[DataMember]
		public ElColPropPowGenXo powGenXo;
		[DataMember]
		public ElColPropPowGenP powGenP;
		[DataMember]
		public ElColPropUsrCppModId usrCppModId;
		[DataMember]
		public ElColPropUsrCppPosId usrCppPosId;
		[DataMember]
		public ElColPropUsrCppIP usrCppIP;
		[DataMember]
		public ElColPropUsrCanTap usrCanTap;
		[DataMember]
		public ElColPropFuseTypId fuseTypId;
		[DataMember]
		public ElColPropFuseModId fuseModId;
		[DataMember]
		public ElColPropPsuTypId psuTypId;
		[DataMember]
		public ElColPropPsuModId psuModId;
		[DataMember]
		public ElColPropSpcTypId spcTypId;
		[DataMember]
		public ElColPropSpcModId spcModId;
		[DataMember]
		public ElColPropSpcQty spcQty;
		[DataMember]
		public ElColPropColName colName;

		[DataMember]
		public ElColPropColName2 colName2;

		[DataMember]
		public ElColPropColName3 colName3;

		[DataMember]
		public ElColPropCriticalLine colCritical;

		[DataMember]
		public ElColPropColLockedMark colLockedMark;

		[DataMember]
		public ElColPropSpdRod spdRod;
		[DataMember]
		public ElColPropSpdTyp1 spdTyp1;
		[DataMember]
		public ElColPropSpdLim spdLim;
		[DataMember]
		public ElColPropSpdRisk spdRisk;
		[DataMember]
		public ElColPropSpdModId spdModId;
		[DataMember]
		public ElColPropSwtCutTyp swtCutTyp;
		[DataMember]
		public ElColPropDifAFDDTyp difAFDDTyp;
		[DataMember]
		public ElColPropSwtDifTyp swtDifTyp;
		/// <summary>
		/// Has the same type as swtDifTyp but is a separate instance. actualSwtDifTyp reads this
		/// field, not swtDifTyp.
		/// </summary>
		[DataMember]
		public ElColPropSwtDifTyp newSwtDifTyp;
		[DataMember]
		public ElColPropIsoDifTyp isoDifTyp;
		[DataMember]
		public ElColPropCntTyp cntTyp;
		[DataMember]
		public ElColPropSwtFuseType swtFuseType;
		[DataMember]
		public ElColPropSwtFuseBaseId swtFuseBaseId;
		[DataMember]
		public ElColPropSwtFuseBaseAux swtFuseBaseAux;
		[DataMember]
		public ElColPropSwtFuseDisconnectorId swtFuseDisconnectorId;
		[DataMember]
		public ElColPropSwtFuseDisconnectorAux swtFuseDisconnectorAux;
		[DataMember]
		public ElColPropSwtFusePolId swtFusePolId;
		[DataMember]
		public ElColPropSwtFuseLinkSize swtFuseLinkSize;
		[DataMember]
		public ElColPropSwtFuseId swtFuseId;
		[DataMember]
		public ElColPropSwtRulId swtRulId;
		[DataMember]
		public ElColPropSwtCooId swtCooId;
		[DataMember]
		public ElColPropSwtSelCron swtSelCron;
		[DataMember]
		public ElColPropSwtSelDif swtSelDif;
		[DataMember]
		public ElColPropSwtUpsCoord swtUpsCoord;
		[DataMember]
		public ElColPropSwtId swtId;
		[DataMember]
		public ElColPropSwtAppLink swtAppLink;
		[DataMember]
		public ElColPropSwtPolId swtPolId;
		/// <summary>
		/// Consulted by actualSwtDifTyp only when newSwtDifTyp converts to 1. At that point a value
		/// of 1 here turns the result into 4.
		/// </summary>
		[DataMember]
		public ElColPropSwtDifTypPreferML newSwtDifTypPreferML;
		[DataMember]
		public ElColPropSwtCutId swtCutId;
		[DataMember]
		public ElColPropSwtDigitalMods swtDigitalMods;
		[DataMember]
		public ElColPropSwtCutRelId swtCutRelId;
		[DataMember]
		public ElColPropSwtCutSizId swtCutSizId;
		[DataMember]
		public ElColPropSwtCutRgIoId swtCutRgIoId;
		[DataMember]
		public ElColPropSwtCutRgT swtCutRgT;
		[DataMember]
		public ElColPropSwtCutRgM swtCutRgM;
		[DataMember]
		public ElColPropSwtCutTrId swtCutTrId;
		[DataMember]
		public ElColPropSwtCutTsdId swtCutTsdId;
		[DataMember]
		public ElColPropSwtCutIiId swtCutIiId;
		[DataMember]
		public ElColPropSwtCutTgId swtCutTgId;
		[DataMember]
		public ElColPropSwtCutEngClsId swtCutEngClsId;
		/// <summary>
		/// HasCommunicatingRCDWithoutAFDD converts this to int and uses it as the key into
		/// TMemDB.Instance.tDifMod.
		/// </summary>
		[DataMember]
		public ElColPropSwtDifId swtDifId;
		[DataMember]
		public ElColPropSwtDifToroidType swtDifToroidType;
		[DataMember]
		public ElColPropSwtDifToroidId swtDifToroidId;
		[DataMember]
		public ElColPropSwtDifClsId swtDifClsId;
		[DataMember]
		public ElColPropSwtDifSet swtDifSet;
		[DataMember]
		public ElColPropSwtDifCat swtDifCat;
		[DataMember]
		public ElColPropSwtDifTdnId swtDifTdnId;
		[DataMember]
		public ElColPropSwtExe swtExe;
		[DataMember]
		public ElColPropSwtCmd swtCmd;
		[DataMember]
		public ElColPropSwtActi9Com swtActi9Com;
		[DataMember]
		public ElColPropSwtAux swtAux;
		[DataMember]
		public ElColPropSwtCom swtCom;
		[DataMember]
		public ElColPropSwtAuxCom swtAuxCom;
		/// <summary>
		/// Has the same type as isoPowerTag. Init builds this one with TColType.cSwt and
		/// isoPowerTag with cCtrIso, so each instance knows which stage it belongs to.
		/// </summary>
		[DataMember]
		public ElColPropPowerTag swtPowerTag;
		[DataMember]
		public ElColPropSwtAclReg swtAclReg;
		[DataMember]
		public ElColPropSwtMldId swtMldId;
		/// <summary>
		/// One of three coil objects, together with isoCoil and cntCoil. Each is created by Init
		/// with its own stage type.
		/// </summary>
		[DataMember]
		public ElColPropCoil swtCoil;
		/// <summary>
		/// swtFit1 to swtFit3 share one type. Init gives each a position of 1, 2 or 3 and the cSwt
		/// stage type; starterFit, cntFit and terFit follow the same pattern for their stages.
		/// </summary>
		[DataMember]
		public ElColPropFitting swtFit1;
		[DataMember]
		public ElColPropFitting swtFit2;
		[DataMember]
		public ElColPropFitting swtFit3;
		[DataMember]
		public ElColPropFuseDesc fuseDesc;
		[DataMember]
		public ElColPropDischargerDesc dischargerDesc;
		[DataMember]
		public ElColPropNeutralDesc neutralDesc;
		[DataMember]
		public ElColPropIsoTypId isoTypId;
		[DataMember]
		public ElColPropIsoId isoId;
		[DataMember]
		public ElColPropIsoDifClsId isoDifClsId;
		[DataMember]
		public ElColPropIsoDifSet isoDifSet;
		[DataMember]
		public ElColPropIsoDifCat isoDifCat;
		[DataMember]
		public ElColPropIsoSizId isoSizId;
		[DataMember]
		public ElColPropIsoExe isoExe;
		[DataMember]
		public ElColPropIsoCmd isoCmd;
		[DataMember]
		public ElColPropIsoAux isoAux;
		[DataMember]
		public ElColPropIsoAuxCom isoAuxCom;
		[DataMember]
		public ElColPropPowerTag isoPowerTag;
		[DataMember]
		public ElColPropCoil isoCoil;
		[DataMember]
		public ElColPropTransferPactHMI isoTransferpactHMI;         // boolean, display Transferpact HMI display
		[DataMember]
		public ElColPropTransferPactCartridges isoTransferpactCartridges;         // string, display required Transferpact cartridges' references
		[DataMember]
		public ElColPropIsoPolID isoPolId;                          // string, allows to select a specific pole type
		[DataMember]
		public ElColPropEngStarter engStarter;                 // string, associates an existing starter
		/// <summary>
		/// Init creates the three starter fittings with positions 1 to 3 and stage type cStarter.
		/// </summary>
		[DataMember]
		public ElColPropFitting starterFit1;
		[DataMember]
		public ElColPropFitting starterFit2;
		[DataMember]
		public ElColPropFitting starterFit3;
		[DataMember]
		public ElColPropCntModId cntModId;
		[DataMember]
		public ElColPropCntKnxConn cntKnxConn;
		[DataMember]
		public ElColPropCntActi9Com cntActi9Com;
		[DataMember]
		public ElColPropCntAuxCom cntAuxCom;
		[DataMember]
		public ElColPropCntCat cntCat;
		[DataMember]
		public ElColPropCntPolId cntPolId;
		[DataMember]
		public ElColPropCntIn cntIn;
		[DataMember]
		public ElColPropCoil cntCoil;
		/// <summary>
		/// Init creates the three contactor fittings with positions 1 to 3 and stage type cCtrCnt.
		/// </summary>
		[DataMember]
		public ElColPropFitting cntFit1;
		[DataMember]
		public ElColPropFitting cntFit2;
		[DataMember]
		public ElColPropFitting cntFit3;
		[DataMember]
		public ElColPropCntTerId cntTerId;
		[DataMember]
		public ElColPropCntTerInMin cntTerInMin;
		[DataMember]
		public ElColPropCntTerInMax cntTerInMax;
		[DataMember]
		public ElColPropCntTerIn cntTerIn;
		[DataMember]
		public ElColPropKnxCntId knxCntId;
		[DataMember]
		public ElColPropCntKnxAct cntKnxAct;
		/// <summary>
		/// Init creates the three ter fittings with positions 1 to 3 and stage type cThermRel.
		/// </summary>
		[DataMember]
		public ElColPropFitting terFit1;
		[DataMember]
		public ElColPropFitting terFit2;
		[DataMember]
		public ElColPropFitting terFit3;
		[DataMember]
		public ElColPropCblMetalId cblMetalId;
		[DataMember]
		public ElColPropCblLen cblLen;
		[DataMember]
		public ElColPropCblTemp cblTemp;
		[DataMember]
		public ElColPropCblTempUnderground cblTempUnderground;
		[DataMember]
		public ElColPropCblTypId cblTypId;
		[DataMember]
		public ElColPropCblCoaId cblCoaId;
		[DataMember]
		public ElColPropCblCPR cblCPR;
		[DataMember]
		public ElColPropCblMarkId cblMarkId;
		[DataMember]
		public ElColPropCblPosId cblPosId;
		[DataMember]
		public ElColPropCblLayId cblLayId;
		[DataMember]
		public ElColPropCblLayOth cblLayOth;
		[DataMember]
		public ElColPropCblLayers cblLayers;
		[DataMember]
		public ElColPropCblK7Id cblK7Id;
		[DataMember]
		public ElColPropCblK8Id cblK8Id;
		[DataMember]
		public ElColPropCblKs cblKs;
		[DataMember]
		public ElColPropCblOptPE cblOptPE;
		[DataMember]
		public ElColPropCblSecF cblSecF;
		[DataMember]
		public ElColPropCblSecN cblSecN;
		[DataMember]
		public ElColPropCblSecP cblSecP;
		[DataMember]
		public ElColPropCblPowLoaDist cblPowLoaDist;
		[DataMember]
		public ElColPropCblPowModId cblPowModId;
		[DataMember]
		public ElColPropCblPowPosId cblPowPosId;
		[DataMember]
		public ElColPropCblPowIP cblPowIP;
		[DataMember]
		public ElColPropSocAutonomy socAutonomy;
		[DataMember]
		public ElColPropSocReserveK socReserveK;
		[DataMember]
		public ElColPropUpsMod upsMod;
		[DataMember]
		public ElColPropUpsAn upsAn;
		[DataMember]
		public ElColPropSocAn socAn;
		[DataMember]
		public ElColPropSocMaxFeeders socMaxFeeders;
		[DataMember]
		public ElColPropUpsBattType upsBattType;
		[DataMember]
		public ElColPropUpsTime upsTime;
		[DataMember]
		public ElColPropUpsBatt upsBatt;
		[DataMember]
		public ElColPropUpsTHDI upsTHDI;
		[DataMember]
		public ElColPropUpsCosPhi upsCosPhi;
		[DataMember]
		public ElColPropUpsNetworkCard upsNetworkCard;
		[DataMember]
		public ElColPropUpsContactCard upsContactCard;
		/// <summary>
		/// This is the last property object that Init fills.
		/// </summary>
		[DataMember]
		public ElColPropIQHelper iqSignalAlarms;

		// properties of elnet (ProjectGraphics)

		private double listContainerWidth;


		/// <summary>
		/// Checks only the child count and the seven Exist flags. kind, distr, powGrp, the panel
		/// links and all property objects are ignored. For example, a node with no children whose
		/// swtExist is anything other than cNon is not empty, whatever its other flags hold.
		/// </summary>
		public bool IsEmpty
		{
			get
			{
				return children.Count == 0
					&& powExist == TColType.cNon
					&& swtExist == TColType.cNon
					&& ctrExist == TColType.cNon
					&& meaExist == TColType.cNon
					&& cblExist == TColType.cNon
					&& endExist == TColType.cNon
					&& spcExist == TColType.cNon;
			}
		}

		[IgnoreDataMember]
		public bool isTransferPact
		{
			// True only for the single ctrExist value cTransferPact. Any other control stage, or
			// none, gives false.
			get { return ctrExist == TColType.cTransferPact; }
		}

		[IgnoreDataMember]
		public bool HasCommunicatingRCDWithoutAFDD
		{
			get
			{
				// The && chain short-circuits. The table is checked with ContainsKey before it is
				// indexed, so a swtDifId absent from tDifMod gives false instead of a
				// KeyNotFoundException. If actualSwtDifTyp is not 1, the table is not read at all.
				return this.actualSwtDifTyp == 1
					&& TMemDB.Instance.tDifMod.ContainsKey((int)swtDifId)
					&& TMemDB.Instance.tDifMod[(int)swtDifId].comWithoutAfdd;
			}
		}

		/// <summary>
		/// Every line uses ??, so an object already present, whether deserialized or assigned
		/// earlier, is kept, and only null members get a new default. Calling Init twice therefore
		/// changes nothing the second time.
		/// </summary>
		void Init()
		{
			// These ten transient members are never serialized, so after a load this block always
			// creates all of them anew.
			qEngSiz = qEngSiz ?? new TqEngSiz();
			qEngCoo = qEngCoo ?? new TqEngCoo();
			qSwtFil = qSwtFil ?? new TqSwtFil();
			qSwtSel = qSwtSel ?? new TqSwtSel();
			qSwtIcc = qSwtIcc ?? new TqSwtIcc();
			qSwtDif = qSwtDif ?? new TqSwtDif();
			qSwtIso = qSwtIso ?? new TqSwtIso();
			qIsoDif = qIsoDif ?? new TqIsoDif();
			qCblLim = qCblLim ?? new TqCblLim();
			sum = sum ?? new TColSummary();

			// Persisted members. Here ?? matters, because after a load most of them already hold
			// stored values that must not be replaced.
			engCoord = engCoord ?? new ElColPropEngCoord();
			engCooDev = engCooDev ?? new ElColPropEngCooDev();
			engCooTyp = engCooTyp ?? new ElColPropEngCooTyp();
			engStart = engStart ?? new ElColPropEngStart();
			engType = engType ?? new ElColPropEngType();
			engSiz = engSiz ?? new ElColPropEngSiz();
			mrgLampType = mrgLampType ?? new ElColPropMrgLampType();
			mrgLamps = mrgLamps ?? new ElColPropMrgLamps();
			rbxBus = rbxBus ?? new ElColPropRbxBus();
			rbxNet = rbxNet ?? new ElColPropRbxNet();
			rbxModId = rbxModId ?? new ElColPropRbxModId();
			rbxSwt = rbxSwt ?? new ElColPropRbxSwt();
			rbxOut = rbxOut ?? new ElColPropRbxOut();
			usrPow = usrPow ?? new ElColPropUsrPow();
			inverterIcc = inverterIcc ?? new ElColPropInverterIcc();
			inverterHybrid = inverterHybrid ?? new ElColPropInverterHybrid();
			usrKu = usrKu ?? new ElColPropUsrKu();
			usrKc = usrKc ?? new ElColPropUsrKc();
			usrKe = usrKe ?? new ElColPropUsrKe();
			usrCosPhi = usrCosPhi ?? new ElColPropUsrCosPhi();
			usrMaxDv = usrMaxDv ?? new ElColPropUsrMaxDv();
			usrCppTyp = usrCppTyp ?? new ElColPropUsrCppTyp();
			usrCppLoaDist = usrCppLoaDist ?? new ElColPropUsrCppLoaDist();
			usrCppLen = usrCppLen ?? new ElColPropUsrCppLen();
			usrCppTemp = usrCppTemp ?? new ElColPropUsrCppTemp();

			selfLampVersion = selfLampVersion ?? new ElColPropSelfLampVersion();
			selfLampType = selfLampType ?? new ElColPropSelfLampType();
			selfLampAutonomy = selfLampAutonomy ?? new ElColPropSelfLampAutonomy();
			selfLampDistanceType = selfLampDistanceType ?? new ElColPropSelfLampDistanceType();
			selfLampDistance = selfLampDistance ?? new ElColPropSelfLampDistance();
			selfLampId = selfLampId ?? new ElColPropSelfLampId();
			selfLampQty = selfLampQty ?? new ElColPropSelfLampQty();
			evLinkDC = evLinkDC ?? new ElColPropEvLinkDC();
			evLinkCom = evLinkCom ?? new ElColPropEvLinkCom();
			evLinkMID = evLinkMID ?? new ElColPropEvLinkMID();
			evLinkProtTyp = evLinkProtTyp ?? new ElColPropEvLinkProtTyp();
			evLinkModId = evLinkModId ?? new ElColPropEvLinkModId();
			evCECom = evCECom ?? new ElColPropEvCECom();
			evCENumComEvLinks = evCENumComEvLinks ?? new ElColPropEvCENumComEvLinks();
			evCETotalPowComEvLinks = evCETotalPowComEvLinks ?? new ElColPropEvCETotalPowComEvLinks();
			evCEModel = evCEModel ?? new ElColPropEvCEModel();
			evCEPowerLimit = evCEPowerLimit ?? new ElColPropEvCEPowerLimit();
			phasesBal = phasesBal ?? new ElColPropPhasesBal();
			powNactMain = powNactMain ?? new ElColPropPowNactMain();
			powNactRsrv = powNactRsrv ?? new ElColPropPowNactRsrv();
			powLinIcc = powLinIcc ?? new ElColPropPowLinIcc();
			powLinDv = powLinDv ?? new ElColPropPowLinDv();
			powLinPhiCc = powLinPhiCc ?? new ElColPropPowLinPhiCc();
			powLinContrP = powLinContrP ?? new ElColPropPowLinContrP();
			powTraFam = powTraFam ?? new ElColPropPowTraFam();
			powTraTyp = powTraTyp ?? new ElColPropPowTraTyp();
			powTraScc = powTraScc ?? new ElColPropPowTraScc();
			powTraSn = powTraSn ?? new ElColPropPowTraSn();
			powTraUcc = powTraUcc ?? new ElColPropPowTraUcc();
			powTraPcu = powTraPcu ?? new ElColPropPowTraPcu();
			powGenXsub = powGenXsub ?? new ElColPropPowGenXsub();
			powGenXo = powGenXo ?? new ElColPropPowGenXo();
			powGenP = powGenP ?? new ElColPropPowGenP();
			usrCppModId = usrCppModId ?? new ElColPropUsrCppModId();
			usrCppPosId = usrCppPosId ?? new ElColPropUsrCppPosId();
			usrCppIP = usrCppIP ?? new ElColPropUsrCppIP();
			usrCanTap = usrCanTap ?? new ElColPropUsrCanTap();
			fuseTypId = fuseTypId ?? new ElColPropFuseTypId();
			fuseModId = fuseModId ?? new ElColPropFuseModId();
			psuTypId = psuTypId ?? new ElColPropPsuTypId();
			psuModId = psuModId ?? new ElColPropPsuModId();
			spcTypId = spcTypId ?? new ElColPropSpcTypId();
			spcModId = spcModId ?? new ElColPropSpcModId();
			spcQty = spcQty ?? new ElColPropSpcQty();
			colName = colName ?? new ElColPropColName();
			colName2 = colName2 ?? new ElColPropColName2();
			colName3 = colName3 ?? new ElColPropColName3();
			colCritical = colCritical ?? new ElColPropCriticalLine();
			colLockedMark = colLockedMark ?? new ElColPropColLockedMark();
			spdRod = spdRod ?? new ElColPropSpdRod();
			spdTyp1 = spdTyp1 ?? new ElColPropSpdTyp1();
			spdLim = spdLim ?? new ElColPropSpdLim();
			spdRisk = spdRisk ?? new ElColPropSpdRisk();
			spdModId = spdModId ?? new ElColPropSpdModId();
			swtCutTyp = swtCutTyp ?? new ElColPropSwtCutTyp();
			difAFDDTyp = difAFDDTyp ?? new ElColPropDifAFDDTyp();
			swtDifTyp = swtDifTyp ?? new ElColPropSwtDifTyp();
			// Gets its own instance even though swtDifTyp above has the same type, so changing one
			// does not affect the other.
			newSwtDifTyp = newSwtDifTyp ?? new ElColPropSwtDifTyp();
			isoDifTyp = isoDifTyp ?? new ElColPropIsoDifTyp();
			cntTyp = cntTyp ?? new ElColPropCntTyp();
			swtFuseType = swtFuseType ?? new ElColPropSwtFuseType();
			swtFuseBaseId = swtFuseBaseId ?? new ElColPropSwtFuseBaseId();
			swtFuseBaseAux = swtFuseBaseAux ?? new ElColPropSwtFuseBaseAux();
			swtFuseDisconnectorId = swtFuseDisconnectorId ?? new ElColPropSwtFuseDisconnectorId();
			swtFuseDisconnectorAux = swtFuseDisconnectorAux ?? new ElColPropSwtFuseDisconnectorAux();
			swtFusePolId = swtFusePolId ?? new ElColPropSwtFusePolId();
			swtFuseLinkSize = swtFuseLinkSize ?? new ElColPropSwtFuseLinkSize();
			swtFuseId = swtFuseId ?? new ElColPropSwtFuseId();
			swtRulId = swtRulId ?? new ElColPropSwtRulId();
			swtCooId = swtCooId ?? new ElColPropSwtCooId();
			swtSelCron = swtSelCron ?? new ElColPropSwtSelCron();
			swtSelDif = swtSelDif ?? new ElColPropSwtSelDif();
			swtUpsCoord = swtUpsCoord ?? new ElColPropSwtUpsCoord();
			swtId = swtId ?? new ElColPropSwtId();
			swtAppLink = swtAppLink ?? new ElColPropSwtAppLink();
			swtPolId = swtPolId ?? new ElColPropSwtPolId();
			newSwtDifTypPreferML = newSwtDifTypPreferML ?? new ElColPropSwtDifTypPreferML();
			swtCutId = swtCutId ?? new ElColPropSwtCutId();
			swtDigitalMods = swtDigitalMods ?? new ElColPropSwtDigitalMods();
			swtCutRelId = swtCutRelId ?? new ElColPropSwtCutRelId();
			swtCutSizId = swtCutSizId ?? new ElColPropSwtCutSizId();
			swtCutRgIoId = swtCutRgIoId ?? new ElColPropSwtCutRgIoId();
			swtCutRgT = swtCutRgT ?? new ElColPropSwtCutRgT();
			swtCutRgM = swtCutRgM ?? new ElColPropSwtCutRgM();
			swtCutTrId = swtCutTrId ?? new ElColPropSwtCutTrId();
			swtCutTsdId = swtCutTsdId ?? new ElColPropSwtCutTsdId();
			swtCutIiId = swtCutIiId ?? new ElColPropSwtCutIiId();
			swtCutTgId = swtCutTgId ?? new ElColPropSwtCutTgId();
			swtCutEngClsId = swtCutEngClsId ?? new ElColPropSwtCutEngClsId();
			swtDifId = swtDifId ?? new ElColPropSwtDifId();
			swtDifToroidType = swtDifToroidType ?? new ElColPropSwtDifToroidType();
			swtDifToroidId = swtDifToroidId ?? new ElColPropSwtDifToroidId();
			swtDifClsId = swtDifClsId ?? new ElColPropSwtDifClsId();
			swtDifSet = swtDifSet ?? new ElColPropSwtDifSet();
			swtDifCat = swtDifCat ?? new ElColPropSwtDifCat();
			swtDifTdnId = swtDifTdnId ?? new ElColPropSwtDifTdnId();
			swtExe = swtExe ?? new ElColPropSwtExe();
			swtCmd = swtCmd ?? new ElColPropSwtCmd();
			swtActi9Com = swtActi9Com ?? new ElColPropSwtActi9Com();
			swtAux = swtAux ?? new ElColPropSwtAux();
			swtCom = swtCom ?? new ElColPropSwtCom();
			swtAuxCom = swtAuxCom ?? new ElColPropSwtAuxCom();
			// The power tag, coil and fitting objects take their stage type, and fittings also
			// take a position, as constructor arguments. This is why they cannot be created with a
			// parameterless default like the rest.
			swtPowerTag = swtPowerTag ?? new ElColPropPowerTag(TColType.cSwt);
			swtAclReg = swtAclReg ?? new ElColPropSwtAclReg();
			swtMldId = swtMldId ?? new ElColPropSwtMldId();
			swtCoil = swtCoil ?? new ElColPropCoil(TColType.cSwt);
			swtFit1 = swtFit1 ?? new ElColPropFitting(1, TColType.cSwt);
			swtFit2 = swtFit2 ?? new ElColPropFitting(2, TColType.cSwt);
			swtFit3 = swtFit3 ?? new ElColPropFitting(3, TColType.cSwt);
			fuseDesc = fuseDesc ?? new ElColPropFuseDesc();
			dischargerDesc = dischargerDesc ?? new ElColPropDischargerDesc();
			neutralDesc = neutralDesc ?? new ElColPropNeutralDesc();
			isoTypId = isoTypId ?? new ElColPropIsoTypId();
			isoId = isoId ?? new ElColPropIsoId();
			isoDifClsId = isoDifClsId ?? new ElColPropIsoDifClsId();
			isoDifSet = isoDifSet ?? new ElColPropIsoDifSet();
			isoDifCat = isoDifCat ?? new ElColPropIsoDifCat();
			isoSizId = isoSizId ?? new ElColPropIsoSizId();
			isoExe = isoExe ?? new ElColPropIsoExe();
			isoCmd = isoCmd ?? new ElColPropIsoCmd();
			isoAux = isoAux ?? new ElColPropIsoAux();
			isoAuxCom = isoAuxCom ?? new ElColPropIsoAuxCom();
			isoPowerTag = isoPowerTag ?? new ElColPropPowerTag(TColType.cCtrIso);
			isoCoil = isoCoil ?? new ElColPropCoil(TColType.cCtrIso);
			isoTransferpactHMI = isoTransferpactHMI ?? new ElColPropTransferPactHMI();
			isoTransferpactCartridges = isoTransferpactCartridges ?? new ElColPropTransferPactCartridges();
			isoPolId = isoPolId ?? new ElColPropIsoPolID();
			engStarter = engStarter ?? new ElColPropEngStarter();
			starterFit1 = starterFit1 ?? new ElColPropFitting(1, TColType.cStarter);
			starterFit2 = starterFit2 ?? new ElColPropFitting(2, TColType.cStarter);
			starterFit3 = starterFit3 ?? new ElColPropFitting(3, TColType.cStarter);
			cntModId = cntModId ?? new ElColPropCntModId();
			cntKnxConn = cntKnxConn ?? new ElColPropCntKnxConn();
			cntActi9Com = cntActi9Com ?? new ElColPropCntActi9Com();
			cntAuxCom = cntAuxCom ?? new ElColPropCntAuxCom();
			cntCat = cntCat ?? new ElColPropCntCat();
			cntPolId = cntPolId ?? new ElColPropCntPolId();
			cntIn = cntIn ?? new ElColPropCntIn();
			cntCoil = cntCoil ?? new ElColPropCoil(TColType.cCtrCnt);
			cntFit1 = cntFit1 ?? new ElColPropFitting(1, TColType.cCtrCnt);
			cntFit2 = cntFit2 ?? new ElColPropFitting(2, TColType.cCtrCnt);
			cntFit3 = cntFit3 ?? new ElColPropFitting(3, TColType.cCtrCnt);
			cntTerId = cntTerId ?? new ElColPropCntTerId();
			cntTerInMin = cntTerInMin ?? new ElColPropCntTerInMin();
			cntTerInMax = cntTerInMax ?? new ElColPropCntTerInMax();
			cntTerIn = cntTerIn ?? new ElColPropCntTerIn();
			knxCntId = knxCntId ?? new ElColPropKnxCntId();
			cntKnxAct = cntKnxAct ?? new ElColPropCntKnxAct();
			terFit1 = terFit1 ?? new ElColPropFitting(1, TColType.cThermRel);
			terFit2 = terFit2 ?? new ElColPropFitting(2, TColType.cThermRel);
			terFit3 = terFit3 ?? new ElColPropFitting(3, TColType.cThermRel);
			cblMetalId = cblMetalId ?? new ElColPropCblMetalId();
			cblLen = cblLen ?? new ElColPropCblLen();
			cblTemp = cblTemp ?? new ElColPropCblTemp();
			cblTempUnderground = cblTempUnderground ?? new ElColPropCblTempUnderground();
			cblTypId = cblTypId ?? new ElColPropCblTypId();
			cblCoaId = cblCoaId ?? new ElColPropCblCoaId();
			cblCPR = cblCPR ?? new ElColPropCblCPR();
			cblMarkId = cblMarkId ?? new ElColPropCblMarkId();
			cblPosId = cblPosId ?? new ElColPropCblPosId();
			cblLayId = cblLayId ?? new ElColPropCblLayId();
			cblLayOth = cblLayOth ?? new ElColPropCblLayOth();
			cblLayers = cblLayers ?? new ElColPropCblLayers();
			cblK7Id = cblK7Id ?? new ElColPropCblK7Id();
			cblK8Id = cblK8Id ?? new ElColPropCblK8Id();
			cblKs = cblKs ?? new ElColPropCblKs();
			cblOptPE = cblOptPE ?? new ElColPropCblOptPE();
			cblSecF = cblSecF ?? new ElColPropCblSecF();
			cblSecN = cblSecN ?? new ElColPropCblSecN();
			cblSecP = cblSecP ?? new ElColPropCblSecP();
			cblPowLoaDist = cblPowLoaDist ?? new ElColPropCblPowLoaDist();
			cblPowModId = cblPowModId ?? new ElColPropCblPowModId();
			cblPowPosId = cblPowPosId ?? new ElColPropCblPowPosId();
			cblPowIP = cblPowIP ?? new ElColPropCblPowIP();
			socAutonomy = socAutonomy ?? new ElColPropSocAutonomy();
			socReserveK = socReserveK ?? new ElColPropSocReserveK();
			upsMod = upsMod ?? new ElColPropUpsMod();
			upsAn = upsAn ?? new ElColPropUpsAn();
			socAn = socAn ?? new ElColPropSocAn();
			socMaxFeeders = socMaxFeeders ?? new ElColPropSocMaxFeeders();
			upsBattType = upsBattType ?? new ElColPropUpsBattType();
			upsTime = upsTime ?? new ElColPropUpsTime();
			upsBatt = upsBatt ?? new ElColPropUpsBatt();
			upsTHDI = upsTHDI ?? new ElColPropUpsTHDI();
			upsCosPhi = upsCosPhi ?? new ElColPropUpsCosPhi();
			upsNetworkCard = upsNetworkCard ?? new ElColPropUpsNetworkCard();
			upsContactCard = upsContactCard ?? new ElColPropUpsContactCard();
			iqSignalAlarms = iqSignalAlarms ?? new ElColPropIQHelper();
		}

		// OnDeserialized otherwise props stay null
		[OnDeserialized] public void OnDeserialized(StreamingContext context)
		{ Init(); }


		[IgnoreDataMember]
		private object updateHeaderLock = new object();

		/// <summary>
		/// Runs Init first and then sets the defaults explicitly. Any later line that assigns a
		/// member Init already filled, such as sum, replaces Init's object.
		/// </summary>
		public TElColData()
		{
			Init();

			plnNode = null;
			kind = TColKind.ckNon;
			distr = TDistrMode.dmNone;
			powExist = TColType.cNon;
			powGrp = TPowGrp.powGrpNone;
			swtExist = TColType.cNon;
			ctrExist = TColType.cNon;
			meaExist = TColType.cNon;
			cblExist = TColType.cNon;
			endExist = TColType.cNon;
			reserve = false;
			spcExist = TColType.cNon;
			usrSumDelayed = false;
			connPln = connPln2 = null;
			// Replaces the summary created moments earlier by Init. The two balance parts are then
			// created and zeroed; Init alone never does this, so only nodes built through this
			// constructor start with zeroed balances.
			sum = new TColSummary();
			sum.balProduction = new TColSumBal();
			sum.balProduction.Zero();
			sum.balConsumption = new TColSumBal();
			sum.balConsumption.Zero();
			// A new node always starts with an empty, non-null child list.
			children = new ObservableCollection<TElColData>();
		}

		// properties of elnm
		[IgnoreDataMember]
		public TElColData SchemaUI
		{
			// SchemaUI, CoordUI and GridValues all return this same instance. The separate names
			// give views separate binding paths, and RefreshCoordUI can raise a change for CoordUI
			// alone.
			get { return this; }
		}

		[IgnoreDataMember]
		public TElColData CoordUI
		{
			get { return this; }
		}

		public void RefreshCoordUI()
		{
			// Bindings that go through CoordUI re-read the whole node. Bindings through SchemaUI
			// or GridValues receive no notification from this call.
			OnPropertyChanged("CoordUI");
		}

		[IgnoreDataMember]
		public TElColData GridValues
		{
			get { return this; }
		}

		[IgnoreDataMember] // for TreeView adapter
		public System.Collections.IEnumerable UITreeChildren
		{
			get
			{
				// With a connected panel, the tree shows that panel as the node's only child, and
				// the node's own children are hidden. A new one-element collection is built on
				// every read, so later changes to it raise no notifications.
				return connPln != null ? new ObservableCollection<TElPlnData>() { connPln } : children;
			}
		}

		[IgnoreDataMember] // for cable list adapter
		public System.Collections.IEnumerable UITreeChildren2
		{
			get
			{
				// Unlike UITreeChildren, this skips the panel level and returns the children of
				// the connected panel's cols directly. Without a panel it falls back to this
				// node's own children.
				return connPln != null ? connPln.cols.children : children;
			}
		}

		[IgnoreDataMember]
		public System.Collections.IEnumerable UITreeChildrenCbl2
		{
			get
			{
				// Returns the whole subtree under the connected panel's cols as one flat list.
				// Unlike the two properties above, it returns null when no panel is connected, so
				// consumers must handle null.
				return connPln != null ? connPln.cols.GetFlatColList() : null;
			}
		}

		[IgnoreDataMember]
		public double ListContainerWidth
		{
			get { return listContainerWidth; }
			set
			{
				// Notifies only on a real change, so setting the same width again does not trigger
				// a layout update. The comparison is exact floating-point equality.
				if (value != listContainerWidth)
				{
					listContainerWidth = value;
					OnPropertyChanged("ListContainerWidth");
				}
			}
		}


		/// <summary>
		/// Builds a depth-first, pre-order list that excludes this node itself. For example, a node
		/// with children B (which has child C) and D gives [B, C, D]. Each recursive call builds
		/// its own list, which the caller then appends.
		/// </summary>
		public List<TElColData> GetFlatColList()
		{
			// limitation: only collects data in the same panel
			List<TElColData> colList = new List<TElColData>();
			// Recursion follows only the children collections, never connPln, so columns in a
			// connected panel are not included.
			foreach (var col in this.children)
			{
				colList.Add(col);
				colList.AddRange(col.GetFlatColList());
			}

			return colList;
		}





		[IgnoreDataMember]
		public bool IsLastPowBarJoiner
		{
			// Always returns false; no state of the node is read.
			get { return false; }
		}

		[IgnoreDataMember]
		public int BarLevels
		{
			// Always returns 0, whatever the node's position in the tree.
			get { return 0; }
		}

		[IgnoreDataMember]
		public int BarLevelsWithoutLastChildFixUp
		{
			get
			{
				// Counts the parent links from this node up to the root. A root gives 0, its child
				// gives 1 and a grandchild gives 2. The loop ends only when it reaches a node
				// whose parent is null.
				TElColData cur = this;
				int barLevels = 0;
				while (cur.parent != null)
				{
					cur = cur.parent;
					barLevels++;
				}
				return barLevels;
			}
		}

		/// <summary>
		/// Raised by RefreshCoordUI and by the ListContainerWidth setter with the property name as
		/// a string.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;
		protected void OnPropertyChanged(string name)
		{
			// Copying the delegate to a local variable first means the null check and the call use
			// the same value, even if a handler unsubscribes on another thread between the two.
			PropertyChangedEventHandler handler = PropertyChanged;
			if (handler != null)
			{
				handler(this, new PropertyChangedEventArgs(name));
			}
		}

		public static double cos2sin(double cos)
		{
			// Uses sin² + cos² = 1 and returns the non-negative root. For example, cos 0.8 gives
			// sqrt(1 − 0.64) = 0.6. For input outside −1 to 1, Math.Sqrt gets a negative number
			// and returns NaN.
			return Math.Sqrt(1 - cos * cos);
		}


		[IgnoreDataMember]
		public int actualSwtDifTyp
		{
			get
			{
				// If newSwtDifTyp converts to 1, the result is 4 when newSwtDifTypPreferML
				// converts to 1, and 1 otherwise. For any other value, the result is
				// newSwtDifTyp.val. For example, newSwtDifTyp 1 with newSwtDifTypPreferML 1 gives
				// 4; with newSwtDifTypPreferML 0 it gives 1.
				return (int)newSwtDifTyp == 1
				? ((int)newSwtDifTypPreferML == 1 ? 4 : 1)
				: newSwtDifTyp.val;
			}
		}

		/// <summary>
		/// Static, so it is computed once for the type and shared by all instances.
		/// </summary>
		static double SQRT_3 = Math.Sqrt(3.0);
		static double cFactorMax = -1.0;

		static double cFactorMin = -1.0;

		/// <summary>
		/// A private delegate type that takes a bool and returns a column.
		/// </summary>
		private delegate TElColData GetAuxPowDir(bool p);


		/// <summary>
		/// Has two values, sibling and child, which name the two ways a column can relate to an
		/// existing one.
		/// </summary>
		public enum TAddMethod { sibling, child };




		/// <summary>
		/// A positional record, so instances are immutable once built and compare by value across
		/// all seven members, including the column reference.
		/// </summary>
		public record PQSumData(double prtot, double pstot, double pttot, double qrtot, double qstot, double qttot, TElColData phaCol);
	} // class TElColData

} // namespace dalviVo
