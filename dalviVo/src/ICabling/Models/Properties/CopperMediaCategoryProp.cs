/*
 * String-valued list property for copper media category, adding no members.
 */
using dalviVo.ICabling.Models;


namespace dalviVo.ICabling.Models.Properties;

public class CopperMediaCategoryProp : ValuesListProp<string>
{
}
