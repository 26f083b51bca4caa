/*
 * Subclass of ElPropStr that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblSecInv1 : ElPropStr
    {
        public ElPlnPropCblSecInv1()
        {
        }
    }
}
