/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropCblPosId1 : ElPropInt
    {
        public ElPlnPropCblPosId1()
        {
        }
    }
}
