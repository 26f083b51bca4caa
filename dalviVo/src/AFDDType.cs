/*
 * Defines the three AFDD kinds, with None as the zero default.
 */
using selriLia;
using VelbeTro;

namespace dalviVo
{
    [System.Reflection.Obfuscation(Exclude = true)]
    public enum AFDDType
    {
        None = 0,
        NoCom = 1,
        Com = 2
    }
}
