/*
 * Adds nothing to ElPropInt; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropCblTempUnderground1 : ElPropInt
    {
        public ElPlnPropCblTempUnderground1()
        {
        }
    }
}
