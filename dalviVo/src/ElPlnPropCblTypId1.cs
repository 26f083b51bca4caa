/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblTypId1 : ElPropInt
    {
        public ElPlnPropCblTypId1()
        {
        }
    }
}
