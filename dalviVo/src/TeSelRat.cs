/*
 * Maps integer keys to entries of two cut type ids and two doubles irOnIr and imOnIm; the
 * constructor takes the dw id before the uw id.
 */
namespace dalviVo;

public class TeSelRat
{
    public int dwCutTypId;
    public int uwCutTypId;
    public double irOnIr;
    public double imOnIm;

    public TeSelRat(int _dwCutTypId, int _uwCutTypId, double _irOnIr, double _imOnIm)
    {
        dwCutTypId = _dwCutTypId;
        uwCutTypId = _uwCutTypId;
        irOnIr = _irOnIr;
        imOnIm = _imOnIm;
    }
}

public class TtSelRat : Dictionary<int, TeSelRat> { } // Key: swtType
