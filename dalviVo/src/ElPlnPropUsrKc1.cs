/*
 * Subclass of ElPropDbl with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropUsrKc1 : ElPropDbl
    {
        public ElPlnPropUsrKc1()
        {
        }
    }
}
