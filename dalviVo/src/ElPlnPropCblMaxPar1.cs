/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblMaxPar1 : ElPropInt
    {
        public ElPlnPropCblMaxPar1()
        {
        }
    }
}
