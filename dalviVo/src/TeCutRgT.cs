// Type definition: switch


namespace dalviVo;

// Cut Core List Functions

public class TeCutRgT
{
    public int Ref;
    public TKnobs.KnobType regKnob;
    public double regVal;

    public TeCutRgT(int _ref, TKnobs.KnobType _regKnob, double _regVal)
    {
        Ref = _ref;
        regKnob = _regKnob;
        regVal = _regVal;
    }
    
    /// <summary>
    /// Returns true only when the stored Ref equals _ref; for example Ref 3 gives true for 3 and
    /// false for 4, and regKnob and regVal play no part.
    /// </summary>
    public bool Valid(int _ref)
    {
        if(Ref != _ref)
            return false;
        return true;
    }
}

/// <summary>
/// A list, so many rows may share a Ref; Valid can pick out the rows of one Ref.
/// </summary>
public class TtCutRgT : List<TeCutRgT> { }
