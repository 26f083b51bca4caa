using System;
using selriLia;

namespace VelbeTro {
  [DataContract(IsReference = true)]
  public class UserProd {
    [DataMember] public string     upr_code { get; set; }          // Codice prodotto
    [DataMember] public string     upr_desc { get; set; }          // Descrizione prodotto
    [DataMember] public string     upr_discountCat { get; set; }   // Categoria di sconto del prodotto
    [DataMember] public string     upr_discountDesc { get; set; }  // Descrizione categoria di sconto del prodotto.
    /// <summary>
    /// Only an exact empty string counts as none. A null code does not.
    /// </summary>
    public bool IsNone() { return (upr_code == String.Empty); }
  }
  /// <summary>
  /// A user-defined material line in a kit. Duplicate is shallow, which is enough here because
  /// every field is a string or a value.
  /// </summary>
  [DataContract(IsReference = true)]
  public class UserCodeList {
    [DataMember] public string     ucl_code { get; set; }        // Codice materiale.
    [DataMember] public string     ucl_desc { get; set; }        // Descrizione materiale.
    [DataMember] public string     ucl_prod_code { get; set; }   // Codice prodotto.
    [DataMember] public string     ucl_prod_discountCat { get; set; }  // Categoria di sconto del prodotto.
    /// <summary>
    /// Price in the main currency only, as its own comment says.
    /// </summary>
    [DataMember] public double     ucl_price_eu { get; set; }    // Prezzo del materiale solo nella valuta principale.
    [DataMember] public short      ucl_quantity;     // Quantità
    [DataMember] public DiscountMode ucl_charge_type; // Tipo di ricarico extra
    [DataMember] public float      ucl_extra_charge; // Ricarico extra in % o assoluto
    [DataMember] public float      ucl_total_charge; // Ricarico totale calcolato
    public UserCodeList Duplicate() { return MemberwiseClone() as UserCodeList; }
    public bool CanMove() { return false; }
    public override string ToString() {
      return string.Format("[{0}] {1} ({2})", ucl_code, ucl_desc, ucl_quantity);
    }
    public NodeImage GetNodeImage(bool open) { return NodeImage.USER_NODE_CLOSE; }
  }
}
