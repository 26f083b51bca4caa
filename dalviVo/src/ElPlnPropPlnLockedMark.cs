/*
 * Subclass of ElPropInt with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropPlnLockedMark : ElPropInt
    {
        public ElPlnPropPlnLockedMark()
        {
        }
    }
}
