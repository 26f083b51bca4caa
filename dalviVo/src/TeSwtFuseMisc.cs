/*
 * Pairs enum values with description strings in three small classes, for switch-fuse types,
 * fuse-base auxiliaries and fuse-disconnector auxiliaries. Each is collected in a dictionary keyed
 * by integer id. The constructors set both fields as given, and the dictionary key is separate
 * from the enum value, so nothing here ties one to the other.
 */
using System.Collections.Generic;

namespace dalviVo
{
    public class TeSwtFuseType
    {
        public SwtFuseType val;
        public string desc;

        public TeSwtFuseType(SwtFuseType v, string d)
        {
            val = v;
            desc = d;
        }
    }

    public class TtSwtFuseType : Dictionary<int, TeSwtFuseType>
    {
        public TtSwtFuseType() : base()
        { }
    }

    public class TeFuseBaseAux
    {
        /// <summary>
        /// Same enum type as TeFuseBase.aux, so these entries can supply text for that field.
        /// </summary>
        public FuseBaseAux val;
        public string desc;

        public TeFuseBaseAux(FuseBaseAux v, string d)
        {
            val = v;
            desc = d;
        }
    }

    public class TtFuseBaseAux : Dictionary<int, TeFuseBaseAux> 
    {
        public TtFuseBaseAux() : base()
        { }
    }

    public class TeFuseDisconnectorAux
    {
        public FuseDisconnectorAux val;
        public string desc;

        public TeFuseDisconnectorAux(FuseDisconnectorAux v, string d)
        {
            val = v;
            desc = d;
        }
    }

    public class TtFuseDisconnectorAux : Dictionary<int, TeFuseDisconnectorAux>
    {
        public TtFuseDisconnectorAux() : base()
        { }
    }
}
