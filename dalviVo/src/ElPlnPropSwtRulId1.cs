/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropSwtRulId1 : ElPropInt
    {
        public ElPlnPropSwtRulId1()
        {
        }
    }
}
