/*
 * Maps integer keys to entries of nullable strings, a double, several ints and two flags; there is
 * no constructor, so each field is set directly.
 */
namespace dalviVo;

// Surge Protection Systems Core List Functions

public class TeDischarger
{
    public string? desc;
    public string? descCAD;
    public string? codeEx1;
    public string? codeEx2;
    public string? codeEx3;
    public string? codeEx4;
    public string? codeEx5;
    public double iccMax;
    public int un;
    public int polMsk;
    public int riskMsk;
    public int limitMsk;
    public bool quick;
    /// <summary>
    /// iimp, imax, In and up are nullable strings, not numbers, so any arithmetic on them first
    /// needs a parse that can fail or meet null.
    /// </summary>
    public string? iimp;
    public string? imax;
    public string? In;
    public string? up;
    public string? typicalTag;
    public bool obsolete;
}

public class TtDischarger : Dictionary<int, TeDischarger> { }
