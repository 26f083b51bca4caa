/*
 * Adds nothing to ElPropDbl; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropUsrMaxDv1 : ElPropDbl
    {
        public ElPlnPropUsrMaxDv1()
        {
        }
    }
}
