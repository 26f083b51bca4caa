/*
 * Maps integer keys to curve entries with lookup ints, In, axis bounds and two 14-slot arrays x
 * and y allocated per instance; points is a separate int, so indexing past slot 13 throws.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeTCCurve
{
    public int swtMod;
    public int swtTyp;
    public int cutMod;
    public int curves;
    public int points;
    public double In;
    public int xMin;
    public int xMax;
    public int yMin;
    public int yMax;
    public double[] x = new double[14]; // I/Ir (%)
    public double[] y = new double[14]; // Tripping time (s)
}

public class TtTCCurve : Dictionary<int, TeTCCurve> { }
