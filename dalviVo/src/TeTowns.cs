/*
 * Holds one town record, made of comune, metro, provincia, targa and a capoluogo flag, all set by
 * the constructor.
 */
namespace dalviVo
{
    public class TeTowns
    {
        public string comune;
        public string metro;
        public string provincia;
        public string targa;
        public bool capoluogo;

        /// <summary>
        /// The flag comes before t in the parameter order, unlike the field order.
        /// </summary>
        public TeTowns(string c, string m, string p, bool ca, string t)
        {
            comune = c;
            metro = m;
            provincia = p;
            capoluogo = ca;
            targa = t;
        }
    }
}
