/*
 * Subclass of ElPropInt with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropCblTemp1 : ElPropInt
    {
        public ElPlnPropCblTemp1()
        {
        }
    }
}
