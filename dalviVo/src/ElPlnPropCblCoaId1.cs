/*
 * Subclass of ElPropInt with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblCoaId1 : ElPropInt
    {
        public ElPlnPropCblCoaId1()
        {
        }

    }
}
