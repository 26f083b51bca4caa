/*
 * TSwtId and TIsoId hold famId, modId and, for TSwtId, typId, default each to -1, count as empty
 * when any is negative and compare by value through == and !=; TId2 is an inclusive range id0..id1
 * whose Num is zero when empty.
 */
namespace dalviVo
{
	public class TSwtId
	{
		// members

		public int famId;
		public int modId;
		public int typId;

		// methods

		public TSwtId()
		{
			famId = modId = typId = -1;
		}

		public TSwtId(int f, int m, int t)
		{
			famId = f;
			modId = m;
			typId = t;
		}

		public bool IsEmpty()
		{
			// Any negative id counts, not only -1, so new TSwtId(3, -2, 5) is empty.
			return famId < 0 || modId < 0 || typId < 0;
		}

		public static bool operator==(TSwtId c1, TSwtId c2 )
		{ 
			if ( ((object)c1 == null) || ((object)c2 == null) )
			{
				return ( ((object)c1 == null) && ((object)c2 == null) );
			}

			// Two nulls compare equal; one null against an instance compares unequal.
			return ( (c1.famId == c2.famId) && (c1.modId == c2.modId) && (c1.typId == c2.typId) );
		}
		public static bool operator!=(TSwtId c1, TSwtId c2 )
		{
			if ( ((object)c1 == null) || ((object)c2 == null) )
			{
				return ( ((object)c1 != null) || ((object)c2 != null) );
			}

			return ( (c1.famId != c2.famId) || (c1.modId != c2.modId) || (c1.typId != c2.typId) );
		}
	}

	public class TIsoId
	{
		// members

		public int famId;
		public int modId;

		// methods

		public TIsoId()
		{
			famId = modId = -1;
		}

		public TIsoId(int _famId, int _modId)
		{
			famId = _famId;
			modId = _modId;
		}

		public bool IsEmpty()
		{
			return famId < 0 || modId < 0;
		}
		public static bool operator==(TIsoId c1, TIsoId c2)
		{
			if (((object)c1 == null) || ((object)c2 == null))
			{
				return (((object)c1 == null) && ((object)c2 == null));
			}

			return ((c1.famId == c2.famId) && (c1.modId == c2.modId));
		}

		public static bool operator!=(TIsoId c1, TIsoId c2)
		{
			if (((object)c1 == null) || ((object)c2 == null))
			{
				return (((object)c1 != null) || ((object)c2 != null));
			}

			return ((c1.famId != c2.famId) || (c1.modId != c2.modId));
		}
	}

	public class TId2
	{
		// members

		public int id0;
		public int id1;

		// methods

		public TId2()
		{
			id0 = id1 = -1;
		}

		public TId2(int i0, int i1)
		{
			id0 = i0;
			id1 = i1;
		}

		public bool IsEmpty()
		{
			// Reversed bounds also count as empty. Example: (2, 5) gives Num 5 + 1 - 2 = 4, while
			// (5, 2) gives 0.
			return id0 < 0 || id1 < 0 || id1 < id0;
		}

		public int Num()
		{
			if(!IsEmpty())
				return id1 + 1 - id0;

			return 0;
		}
	}
}
