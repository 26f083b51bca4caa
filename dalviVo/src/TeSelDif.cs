/*
 * Maps integer keys to entries of four doubles, uwIdn, uwTdn, dwIdn and dwTdn, plus a validMsk
 * int, all set once by the constructor in that order.
 */
namespace dalviVo;

public class TeSelDif
{
    public double uwIdn;
    public double uwTdn;
    public double dwIdn;
    public double dwTdn;
    public int validMsk;

    public TeSelDif(double _uwIdn, double _uwTdn, double _dwIdn, double _dwTdn, int _validMsk)
    {
        uwIdn = _uwIdn;
        uwTdn = _uwTdn;
        dwIdn = _dwIdn;
        dwTdn = _dwTdn;
        validMsk = _validMsk;
    }
}

public class TtSelDif : Dictionary<int, TeSelDif> { } // Key: uwDif * 10 + dwDif
