/*
 * Adds nothing to ElPropDbl; only its distinct type sets it apart.
 */
namespace dalviVo
{
    public class ElPlnPropUsrKe1 : ElPropDbl
    {
        public ElPlnPropUsrKe1()
        {
        }
    }
}
