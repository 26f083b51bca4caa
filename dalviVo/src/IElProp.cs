namespace dalviVo
{
    //interfaccia comune a tutte le proprietà
    public interface IElProp
    {
        //calcola il valore di una proprietà in funzione di quelli delle proprietà da cui dipende
        int calc(TCalcData dat);
        //restituisce l'etichetta di visualizzazione
        string ShowLabel(TCalcData dat);//qui viene passata cd con tutti i dati utili sull'oggetto cui la proprietà appartiene
        //testo contente la descrizione della categoria della proprietà(es. categoria #3) 
        string GetCategory();
        //restituisce la stringa piena da tabella da scrivere nella cella della tabella
        string ShowData(TCalcData dat); //qui viene passata cd con tutti i dati utili sull'oggetto cui la proprietà appartiene
        //sottofinestra di editing specifica di ciascuna proprietà
        TEditData EditData(TCalcData dat); //qui viene passata cd con tutti i dati utili sull'oggetto cui la proprietà appartiene
        //restituisce vero se la cella in tabella deve esser visibile
        bool IsBrowsable();
        //restituisce vero se la cella in tabella deve esser di sola lettura
        bool IsReadOnly();
        //restituisce true se per quella proprietà c'è valore esplicito
        bool UserValueSet();
    }
}
