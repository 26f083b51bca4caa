/*
 * Adds nothing to ElPropDbl; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropSwtMinSca1 : ElPropDbl
    {
        public ElPlnPropSwtMinSca1()
        {
        }
    }
}
