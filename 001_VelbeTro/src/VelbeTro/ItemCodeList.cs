using selriLia;

namespace VelbeTro {
  /// <summary>
  /// A catalogue product line in a kit. Moving it is never allowed, and its icon is fixed.
  /// </summary>
  public class ItemCodeList {
    public string     icl_itm_code;     // Codice prodotto (= ITM_CODE)
    public long       icl_date;         // Data inserimento nell'elenco
    public short      icl_quantity;     // Quantita'
    public DiscountMode icl_charge_type; // Tipo di ricarico extra
    public float      icl_extra_charge; // Ricarico extra in % o assoluto
    public float      icl_total_charge; // Ricarico totale calcolato
    public ItemCodeList Duplicate() { return this.MemberwiseClone() as ItemCodeList; }
    public bool CanMove() { return false; }
    public NodeImage GetNodeImage(bool open) { return NodeImage.ITEM_NODE_CLOSE; }
  }
}
