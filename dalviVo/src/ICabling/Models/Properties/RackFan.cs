/*
 * Two-valued setting stating whether a rack fan is present.
 */
namespace dalviVo.ICabling.Models.Properties
{
    public enum RackFan
    {
        Present,
        NotPresent
    }
}
