/*
 * Names drawing file format releases as enum members, declared in ascending release order from
 * R2.5 to R2018.
 */
namespace SeldeVia
{
    public enum FileVersions
    {
        vicVersionR2_5,
        vicVersionR2_6,
        vicVersionR9,
        vicVersionR10,
        vicVersionR11_12,
        vicVersionR13,
        vicVersionR14,
        vicVersionR2000,
        vicVersionR2004,
        vicVersionR2007,
        vicVersionR2010,
        vicVersionR2013,
        vicVersionR2018
    }

}
