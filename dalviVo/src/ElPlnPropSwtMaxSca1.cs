/*
 * Subclass of ElPropDbl with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtMaxSca1 : ElPropDbl
    {
        public ElPlnPropSwtMaxSca1()
        {
        }
    }
}
