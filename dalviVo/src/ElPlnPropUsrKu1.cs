/*
 * Subclass of ElPropDbl that adds no members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropUsrKu1 : ElPropDbl
    {
        public ElPlnPropUsrKu1()
        {
        }
    }
}
