/*
 * Maps integer keys to entries tying a modId to a size, three generic doubles data1 to data3 and a
 * rulMask int, all copied as given by the constructor, with no validation.
 */
namespace dalviVo;

// Switch Isolator List Functions

public class TeIsoSiz
{
    public int modId;
    public double size;
    public double data1;
    public double data2;
    public double data3;
    public int rulMask;

    public TeIsoSiz(int _modId, double _size, double _data1, double _data2, double _data3, int _rulMask)
    {
        modId = _modId;
        size = _size;
        data1 = _data1;
        data2 = _data2;
        data3 = _data3;
        rulMask = _rulMask;
    }
}

public class TtIsoSiz : Dictionary<int, TeIsoSiz> { }
