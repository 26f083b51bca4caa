/*
 * Wraps a TeSwtIcc reference with its own SwtPoles mask, so the list can pair one row with
 * different masks without copying the row.
 */
namespace dalviVo;

// Switch Core List Functions

public class TqSwtIccRef
{
    public TeSwtIcc Ref;
    public SwtPoles msk;

    public TqSwtIccRef(TeSwtIcc _ref, SwtPoles _msk)
    {
        Ref = _ref;
        msk = _msk;
    }
}

public class TqSwtIcc : List<TqSwtIccRef> { }
