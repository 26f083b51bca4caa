/*
 * Subclass of ElPropInt with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblOptPE : ElPropInt
    {
        public ElPlnPropCblOptPE()
        {
        }
    }
}
