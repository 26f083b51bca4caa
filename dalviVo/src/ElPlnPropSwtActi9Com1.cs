/*
 * Subclass of ElPropInt that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtActi9Com1 : ElPropInt
    {
        public ElPlnPropSwtActi9Com1()
        {
        }
    }
}
