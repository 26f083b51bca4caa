using selriLia;

namespace VelbeTro {
  public enum DiscountMode  {
    DisNone=0,     /* No charge */
    DisBuyUni,     /* Price list discount. */
    DisBuyTab,     /* Price list with table */
    DisSellUni,    /* Discount customer profile */
    DisSellTab,    /* Sel table customer profile */
    DisChargeUni,
    DisChargeTab
  };
}
