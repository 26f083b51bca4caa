/*
 * Maps integer keys to entries of two strings and two doubles, all public fields with no
 * constructor, so each starts null or 0 until assigned.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblI2t
{
    public string sec;
    public string coa;
    public double i2t;
    public double i2tAl;
}

public class TtCblI2t : Dictionary<int, TeCblI2t> { }
