/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtDifClsId1 : ElPropInt
    {
        public ElPlnPropSwtDifClsId1()
        {
        }
    }
}
