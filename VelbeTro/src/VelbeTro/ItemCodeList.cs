using selriLia;

namespace VelbeTro {
  /// <summary>
  /// A catalogue product line in a kit. Moving it is never allowed, and its icon is fixed.
  /// </summary>
  [DataContract(IsReference = true)]
  public class ItemCodeList {
    [DataMember] public string     icl_itm_code;     // Codice prodotto (= ITM_CODE)
    [DataMember] public long       icl_date;         // Data inserimento nell'elenco
    [DataMember] public short      icl_quantity;     // Quantita'
    [DataMember] public DiscountMode icl_charge_type; // Tipo di ricarico extra
    [DataMember] public float      icl_extra_charge; // Ricarico extra in % o assoluto
    [DataMember] public float      icl_total_charge; // Ricarico totale calcolato
    public ItemCodeList Duplicate() { return this.MemberwiseClone() as ItemCodeList; }
    public bool CanMove() { return false; }
    public NodeImage GetNodeImage(bool open) { return NodeImage.ITEM_NODE_CLOSE; }
  }
}
