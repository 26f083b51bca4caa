/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtNoPN1 : ElPropInt
    {
        public ElPlnPropSwtNoPN1()
        {
        }
    }
}
