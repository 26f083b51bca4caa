/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropCblMarkId1 : ElPropInt
    {
        public ElPlnPropCblMarkId1()
        {
        }
    }
}
