namespace dalviVo;

// Cut Core List Functions

using System.Linq;
/// <summary>
/// Tr setting values, keyed by id and grouped by Ref.
/// </summary>
public class TeCutTr
{
    public int Ref;
    public double reg;
    public string desc;

    public TeCutTr(int _ref, double _reg, string _desc)
    {
        Ref = _ref;
        reg = _reg;
        desc = _desc;
    }
}

public class TtCutTr : Dictionary<int, TeCutTr>
{
    /// <summary>
    /// Returns the key in Ref whose reg equals the reg of key val, or 8.0 when val is absent;
    /// otherwise the first key found in Ref, or -1 when Ref has none.
    /// </summary>
    public int Find(int Ref, int val)
    {
        TryGetValue(val, out TeCutTr? vRef);
        double req = (vRef != null) ? vRef.reg : 8.0;
        int fit = -1;
        
        foreach(var eRef in Values)
            if(eRef != null && eRef.Ref == Ref)
            {
                // Finds the key by scanning all entries, so the loop costs O(n^2).
                var key = this.First(x => x.Value == eRef).Key;
                // A negative req is never matched exactly, so the first key in Ref is used.
                if(req >= 0 && eRef.reg == req) // PATCH 2023/11/27/R03: limited best fit in case req = -1, otherwise at-64 check (Ir=0.25,TR=7) could go completely wrong (it gives Im=0.45)
                    return key;
                if(fit < 0) fit = key;
            }

        return fit;
    }
}
