/*
 * Describes a plant's frame layout. Frames hold holes, functional units with their own holes, bus
 * bars, back bus bars and placed components, and holes hold modular component entries. TfFrame's
 * copy constructor copies the whole tree, so layouts pass between PlantNode and its callers by
 * value, while Component references are shared rather than copied. Copied holes and units are
 * attached to the new owner passed in.
 */
using System;
using System.Collections.Generic;
using selriLia;

namespace VelbeTro {
  /* Aggiunge una modifica a dove è presente il componente
   * VisFQuadro->FindModDev() e WEComponentUdil::DeviceModified() */
  public class TModData {
    public Component com;
    public long lastExec;
    public TModData() {}
    /// <summary>
    /// Copies the link and the timestamp; the Component itself stays shared.
    /// </summary>
    public TModData(TModData src) { this.com = src.com; this.lastExec = src.lastExec; }
    /// <summary>
    /// The int stamp widens to long.
    /// </summary>
    public TModData(Component d, int l) { com = d; lastExec = l; }
  }
  public class TfHole {
    public int hole;
    public bool frameHole;
    /// <summary>
    /// The copy constructor sets this to the frame or functional unit that received the copy.
    /// </summary>
    public object parent;          // Belonging TFrame or VfFuncUnit
    public Component com;           // Belonging com.
    public long  lastExec;
    public List<TModData> modComps; //Modular Components
    public TfHole() { this.modComps = new List<TModData>(); }
    /// <summary>
    /// Builds a fresh modComps list of copied entries, so removing one from the copy, as
    /// RemoveFromFQ does, leaves the source hole unchanged.
    /// </summary>
    public TfHole(TfHole src, object newParent ) {
      this.modComps = new List<TModData>();
      this.hole = src.hole;
      this.frameHole = src.frameHole;
      this.parent = newParent;
      this.com = src.com;
      this.lastExec = src.lastExec;
      foreach (TModData modSrc in src.modComps) {
        this.modComps.Add(new TModData(modSrc));
      }
    }
    /// <summary>
    /// Returns true for any argument, including null.
    /// </summary>
    public static bool IsModular(TfHole fh) { return true; }
  }
  public class TfFuncUnit {
    public TfFrame fFrame;  // Frame Owner
    public int cs, objId, pos;
    public int cpm, cpv;    // Kit Orizzontale del fondo e verticale
    public int barTObjId, barMObjId, barBObjId;
    public List<TfHole> holeList;     // Hole properties.
    public TfFuncUnit() { this.holeList = new List<TfHole>(); }
    /// <summary>
    /// Holes are copied with this unit as their parent, and fFrame is set to the frame passed in
    /// rather than taken from src.
    /// </summary>
    public TfFuncUnit(TfFuncUnit src, TfFrame srcFrame) {
      this.holeList = new List<TfHole>();
      this.fFrame = srcFrame;
      this.cs = src.cs;
      this.objId = src.objId;
      this.pos = src.pos;
      this.cpm = src.cpm;
      this.cpv = src.cpv;
      this.barTObjId = src.barTObjId;
      this.barMObjId = src.barMObjId;
      this.barBObjId = src.barBObjId;
      foreach (TfHole h in src.holeList) {
        holeList.Add(new TfHole(h, this));
      }
    }
  }
  public class TfBusBar {
    public int objId;
    public int bar1ObjId, bar2ObjId;     /* BarHori */
    public TfBusBar() { }
    public TfBusBar(TfBusBar src) {
      this.objId = src.objId;
      this.bar1ObjId = src.bar1ObjId;
      this.bar2ObjId = src.bar2ObjId;
    }
  }
  public class TfBackBusBar {
    public int objId;
    public int pos;
    public int barObjId;      /* BarVert */
    public TfBackBusBar() { }
    public TfBackBusBar(TfBackBusBar src) {
      this.objId = src.objId;
      this.pos = src.pos;
      this.barObjId = src.barObjId; 
    }
  }
  public class TfCom {
    public Component com;                // Componente da visualizzare.
    public int x;                     // Posto di visualizzazione.
    public int y;
    public long lastExec; // In TFrame
    public TfCom() {}
    public TfCom(TfCom src) { this.com = src.com; this.x = src.x; this.y = src.y; this.lastExec = src.lastExec; }
  }
  public class TfFrame {
    public int objId;                  // Id oggetto nel DB
    public int posX, posY;                // Posizioni x/y dentro il quadro o canalespalla.
    public int ip;
    public int errors;
    public int udil;
    public string validFUs;
    public SarelMode sarelMode;
    public List<TfHole> holeList;     // Hole properties.
    public List<TfFuncUnit> unitList; // Array of FuncUnit.
    public List<TfBusBar> barList;
    public List<TfBackBusBar> backBarList;
    public List<TfCom> comList;
    public Component com;               /* Componente per il framequadro vero e proprio ( canalespalla ) */
    public TfFrame() {
      holeList = new List<TfHole>(); unitList = new List<TfFuncUnit>(); barList = new List<TfBusBar>();
      backBarList = new List<TfBackBusBar>(); comList = new List<TfCom>();
    }
    /// <summary>
    /// All five lists are rebuilt from copies, with holes and units owned by this frame. However,
    /// com and each TfCom's component still refer to the source objects, which is why
    /// PlantNode.Duplicate re-points them afterwards.
    /// </summary>
    public TfFrame(TfFrame src) {
      holeList = new List<TfHole>(); unitList = new List<TfFuncUnit>(); barList = new List<TfBusBar>();
      backBarList = new List<TfBackBusBar>(); comList = new List<TfCom>();
      objId = src.objId; posX = src.posX; posY = src.posY; ip = src.ip;
      errors = src.errors; udil = src.udil; validFUs = src.validFUs; sarelMode = src.sarelMode;
      com = src.com;
      foreach (TfHole h in src.holeList) { holeList.Add(new TfHole(h, this)); }
      foreach (TfFuncUnit u in src.unitList) { unitList.Add(new TfFuncUnit(u, this)); }
      foreach (TfBusBar b in src.barList) { barList.Add(new TfBusBar(b)); }
      foreach (TfBackBusBar producer in src.backBarList) { backBarList.Add(new TfBackBusBar(producer)); }
      foreach (TfCom comSource in src.comList) { comList.Add(new TfCom(comSource)); }
    }
  }
}
