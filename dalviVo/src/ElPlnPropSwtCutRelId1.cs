/*
 * Subclass of ElPropInt with no added members; only its type differs.
 */
namespace dalviVo
{
    public class ElPlnPropSwtCutRelId1 : ElPropInt
    {
        public ElPlnPropSwtCutRelId1()
        {
        }
    }
}
