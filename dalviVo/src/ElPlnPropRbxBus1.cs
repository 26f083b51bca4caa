/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropRbxBus1 : ElPropInt
    {
        public ElPlnPropRbxBus1()
        {
        }
    }
}
