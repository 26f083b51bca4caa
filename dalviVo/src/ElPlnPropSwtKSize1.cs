/*
 * Subclass of ElPropDbl that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtKSize1 : ElPropDbl
    {
        public ElPlnPropSwtKSize1()
        {
        }
    }
}
