using System.Collections.Generic;
using selriLia;

namespace VelbeTro {
  /* Una Entry in un array di udil di un impianto o componente */
  [DataContract(IsReference = true)]
  public class UdilEntry {
    [DataMember] public long       ude_id;           /* Id univoco */
    [DataMember] public string     ude_method_name;  /* Nome del metodo */
    [DataMember] public long       ude_exec_date;    /* Data di esecuzione */
    [DataMember] public string     history;          /* Le history del FrameQuadro. */
    [DataMember] public List<TVar> vars;             /* Variabili del metodo */
    [DataMember] public List<TSelCode> codes;        /* Codici da inserire nell'impianto */
    [DataMember] public UdilJournal journal;
    public UdilEntry() { this.vars = new List<TVar>(); this.codes = new List<TSelCode>(); this.journal = new UdilJournal(); history = ""; }
    /// <summary>
    /// The copy gets fresh var and code lists. journal is not copied and stays null on the copy.
    /// </summary>
    public UdilEntry(UdilEntry src) {
      this.vars = new List<TVar>(); this.codes = new List<TSelCode>();
      this.ude_id= src.ude_id;
      this.ude_method_name= src.ude_method_name;
      this.ude_exec_date= src.ude_exec_date;
      this.history= src.history;
      foreach (TVar v in src.vars) { this.vars.Add(new TVar(v)); }
      foreach (TSelCode s in src.codes) { this.codes.Add(new TSelCode(s)); }
    }
  }
}
