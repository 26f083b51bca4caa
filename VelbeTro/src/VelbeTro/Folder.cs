/*
 * Groups components and item and user code lists into a folder that can be deep-copied and that
 * reports whether it carries any codes. HasCodes falls back to HasCodesCom, which asks each
 * component whether its Main() passes IsExec.
 */
using System.Collections.Generic;
using selriLia;

namespace VelbeTro {
  [DataContract(IsReference = true)]
  public class Folder {
    [DataMember] public string         fol_name;           /* Nome Folder */
    [DataMember] public DiscountMode   fol_charge_type;    /* Tipo di ricarico extra */
    [DataMember] public float          fol_extra_charge;   /* Ricarico extra in % o assoluto di tipo folder */
    [DataMember] public float          fol_total_charge;   /* Ricarico totale di tipo folder=sconto + extra folder o assoluto */
    [DataMember] public short          fol_open_node;      /* Nodo aperto o chiuso */
    [DataMember] public RepFlag        fol_rep_flags;      /* Esportazione per report. */
    [DataMember] public List<Component>components;         /* List of components */
    [DataMember] public List<ItemCodeList> itemcodes;      /* Codici prodotto */
    [DataMember] public List<UserCodeList> usercodes;      /* Codici utente */
    public override string ToString() { return fol_name; }
    /// <summary>
    /// Lists start empty and reports default to rpImport, so Duplicate and HasCodes can iterate
    /// without null checks.
    /// </summary>
    public Folder() {
      components = new List<Component>();
      itemcodes = new List<ItemCodeList>();
      usercodes = new List<UserCodeList>();
      fol_rep_flags = RepFlag.rpImport;
    }
    public Folder Duplicate() {
      // After the shallow clone, all three lists are rebuilt so the copy owns its own components
      // and code entries. Each cloned component is re-parented to newFol.
      Folder newFol= this.MemberwiseClone() as Folder;
      newFol.components = new List<Component>();
      newFol.itemcodes = new List<ItemCodeList>();
      newFol.usercodes = new List<UserCodeList>();
      Component cSub;
      foreach (Component sub in components) {
        cSub = sub.Duplicate();
        cSub.parent = newFol;
        newFol.components.Add(cSub);
      }
      foreach (ItemCodeList ic in this.itemcodes) {
        newFol.itemcodes.Add(ic.Duplicate());
      }
      foreach (UserCodeList uc in this.usercodes) {
        newFol.usercodes.Add(uc.Duplicate());
      }
      return newFol;
    }

    /// <summary>
    /// Returns false for every folder.
    /// </summary>
    public bool CanMove() { return false; }

    public bool HasCodes() {
      if (this.usercodes.Count > 0 || this.itemcodes.Count > 0 || HasCodesCom())
        return true;
      return false;
    }
    public bool HasCodesCom() {
      foreach (Component com in components) {
        // Returns true on the first component that passes IsExec for its Main(); an empty folder
        // gives false.
        if (com.IsExec(com.Main()))
          return true;
      }
      return false;
    }

    public NodeImage GetNodeImage(bool open) {
      if (!open) { return NodeImage.FOLDER_NODE_CLOSE; } else { return NodeImage.FOLDER_NODE_OPEN; }
    }
  }
}
