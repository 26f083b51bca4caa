namespace dalviVo;

// Cut Core List Functions

public class TeCutSiz
{
    public int Ref;
    public double size;
    public int rgTref;

    public TeCutSiz(int _ref, double _size, int _rgTref)
    {
        Ref = _ref;
        size = _size;
        rgTref = _rgTref;
    }
    
    /// <summary>
    /// Fails when Ref differs, or when size is positive and outside sizeMin..sizeMax inclusive;
    /// size 0 or below skips the range test. Example: size 63 with range 16..40 fails, while size 0
    /// passes for any range.
    /// </summary>
    public bool Valid(int _Ref, double sizeMin, double sizeMax)
    {
        if(Ref != _Ref || (size > 0 && (size < sizeMin || size > sizeMax)))
            return false;
        return true;
    }
}

public class TtCutSiz : Dictionary<int, TeCutSiz> { }
