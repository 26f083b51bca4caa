/*
 * Models a component that can sit under a plant node, a folder or another component. The runtime
 * type of its parent decides how FullName is built, which list Erase removes it from, and which
 * plant's frames RemoveFromFQ and IsInFQ search. Duplicate deep-copies the udil entries and the
 * whole subcomponent tree, but leaves the clone's own parent for the caller to set. GetNodeImage
 * turns execution state, frame membership and the COM_TYPE attribute into a red, yellow or green
 * icon.
 */
using System;
using System.Collections.Generic;
using selriLia;

namespace VelbeTro {
  /// <summary>
  /// IsReference makes the serializer keep object identity, so the parent back-pointer and the
  /// subcomponent links round-trip as shared references rather than repeated copies.
  /// </summary>
  [DataContract(IsReference = true)]
  public class Component : UdilParent {
    [DataMember] public string com_reference { get; set; }
    [DataMember] public string         com_name {get;set;}   /* Nome componente */
    [DataMember] public string         com_fam_step_code { get; set; }   /* Prodotto - step (Tabella COM_KIND) */
    [DataMember] public DiscountMode   com_charge_type;      /* Tipo di ricarico extra */
    [DataMember] public float          com_extra_charge;     /* Ricarico extra in % o assoluto */
    [DataMember] public float          com_total_charge;     /* Ricarico totale calcolato */
    [DataMember] public long           com_id;               /* Id componente */
    [DataMember] public object         parent;
    [DataMember] public List<Component>subComponents;      /* componenti allestimento */
    [DataMember] public short com_w_type;
    [DataMember] public short com_w_k;
    [DataMember] public bool com_reserve;
    /// <summary>
    /// New components start with com_w_k 100, com_w_type 1 and an empty subcomponent list, so the
    /// loops over subComponents never meet null.
    /// </summary>
    public Component() {
      this.com_w_k = 100;
      this.com_w_type = 1;
      subComponents = new List<Component>();
    }
    public Component Duplicate() {
      // MemberwiseClone copies every field, parent included, so the clone still points at this
      // component's parent until a caller or the recursion below overwrites it.
      Component newCom= this.MemberwiseClone() as Component;
      newCom.udils = new List<UdilEntry>();
      foreach (UdilEntry u in udils) {
        newCom.udils.Add(new UdilEntry(u));
      }
      newCom.subComponents = new List<Component>();
      Component cSub;
      foreach (Component sub in subComponents) {
        // The recursion copies the whole tree, and each child clone is re-parented to newCom so
        // that Erase and FullName on it act on the copy.
        cSub = sub.Duplicate();
        cSub.parent = newCom;
        newCom.subComponents.Add(cSub);
      }
      return newCom;
    }
    public string FullName() {
      // This is an exact type test, and only a Component parent gives the two-part name: parent
      // Panel with child Breaker yields "Panel - Breaker".
      if (parent.GetType() == typeof(Component)) {
        Component componentParent = parent as Component;
        return string.Format("{0} - {1}", componentParent.com_name, com_name);
      } else {
        return com_name;
      }
    }
    public void Erase() {
      if (parent.GetType() == typeof(PlantNode)) {
        PlantNode pln = parent as PlantNode;
        pln.components.Remove(this);
      } else if (parent is Component) {
        Component comParent = parent as Component;
        comParent.subComponents.Remove(this);
      } else {
        // Any parent that is neither a plant nor a component is treated as a Folder.
        Folder kit = parent as Folder;
        kit.components.Remove(this);
      }
    }
    public void RemoveFromFQ() {
      // Only plant and component parents can lead to a frame layout, so components under a folder
      // are left untouched.
      if (parent.GetType() != typeof(PlantNode) && parent.GetType() != typeof(Component)) { return; }
      PlantNode pln;
      if (parent.GetType() == typeof(PlantNode)) {
        pln = parent as PlantNode;
      } else {
        Component com = parent as Component;
        // A subcomponent finds its plant through its parent component; when that parent is not
        // held by a plant, there is nothing to remove.
        pln = com.parent as PlantNode;
        if (pln == null) { return; }
      }
      if (pln.fq != null) {
        foreach (TfFrame ff in pln.fq) {
          // An electric panel drops the whole frame; other plant types only clear the frame's
          // link. Every branch returns at once, so only the first match is handled and no
          // enumeration goes on over a changed list.
          if (ff.com == this) { if (pln.pln_type == NodeType.vsElectricPanel) { pln.fq.Remove(ff); } else { ff.com = null; } return; }
          foreach (TfCom tCom in ff.comList) { if (tCom.com == this) { ff.comList.Remove(tCom); return; } }
          foreach (TfHole tHole in ff.holeList) {
            if (tHole.com == this) { tHole.com = null; return; }
            foreach (TModData ttCom in tHole.modComps) { if (ttCom.com == this) { tHole.modComps.Remove(ttCom); return; } }
          }
          foreach (TfFuncUnit unit in ff.unitList) {
            foreach (TfHole tHole in unit.holeList) {
              if (tHole.com == this) { tHole.com = null; return; }
              foreach (TModData ttCom in tHole.modComps) { if (ttCom.com == this) { tHole.modComps.Remove(ttCom); return; } }
            }
          }
        }
      }
    }
    public bool IsInFQ() {
      if (parent.GetType() != typeof(PlantNode) && parent.GetType() != typeof(Component)) { return false; }
      PlantNode pln;
      if (parent.GetType() == typeof(PlantNode)) {
        pln = parent as PlantNode;
      } else {
        Component com = parent as Component;
        // As in RemoveFromFQ, a grandparent that is not a plant means the component is in no frame.
        pln = com.parent as PlantNode;
        if (pln == null) { return false; }
      }
      if (pln.fq == null) { return false; }
      foreach (TfFrame ff in pln.fq) {
        if (ff.com == this) { return true; }
        foreach (TfCom tCom in ff.comList) { if (tCom.com == this) { return true; } }
        foreach (TfHole tHole in ff.holeList) {
          if (tHole.com == this) { return true; }
          foreach (TModData ttCom in tHole.modComps) { if (ttCom.com == this) { return true; } }
        }
        foreach (TfFuncUnit unit in ff.unitList) {
          foreach (TfHole tHole in unit.holeList) {
            if (tHole.com == this) { return true; }
            foreach (TModData ttCom in tHole.modComps) { if (ttCom.com == this) { return true; } }
          }
        }
      }
      return false;
    }
    public override string ToString() {
      return string.Format("[{0}] {1}", com_fam_step_code, FullName());
    }
    public NodeImage GetNodeImage(bool open) {
      // Red comes first: when IsExec fails for Main(), nothing else is checked.
      if (!IsExec(Main())) { return NodeImage.COM_NODE_CLOSE_RED; }
      string s;
      int comType;
      if (subComponents.Count == 0) {
        if ((parent.GetType() == typeof(Folder)) || (this.IsInFQ())) { return NodeImage.COM_NODE_CLOSE_GREEN; }
        // A missing COM_TYPE counts as 0. For example, a loose component with COM_TYPE 50 shows
        // yellow, while one with 120 shows green.
        if (GetAttr("COM_TYPE", Main(), out s)) { comType = Convert.ToInt32(s); } else { comType = 0; }
        if (comType < 100) { return NodeImage.COM_NODE_CLOSE_YELLOW; } else { return NodeImage.COM_NODE_CLOSE_GREEN; }
      } else {
        // Any child that fails IsExec makes the parent red. Any child outside the frames whose
        // COM_TYPE is below 100 makes it yellow.
        foreach (Component sub in subComponents) {
          if (!sub.IsExec(sub.Main())) { return NodeImage.COM_NODE_CLOSE_RED; }
        }
        if (parent.GetType() == typeof(Folder)) { return NodeImage.COM_NODE_CLOSE_GREEN; }
        if (GetAttr("COM_TYPE", Main(), out s)) { comType = Convert.ToInt32(s); } else { comType = 0; }
        if (!this.IsInFQ() && comType < 100) { return NodeImage.COM_NODE_CLOSE_YELLOW; }
        foreach (Component sub in subComponents) {
          if (sub.GetAttr("COM_TYPE", sub.Main(), out s)) { comType = Convert.ToInt32(s); } else { comType = 0; }
          if (!sub.IsInFQ() && comType < 100) { return NodeImage.COM_NODE_CLOSE_YELLOW; }
        }
        return NodeImage.COM_NODE_CLOSE_GREEN;
      }
    }
  }
}
