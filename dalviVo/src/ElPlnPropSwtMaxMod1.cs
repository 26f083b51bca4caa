/*
 * Adds nothing to ElPropDbl; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropSwtMaxMod1 : ElPropDbl
    {
        public ElPlnPropSwtMaxMod1()
        {
        }
    }
}
