/*
 * Two string properties, one named for defaults, adding nothing to ElPropStr.
 */
namespace dalviVo.ICabling.Models.Properties;

public class CommonDescriptionWithDefaultsProp : ElPropStr
{
}

public class CommonDescriptionProp : ElPropStr
{
}
