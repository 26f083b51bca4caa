/*
 * Maps integer keys to entries of a TrafoType, several doubles and ints, two strings and an
 * obsolete flag, set field by field since there is no constructor.
 */
namespace dalviVo;

// Switch Isolator List Functions

public class TeTrafo
{
    public TrafoType type;
    public double siz;
    public double ucc;
    public double pcu;
    public double kIns;
    public double tIns;
    public int unp;
    public int uns;
    public string family;
    public string techSpecTag;
    public bool obsolete;
}

public class TtTrafo : Dictionary<int, TeTrafo> { }
