/*
 * Static helpers on TMemDB: a character-code sum for strings and three comparisons whose result
 * sign orders two values.
 */
using System.Net.NetworkInformation;
using System.Numerics;
using System.Reflection.Emit;
using System.Security.Cryptography;

namespace dalviVo
{
    public partial class TMemDB
    {
        #region Auxiliares
        /// <summary>
        /// Sums UTF-16 code units. For example, "AB" gives 65+66=131, "BA" gives the same value,
        /// and an empty string gives 0.
        /// </summary>
        public static int As4ToInt(string str)
        {
            int v = 0;

            for (int i = 0; i < str.Length; ++i)
                v += (int)str[i];

            return v;
        }
        public static int Cmp(int v1, int v2)
        {
            return v1 - v2;
        }
        public static int Cmp(bool v1, bool v2)
        {
            if (v1 == v2)
                return 0;
            else
                if (v1 == false)
                return -1;
            else
                return 1;
        }
        public static int Cmp(double v1, double v2)
        {
            double v = v1 - v2;

            // A NaN difference fails v >= 0.0 and yields -1; for example, Cmp(1.5, 2.0) yields -1.
            if (!(v >= 0.0))
                return -1;
            else
                if (v > 0.0)
                return 1;
            else
                return 0;
        }
        #endregion
    }
}
