/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropSwtFrcDif1 : ElPropInt
    {
        public ElPlnPropSwtFrcDif1()
        {
        }
    }
}
