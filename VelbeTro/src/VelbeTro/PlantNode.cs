/*
 * Represents a plant that owns folders, components, other components, udil entries and an optional
 * frame list (fq) whose entries point back at its components. Duplicate deep-copies all of these
 * and maps each original top-level component to its clone, so the copied frames refer to the new
 * components. LoadFQ and SaveFQ pass deep copies of the frames to and from callers. GetNodeImage
 * picks the tree icon per plant type from execution state, frame errors and the Column udil
 * methods that DeleteHiddenUdil clears.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using selriLia;

namespace VelbeTro {
  public class PlantNode : UdilParent {
    public string         pln_code;             /* Codice impianto */
    public string         pln_desc;             /* Descrizione */
    public NodeType       pln_type;             /* Tipo impianto */
    public long           pln_startdate;        /* Data di inizio */
    public short          pln_ip;               /* Grado di protezione */
    public short          pln_icc;              /* Corrente di corto circuito */
    public short          pln_in;               /* Corrente nominale */
    public DiscountMode   pln_charge_type;      /* Tipo di ricarico extra */
    public float          pln_extra_charge;     /* Ricarico extra in % o assoluto */
    public float          pln_total_charge;     /* Ricarico totale calcolato */
    public short          pln_open_node;        /* Nodo espanso o chiuso */
    public long           pln_id;               /* Id impianto */
    public PlantType      pln_sub_type;         /* Sottotipo impianto */
    public RepFlag        pln_rep_flags;        /* Flag per i report */
    public PlantDeploy    pln_w_deploy;         /* Dispiegamento circuiti finali. */
    public double         pln_w_bar_incr;       /* Incremento barra orizzontale in porcentuale. */
    public short          pln_verified;
    public CanLine        pln_can_ser;
    public SarelLine      pln_sarel_line;
    public bool           pln_mcc;
    public double         pln_mount_time_coeff;
    public double         pln_mount_extra_cost;
    public double         pln_mount_hour_rate;
    public bool           pln_iquadro_auto;
    public List<Folder>   folders;              /* Kit */
    public List<Component>components;           /* Componenti */
    public List<OtherComp> othercomps;          /* Altri componenti */
    /// <summary>
    /// The constructor does not set this field, so it stays null until SaveFQ or Duplicate creates
    /// it; every reader checks for null first.
    /// </summary>
    public List<TfFrame>  fq;                // Frame Quadro.
    public string         canalis_line_ser;     // Linea canalis seriale.
    public string         notes;                // Note
    public PlantNode() {
      pln_charge_type = DiscountMode.DisSellTab;
      pln_w_deploy = PlantDeploy.deplFree;
      pln_w_bar_incr = 1.2;
      pln_rep_flags = RepFlag.rpImport;
      folders = new List<Folder>();
      components = new List<Component>();
      othercomps = new List<OtherComp>();
    }
    public PlantNode Duplicate() {
      PlantNode newPln= this.MemberwiseClone() as PlantNode;
      newPln.folders = new List<Folder>();
      newPln.components = new List<Component>();
      newPln.othercomps = new List<OtherComp>();
      foreach (Folder aKit in folders) {
        newPln.folders.Add(aKit.Duplicate());
      }
      foreach (OtherComp aOth in othercomps) {
        newPln.othercomps.Add(aOth.Duplicate());
      }
      newPln.udils = new List<UdilEntry>();
      foreach (UdilEntry u in udils) {
        newPln.udils.Add(new UdilEntry(u));
      }
      // Pairs each original top-level component with its clone. The Find calls below use these
      // pairs to swap old component references in the copied frames for new ones.
      List<Tuple<Component, Component>> tupList = new List<Tuple<Component,Component>>();
      foreach (Component aCom in components) {
        Component newCom= aCom.Duplicate();
        newCom.parent = newPln;
        tupList.Add(new Tuple<Component, Component>(aCom, newCom ));
        newPln.components.Add(newCom);
      }

      // The copy always gets a frame list, which is empty when the source has none.
      newPln.fq = new List<TfFrame>();
      // For an electric panel, only each frame's own component link is remapped to the clone.
      if (pln_type == NodeType.vsElectricPanel && fq != null) {
        foreach (TfFrame frame in this.fq) {
          TfFrame newTf = new TfFrame(frame);
          newPln.fq.Add(newTf);
          if (frame.com != null) { newTf.com = tupList.Find(x => x.Item1 == frame.com).Item2; }
        }
      } else if (fq != null) {
        foreach (TfFrame frame in this.fq) {
          TfFrame newTf = new TfFrame(frame);
          newPln.fq.Add(newTf);
          // The copy constructor already filled these lists with entries pointing at the original
          // components. They are cleared and rebuilt so that every com link goes through tupList.
          newTf.comList.Clear();
          newTf.holeList.Clear();
          newTf.unitList.Clear();
          foreach (TfCom tCom in frame.comList) {
            TfCom newCom = new TfCom(tCom);
            newTf.comList.Add(newCom);
            if (tCom.com != null) { newCom.com = tupList.Find(x => x.Item1 == tCom.com).Item2; }
          }
          foreach (TfHole tHole in frame.holeList) {
            TfHole newHole = new TfHole(tHole, newTf);
            newTf.holeList.Add(newHole);
            newHole.modComps.Clear();
            if (tHole.com != null) {
              newHole.com = tupList.Find(x => x.Item1 == tHole.com).Item2;
            }
            foreach (TModData tMod in tHole.modComps) {
              TModData newMod = new TModData(tMod);
              newHole.modComps.Add(newMod);
              if (tMod.com != null) {
                newMod.com = tupList.Find(x => x.Item1 == tMod.com).Item2;
              }
            }
          }
          foreach (TfFuncUnit unit in frame.unitList) {
            TfFuncUnit newUnit = new TfFuncUnit(unit, newTf);
            newTf.unitList.Add(newUnit);
            newUnit.holeList.Clear();
            foreach (TfHole tHole in unit.holeList) {
              TfHole newHole = new TfHole(tHole, newTf);
              newUnit.holeList.Add(newHole);
              newHole.modComps.Clear();
              if (tHole.com != null) {
                newHole.com = tupList.Find(x => x.Item1 == tHole.com).Item2;
              }
              foreach (TModData tMod in tHole.modComps) {
                TModData newMod = new TModData(tMod);
                newHole.modComps.Add(newMod);
                if (tMod.com != null) {
                  newMod.com = tupList.Find(x => x.Item1 == tMod.com).Item2;
                }
              }
            }
          }
        }
      }

      return newPln;
    }
    public override string ToString() {
      return string.Format("[{0}] {1}", pln_code, pln_desc);
    }
    public void DeleteHiddenUdil() {
      // Erases the udil methods Column0 through Column98, the per-column names that GetNodeImage
      // checks, plus four fixed methods.
      for (int frID = 0; frID < 99; frID++) {
        string s = "Column"; s += frID.ToString();
        EraseUdilMethod(s);
      }
      EraseUdilMethod("KitHorz");
      EraseUdilMethod("KitVert");
      EraseUdilMethod("GkHorz");
      EraseUdilMethod("GkVert");
    }

    public NodeImage GetNodeImage(bool open) {
      NodeImage aMain,
        aExec,
        aFree;
      // The green icon gets its IQ variant when any component has a non-empty IQ_DO attribute; the
      // loop stops at the first one.
      bool canIquadro= false;
      string s;
      foreach (Component aCom in components) {
        if ((aCom.GetAttr("IQ_DO", aCom.Main(), out s)) && (s != String.Empty)) { canIquadro= true; break; }
      }
      // aMain is green, aFree yellow and aExec red, each in its open or closed variant.
      if (open) {
        aMain = canIquadro ? NodeImage.PLANT_NODE_OPEN_GREEN_IQ : NodeImage.PLANT_NODE_OPEN_GREEN;
        aFree = NodeImage.PLANT_NODE_OPEN_YELLOW;
        aExec = NodeImage.PLANT_NODE_OPEN_RED;
      } else {
        aMain = canIquadro ? NodeImage.PLANT_NODE_CLOSE_GREEN_IQ : NodeImage.PLANT_NODE_CLOSE_GREEN;
        aFree = NodeImage.PLANT_NODE_CLOSE_YELLOW;
        aExec = NodeImage.PLANT_NODE_CLOSE_RED;
      }
      switch (pln_type) {
        case NodeType.vsElectricPanel:
          List<TfFrame> fFrames;
          bool sarel;
          // For an electric panel, an error count on the first frame gives yellow and any frame
          // with a component gives green. Otherwise the plant's own execution state chooses
          // between yellow and red.
          if (fq != null && fq.Count > 0) {
            if (LoadFQ(out fFrames, out sarel)) {
              if (fFrames[0] != null && fFrames[0].errors != 0) { return aFree; }
              for (int ix = 0; ix < fFrames.Count(); ix++) { if (fFrames[ix].com != null) { return aMain; } }
            }
          }
          if (IsExec(Main())) { return aFree; } else { return aExec; }
        case NodeType.vsCanalisSystem:
        case NodeType.vsBusBarSystem:
          // A Sarel line needs Main and every Column method executed: with three frames that means
          // Column0, Column1 and Column2. A Sarel plant without frames ends red.
          if (pln_sub_type == PlantType.ptSarel) {
            if (!IsExec("Main")) { return aFree; }
            if (fq != null && fq.Count > 0) {
              if (LoadFQ(out fFrames, out sarel)) {
                for (int ix = 0; ix < fFrames.Count(); ix++) {
                  string s1 = "Column";
                  s1 += ix.ToString();
                  if (!IsExec(s1)) { return aFree; }
                }
                return aMain;
              }
              else {
                return aFree;
              }
            }
          } else if (fq != null && fq.Count > 0) {
            if (IsExec(Main())) {
              if (LoadFQ(out fFrames, out sarel)) {
                if (fFrames[0] != null && fFrames[0].errors != 0) { return aFree; }
                bool ok=true;
                for (int ix = 0; ix < fFrames.Count(); ix++) {
                  string s1 = "Column";
                  s1 += ix.ToString();
                  if (!IsExec(s1)) { ok = false; break; }
                }
                if (ok) { return aMain; }
              }
            } else {
              return aFree;
            }
          }
          return aExec;
        case NodeType.vsCanaline:
          // A canaline is green only when its serial line string is neither null nor empty.
          if ((canalis_line_ser != null) && (canalis_line_ser != String.Empty)) { return aMain; } else { return aExec; }
      }
      return aExec;
    }
    /* Carica, se esiste, l'array di Frame Quadro del nodo o della componente.
     * Restituisce false se non ci sono Frame oppure se non esiste un nodo di Frame Quadro in udil* */
    public bool LoadFQ(out List<TfFrame> fFrames, out bool sarel) {
      // fFrames and sarel are always assigned, so callers get an empty list and the Sarel flag
      // even when false is returned.
      fFrames = new List<TfFrame>();
      sarel = (pln_sub_type== PlantType.ptSarel);
      if (fq == null || fq.Count == 0) { return false; }
      /* Esiste un array di Frame. Lo inizializzo anche se non esiste udil* */
      fFrames = new List<TfFrame>();
      // Each frame is copied, so changes to the returned list stay out of fq until SaveFQ.
      foreach (TfFrame framex in this.fq) {
        fFrames.Add(new TfFrame(framex));
      }
      return true;
    }
    /* Salva l'array di Frame nel nodo o componente */
    public void SaveFQ(List<TfFrame> src) {
      // Clearing keeps the existing list instance. The source frames are copied, so the caller can
      // go on editing src without touching fq.
      if (fq == null) { fq = new List<TfFrame>(); } else { fq.Clear(); }
      foreach (TfFrame framex in src) {
        fq.Add(new TfFrame(framex));
      }
    }
    /* Torna la Riga e la colonna massima occupata da frame */
    public void GetLastColRC(out int maxRow, out int maxCol) {
      // Both stay -1 when there are no frames. For frames at (posX 2, posY 0) and (posX 0, posY
      // 3), the result is maxRow 3 and maxCol 2.
      maxRow = maxCol = -1;
      if (fq == null || fq.Count == 0) { return; }
      foreach (TfFrame frame in this.fq) {
        if (maxRow < frame.posY) { maxRow = frame.posY; }
        if (maxCol < frame.posX) { maxCol = frame.posX; }
      }
    }
    // Restituisce il tempo di esecuzione di un componente.
    public long GetComExecTime(Component com_c) {
      // Returns -1 for a null component or when no udil entry is found for its Main() method;
      // otherwise it returns that entry's exec date.
      if (com_c == null) return -1;
      UdilEntry ude;
      if (!com_c.FindMethod(com_c.Main(), out ude, false)) return -1;
      return ude.ude_exec_date;
    }
  }
}
