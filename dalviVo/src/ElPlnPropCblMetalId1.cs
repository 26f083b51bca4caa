/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropCblMetalId1 : ElPropInt
    {
        public ElPlnPropCblMetalId1()
        {
        }
    }
}
