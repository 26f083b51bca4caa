/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblCPR1 : ElPropInt
    {
        public ElPlnPropCblCPR1()
        {
        }
    }
}
