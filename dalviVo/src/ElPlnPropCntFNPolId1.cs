/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropCntFNPolId1 : ElPropInt
    {
        public ElPlnPropCntFNPolId1()
        {
        }
    }
}
