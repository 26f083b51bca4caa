/*
 * Holds the program's in-memory catalog as one public collection field per table, plus a few Tq
 * query objects, all grouped on a single TMemDB object. The constructor only allocates these
 * collections; it adds no rows. The shared object is reached through the static Instance property,
 * which creates it on first use. Lookups such as TtTerMod.Find and TtEngCoo.GetClassicSwtMod read
 * other tables through Instance, so data must be loaded into that object for those cross-table
 * lookups to see it. The first read of Instance also registers the code-pages encoding provider.
 */
using alritixBase;
using alritixBase.ICablingDB;
using dalviVo;
using System.Net.NetworkInformation;
using System.Security.Cryptography;

namespace dalviVo
{
    public partial class TMemDB
    {
        /// <summary>
        /// Static, so one flag is shared by every TMemDB object rather than kept per instance; it
        /// starts false until some code sets it.
        /// </summary>
        public static bool dbloaded = false;
        /// <summary>
        /// Process-wide static flag like dbloaded, also false at start.
        /// </summary>
        public static bool terminated = false;
        /// <summary>
        /// Private instance field with no initializer, so it stays null until assigned.
        /// </summary>
        private string dbPath;
        /// <summary>
        /// Each table field from here down gets a new, empty collection in the constructor; only
        /// the Tq query fields further down are created at their declaration instead.
        /// </summary>
        public TtCtrMod tCtrMod;
        public TtTerMod tTerMod;
        public TtCtrTer tCtrTer;
        public TtEngCooDev tEngCooDev;
        public TtEngCooTyp tEngCooTyp;
        public TtEngStart tEngStart;
        public TtEngType tEngType;
        public TtEngSiz tEngSiz;
        public TtStarter tStarter;
        public TtEngCoo tEngCoo;
        public TtEngClass tEngClass;
        public TtCppTyp tCppTyp;
        public TtCppLoa tCppLoa;
        public TtCanMod tCanMod;
        public TtCanIP tCanIP;
        public TtCanTemp tCanTemp;
        public TtCanSwt tCanSwt;
        public TtCanTap tCanTap;
        public TtTapSwtIso tTapSwtIso;
        public TtSwtRul tSwtRul;
        public TtSwtCoo tSwtCoo;
        public TtSwtFil tSwtFil;
        public TtSwtSel tSwtSel;
        public TtSwtSelIdx tSwtSelIdx;
        public TtSelRat tSelRat;
        public TtSelDif tSelDif;
        public TtSwtFam tSwtFam;
        public TtSwtMod tSwtMod;
        public TtSwtTyp tSwtTyp;
        public TtSwtIcc tSwtIcc;
        public TtSwtPol tSwtPol;
        public TtSwtExe tSwtExe;
        public TtSwtAux tSwtAux;
        public TtSwtCmd tSwtCmd;
        public TtCutTyp tCutTyp;
        public TtCutMod tCutMod;
        public TtCutRel tCutRel;
        public TtCutSiz tCutSiz;
        public TtCutRgT tCutRgT;
        public TtCutRgM tCutRgM;
        public TtCutTr tCutTr;
        public TtCutTsd tCutTsd;
        public TtCutIi tCutIi;
        public TtCutTg tCutTg;
        public TtCutIo tCutIo;
        public TtCutIr tCutIr;
        public TtSwtCut tSwtCut;
        /// <summary>
        /// Shares the TtSwtSelIdx type with tSwtSelIdx and tSwtDifIdx, but the constructor gives
        /// each its own object, so the three indexes never share entries.
        /// </summary>
        public TtSwtSelIdx tSwtCutIdx;
        public TtDifTyp tDifTyp;
        public TtDifMod tDifMod;
        public TtDifToroid tDifToroid;
        public TtDifCls tDifCls;
        public TtDifCat tDifCat;
        public TtDifTdn tDifTdn;
        public TtSwtDif tSwtDif;
        public TtSwtSelIdx tSwtDifIdx;
        public TtIsoTyp tIsoTyp;
        public TtIsoMod tIsoMod;
        public TtIsoSiz tIsoSiz;
        public TtSwtIso tSwtIso;
        public TtIsoDif tIsoDif;
        public TtCntTyp tCntTyp;
        public TtCblTyp tCblTyp;
        public TtCblCoa tCblCoa;
        public TtCblMetal tCblMetal;
        public TtCblSec tCblSec;
        public TtCblPos1 tCblPos1;
        public TtCblPos2 tCblPos2;
        public TtCblPos tCblPos;
        /// <summary>
        /// Same TtCblPos type as tCblPos, held in a separate object so the two can be filled
        /// independently.
        /// </summary>
        public TtCblPos tCblPos_en;
        public TtCblLay tCblLay;
        public TtCblK_1 tCblK_1;
        public TtCblK_2 tCblK_2;
        public TtCblK_7 tCblK_7;
        public TtCblK_8 tCblK_8;
        public TtCblLim tCblLim;
        public TtCblLoa tCblLoa;
        public TtCblI2t tCblI2t;
        public TtTrafo tTrafo;
        public TtNrgCurve tNrgCurve;
        public TtTCCurve tTCCurve;
        public TtNrgLim tNrgLim;
        public TtIp2e4 tIp2e4;
        public TtTips tTips;
        public TtUpsMod tUpsMod;
        /// <summary>
        /// A Tq query object placed among the tables; unlike qEngSiz and the other Tq fields, it is
        /// created in the constructor and not by a field initializer.
        /// </summary>
        public TqUpsModRef qUpsModRef;
        public TtUpsBatt tUpsBatt;
        public TtUpsSwt tUpsSwt;
        public TtSpdLim tSpdLim;
        public TtDischarger tDischarger;
        public TtSpdSwt tSpdSwt;
        public TtSpcObj tSpcObj;
        public TtLampCat tLampCat;
        public TtLampIdx tLampIdx;
        public TtLamp tLamp;
        public TtMld tMld;
        public TtAcl tAcl;
        public TtSelfLamps tSelfLamps;
        public TtRoombox tRoombox;
        public TtCblMark tCblMark;
        public TtTecSpec tTecSpec;
        public TtTypical tTypical;
        public TtTypicalTag tTypicalTag;
        public TtFitting tFitting;
        public TtCoil tCoil;
        public TtKnxCat tKnxCat;
        public TtKnxFam tKnxFam;
        public TtKnxMod tKnxMod;
        public TtKnxCnt tKnxCnt;
        public TtKnxSlave tKnxSlave;
        public TtHvacValve tHvacValve;
        public TtHvacActuator tHvacActuator;
        public TtxValveActuator txValveActuator;
        public TtHvacSignal tHvacSignal;
        public TtHvacController tHvacController;
        public TtHvacSensor tHvacSensor;
        public TtHvacMeasure tHvacMeasure;
        public TtHvacFanCoil tHvacFanCoil;
        public TtHvacBusLimits tHvacBusLimits;
        public TtHvacCtrlLimits tHvacCtrlLimits;
        public TtHvacSysAmbientStdApp tHvacSysAmbientStdApp;

        public TtTowns tTowns;  //Tabla de poblaciones.

        public TtSwtFuseType tSwtFuseType;
        public TtFuseBaseAux tFuseBaseAux;
        public TtFuseDisconnectorAux tFuseDisconnectorAux;
        public TtBTFuse tBTFuse;
        public TtBTFuseLimits tBTFuseLimits;
        public TtFuseDisconnector tFuseDisconnector;
        public TtFuseBase tFuseBase;

        public TtICabCabinets tICabCabinets;
        public TtICabCuCables tICabCuCables;
        public TtICabCuConnectors tICabCuConnectors;
        public TtICabCuPanels tICabCuPanels;
        public TtICabCuOutlets tICabCuOutlets;

        public TtICabFoCables tICabFoCables;
        public TtICabFoPanelsPlates tICabFoPanelsPlates;
        /// <summary>
        /// The field is named tICabPathCords although its type is TtICabCuPathCords; search by the
        /// field name when tracing its uses.
        /// </summary>
        public TtICabCuPathCords tICabPathCords;
        public TtICabFoConnectors tICabFoConnectors;
        public TtICabFoPigTails tICabFoPigTails;
        public TtICabFoLinks tICabFoLinks;

        public TtICabMiscPartNumbers tICabMiscPartNumbers;

        public TtEvLink tEvLink;
        public TtEvLinkProtTyp tEvLinkProtTyp;
        public TtEVCE tEVCE;

        /// <summary>
        /// Field initializers like these run before the constructor body, so the Tq objects already
        /// exist when the table collections are created, and every TMemDB gets its own set.
        /// </summary>
        public TqEngSiz qEngSiz = new TqEngSiz();
        public TqEngCoo qEngCoo = new TqEngCoo();
        public TqSwtFil qSwtFil = new TqSwtFil();
        public TqSwtSel qSwtSel = new TqSwtSel();
        public TqSwtIcc qSwtIcc = new TqSwtIcc();
        public TqSwtDif qSwtDif = new TqSwtDif();
        public TqCblLim qCblLim = new TqCblLim();

        /// <summary>
        /// Backing store for Instance; null until the first read of that property, after which it
        /// holds the object that the property keeps returning.
        /// </summary>
        private static TMemDB? bt;

        /// <summary>
        /// Allocates every table without reading any file or adding rows, so each collection starts
        /// with Count 0. Because the constructor is public, extra TMemDB objects can be made, but
        /// they never become Instance, and TtTerMod.Find and TtEngCoo.GetClassicSwtMod keep reading
        /// the Instance tables.
        /// </summary>
        public TMemDB()
        {
            tCtrMod = new TtCtrMod();
            tTerMod = new TtTerMod();
            tCtrTer = new TtCtrTer();
            tEngCooDev = new TtEngCooDev();
            tEngCooTyp = new TtEngCooTyp();
            tEngStart = new TtEngStart();
            tEngType = new TtEngType();
            tEngSiz = new TtEngSiz();
            tStarter = new TtStarter();
            tEngCoo = new TtEngCoo();
            tEngClass = new TtEngClass();
            tCppTyp = new TtCppTyp();
            tCppLoa = new TtCppLoa();
            tCanMod = new TtCanMod();
            tCanIP = new TtCanIP();
            tCanTemp = new TtCanTemp();
            tCanSwt = new TtCanSwt();
            tCanTap = new TtCanTap();
            tTapSwtIso = new TtTapSwtIso();
            tSwtRul = new TtSwtRul();
            tSwtCoo = new TtSwtCoo();
            tSwtFil = new TtSwtFil();
            tSwtSel = new TtSwtSel();
            tSwtSelIdx = new TtSwtSelIdx();
            tSelRat = new TtSelRat();
            tSelDif = new TtSelDif();
            tSwtFam = new TtSwtFam();
            tSwtMod = new TtSwtMod();
            tSwtTyp = new TtSwtTyp();
            tSwtIcc = new TtSwtIcc();
            tSwtPol = new TtSwtPol();
            tSwtExe = new TtSwtExe();
            tSwtAux = new TtSwtAux();
            tSwtCmd = new TtSwtCmd();
            tCutTyp = new TtCutTyp();
            tCutMod = new TtCutMod();
            tCutRel = new TtCutRel();
            tCutSiz = new TtCutSiz();
            tCutRgT = new TtCutRgT();
            tCutRgM = new TtCutRgM();
            tCutTr = new TtCutTr();
            tCutTsd = new TtCutTsd();
            tCutIi = new TtCutIi();
            tCutTg = new TtCutTg();
            tCutIo = new TtCutIo();
            tCutIr = new TtCutIr();
            tSwtCut = new TtSwtCut();
            tSwtCutIdx = new TtSwtSelIdx();
            tDifTyp = new TtDifTyp();
            tDifMod = new TtDifMod();
            tDifToroid = new TtDifToroid();
            tDifCls = new TtDifCls();
            tDifCat = new TtDifCat();
            tDifTdn = new TtDifTdn();
            tSwtDif = new TtSwtDif();
            tSwtDifIdx = new TtSwtSelIdx();
            tIsoTyp = new TtIsoTyp();
            tIsoMod = new TtIsoMod();
            tIsoSiz = new TtIsoSiz();
            tSwtIso = new TtSwtIso();
            tIsoDif = new TtIsoDif();
            tCntTyp = new TtCntTyp();
            tCblTyp = new TtCblTyp();
            tCblCoa = new TtCblCoa();
            tCblMetal = new TtCblMetal();
            tCblSec = new TtCblSec();
            tCblPos1 = new TtCblPos1();
            tCblPos2 = new TtCblPos2();
            tCblPos = new TtCblPos();
            tCblPos_en = new TtCblPos();
            tCblLay = new TtCblLay();
            tCblK_1 = new TtCblK_1();
            tCblK_2 = new TtCblK_2();
            tCblK_7 = new TtCblK_7();
            tCblK_8 = new TtCblK_8();
            tCblLim = new TtCblLim();
            tCblLoa = new TtCblLoa();
            tCblI2t = new TtCblI2t();
            tTrafo = new TtTrafo();
            tNrgCurve = new TtNrgCurve();
            tTCCurve = new TtTCCurve();
            tNrgLim = new TtNrgLim();
            tIp2e4 = new TtIp2e4();
            tTips = new TtTips();
            tUpsMod = new TtUpsMod();
            qUpsModRef = new TqUpsModRef();
            tUpsBatt = new TtUpsBatt();
            tUpsSwt = new TtUpsSwt();
            tSpdLim = new TtSpdLim();
            tDischarger = new TtDischarger();
            tSpdSwt = new TtSpdSwt();
            tSpcObj = new TtSpcObj();
            tLampCat = new TtLampCat();
            tLampIdx = new TtLampIdx();
            tLamp = new TtLamp();
            tMld = new TtMld();
            tAcl = new TtAcl();
            tSelfLamps = new TtSelfLamps();
            tRoombox = new TtRoombox();
            tCblMark = new TtCblMark();
            tTecSpec = new TtTecSpec();
            tTypical = new TtTypical();
            tTypicalTag = new TtTypicalTag();
            tFitting = new TtFitting();
            tCoil = new TtCoil();
            tKnxCat = new TtKnxCat();
            tKnxFam = new TtKnxFam();
            tKnxMod = new TtKnxMod();
            tKnxCnt = new TtKnxCnt();
            tKnxSlave = new TtKnxSlave();
            tHvacValve = new TtHvacValve();
            tHvacActuator = new TtHvacActuator();
            txValveActuator = new TtxValveActuator();
            tHvacSignal = new TtHvacSignal();
            tHvacController = new TtHvacController();
            tHvacSensor = new TtHvacSensor();
            tHvacMeasure = new TtHvacMeasure();
            tHvacFanCoil = new TtHvacFanCoil();
            tHvacBusLimits = new TtHvacBusLimits();
            tHvacCtrlLimits = new TtHvacCtrlLimits();
            tHvacSysAmbientStdApp = new TtHvacSysAmbientStdApp();
            tSwtFuseType = new TtSwtFuseType();
            tFuseBaseAux = new TtFuseBaseAux();
            tFuseDisconnectorAux = new TtFuseDisconnectorAux();
            tBTFuse = new TtBTFuse();
            tBTFuseLimits = new TtBTFuseLimits();
            tFuseDisconnector = new TtFuseDisconnector();
            tFuseBase = new TtFuseBase();
            tEvLink = new TtEvLink();
            tEvLinkProtTyp = new TtEvLinkProtTyp();
            tEVCE = new TtEVCE();

            // Target-typed new takes each field's declared type, so these lines create the same
            // kind of empty collection as the explicit constructor calls above.
            tICabCabinets = new();
            tICabCuCables = new();
            tICabCuConnectors = new();
            tICabCuPanels = new();
            tICabCuOutlets = new();
            tICabFoCables = new();
            tICabFoPanelsPlates = new();
            tICabPathCords = new();
            tICabFoConnectors = new();
            tICabFoPigTails = new();
            tICabFoLinks = new();

            tICabMiscPartNumbers = new();

            tTowns = new TtTowns();
        }

        // PROPIEDAD PÚBLICA PARA OBTENER LA INSTANCIA
        public static TMemDB Instance
        {
            // Creates the shared object on the first access and returns that same reference on
            // every later access.
            get
            {
                if (bt == null)
                {
                    // Creating the object runs the field initializers and then the constructor, so
                    // every table exists before the provider is registered and before bt is
                    // returned.
                    bt = new TMemDB(); // Instancia única

                    // Registering CodePagesEncodingProvider makes legacy code-page encodings
                    // available to System.Text.Encoding.GetEncoding on .NET Core and later, where
                    // only a few Unicode and ASCII encodings are built in. This happens only
                    // inside the null branch, so a TMemDB made with new does not register the
                    // provider, and code that needs such encodings relies on Instance having been
                    // read first.
                    System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance);
                }
                return bt;
            }
        }
    }
}
