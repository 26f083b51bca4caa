/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropSwtCutRelId801 : ElPropInt
    {
        public ElPlnPropSwtCutRelId801()
        {
        }
    }
}
