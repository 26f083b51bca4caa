using System;
using System.Collections.Generic;

namespace IxvaRex
{
    #region Classi di comunicazione

    /// <summary>
    /// Costituente della query verso il server IxlaRen
    /// indica il nome del file presente all'interno del pacchetto di aggiornamento
    /// </summary>
    public class PriceList
    {
        /// <summary>
        /// Codice del paese
        /// </summary>
        public string Country { get; set; }
        /// <summary>
        /// Data di esportazione del file Codici del prezzo scelto
        /// </summary>
        public int LastValDate { get; set; }
    }

    /// <summary>
    /// Update query per ricevere l'aggiornamento del software
    /// </summary>
    [Serializable]
    public class UpdateQuery 
    {
        /// <summary>
        /// Codice dell'applicazione da aggiornare (IPI, EXI, EPD, EPB)
        /// </summary>
        public string appCode = "";

        /// <summary>
        /// Ambiente dell'applicazione da aggiornare (PRD, QA, DEV)
        /// </summary>
        public string appChannel = "PRD";

        /// <summary>
        /// Codice del paese (IT, FR)
        /// </summary>
        public string country = "";

        /// <summary>
        /// Codice del termopartner in uso
        /// </summary>
        public string termopartnerCode = "TE";

        /// <summary>
        /// Versione dell'applicazione da aggiornare
        /// </summary>
        public string appVer = "";

        /// <summary>
        /// elenco dei singoli Price List Country con il relativo Price List Validity Date
        /// </summary>
        public List<PriceList> priceLists = null;

    }

    #endregion
}
