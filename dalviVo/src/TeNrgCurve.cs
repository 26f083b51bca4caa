/*
 * Holds curve rows in a list, each with lookup ints, In and iccMax, axis bounds and fixed
 * five-slot x and y arrays.
 */
using System.Collections.Generic;

namespace dalviVo;

// Switch Core List Functions

public class TeNrgCurve
{
    public int tens;
    public int swtMod;
    public int swtTyp;
    public int cutMod;
    public int poles = 0;
    /// <summary>
    /// points starts at 0 and is not tied to the array length of 5, so indexing x or y past 4
    /// throws IndexOutOfRangeException.
    /// </summary>
    public int points = 0;
    public double In;
    public double iccMax;
    public int xMin;
    public int xMax;
    public int yMin;
    public int yMax;
    public double[] x = new double[5]; // I/Ir (%)
    public double[] y = new double[5]; // I^2t (kA^2s)
}

public class TtNrgCurve : List<TeNrgCurve> { }
