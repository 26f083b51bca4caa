// Type definition: switch

using System;
using System.Collections.Generic;
using System.Security.Cryptography;

namespace dalviVo;

// Cut Core List Functions

public class TeCutRgM
{
    public int Ref;
    public double inMin;
    public TKnobs.KnobType regKnob;
    public double regVal;
    public double tol;

    /// <summary>
    /// Copies the five arguments as given with no validation, so a negative inMin or tol is stored
    /// unchanged.
    /// </summary>
    public TeCutRgM(int _ref, double _inMin, TKnobs.KnobType _regKnob, double _regVal, double _tol)
    {
        Ref = _ref;
        inMin = _inMin;
        regKnob = _regKnob;
        regVal = _regVal;
        tol = _tol;
    }
}
/// <summary>
/// Kept as a list instead of a dictionary, so several rows may share one Ref and they keep
/// insertion order.
/// </summary>
public class TtCutRgM : List<TeCutRgM> { }
