/*
 * Keeps rows tying upsMod and swtTyp ids to a cut id, two cut sizes and a downstream flag in a
 * list, so rows can repeat.
 */
namespace dalviVo;

// UPS Core List Functions

public class TeUpsSwt
{
    public int vMax; 
    public int upsMod;
    public int swtTyp;
    public int cutId;
    public double cutSiz;
    public double cutSizMin;
    public bool downstream;
}

public class TtUpsSwt : List<TeUpsSwt> { }
