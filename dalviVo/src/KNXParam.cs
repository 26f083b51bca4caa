/*
 * TKnobs holds a setting that is unset, absolute, or one or two multipliers, and turns it into a
 * regulated value for a base I, a description, a packed int and an ordering; TCblSect holds three
 * ints and is empty while sec is -1.
 */
using System;

namespace dalviVo
{
	// ****************************************************************
	// C CKnobs

	public class TKnobs
	{
		public enum KnobType { knNone, knAbs, knRel1, knRel2 };

		// members

		public KnobType type;
		public double rel1;
		public double rel2;
		public string desc;

		// methods

		public TKnobs()
		{
			rel1 = rel2 = 0.0f;
			type = KnobType.knNone;
			desc = "";
		}

		public TKnobs(KnobType t, double _rel1, double _rel2 = 0.0f, string _desc = "")
		{
			type = t;
			rel1 = _rel1;
			rel2 = _rel2;
			desc = _desc;
		}

        public bool IsEmpty()
		{
			return type == KnobType.knNone;
		}

		public int ToInt()
		{
			// The top two bits hold the type; knAbs puts rel1*100 in the low 30 bits, the relative
			// types put rel1*100 in bits 15-29 and rel2*100 in bits 0-14. Example: knRel1 with
			// rel1 = 1.5 gives 0x80000000 + (150 << 15) = 0x804B0000, a negative int.
			UInt32 key = (UInt32)((int)type << 30);

			if (type == KnobType.knAbs)
			{
				// Convert.ToUInt32 rounds to the nearest integer and throws OverflowException
				// below -0.5.
				UInt32 val = Convert.ToUInt32(rel1 * 100);
				key += val & 0x3FFFFFFF;
			}
			else
			{
				UInt32 val = Convert.ToUInt32(rel1 * 100);
				UInt32 val2 = Convert.ToUInt32(rel2 * 100);
				key += ((val & 0x7FFF) << 15);
				key += (val2 & 0x7FFF);
			}

			return (int)key;
		}

		// ---------------------------------------------------------
		// This is the only function to use for calculating absolute
		// no more formula inserted by hand
		public double GetIreg(double I)
		{
			// Example with I = 10: knAbs rel1 4 gives 4, knRel1 1.5 gives 15, knRel2 1.5 and 2
			// gives 30.
			switch (type)
			{
				case KnobType.knNone: return I;
				case KnobType.knAbs: return rel1;
				case KnobType.knRel1: return I*rel1;
				case KnobType.knRel2: return (I* rel1*rel2);
			}
			return 0.0f;
		}

		public double GetAbs() { return rel1; }

		public string GetDesc(double I)
		{
			return GetDesc(I, "{0:0.##}", "{0:0.##}", "{0:0.##}");
		}

		public string GetDesc(double I, string fmt0, string fmt1, string fmt2 )
		{
			string s = "";
			if (type == KnobType.knNone)
				return s;
			// Example: knRel2, rel1 1.5, rel2 2, desc "max", I = 10 gives "30 (1.5x 2x) - max".
			s = string.Format(fmt0,GetIreg(I));
			if (type == KnobType.knRel1 || type == KnobType.knRel2) {
				s += " (";
				s = s + string.Format(fmt1, rel1) + "x";
				if (type == KnobType.knRel2){
					s = s + " " + string.Format(fmt2, rel2) + "x";
				}
				s += ")";
			}
			if (desc != string.Empty){
				s = s + " - " + desc;
			}
			return s;
		}

		public static bool operator==(TKnobs c1, TKnobs c2 )
		{ 
			if ( ((object)c1 == null) || ((object)c2 == null) )
			{
				return ( ((object)c1 == null) && ((object)c2 == null) );
			}

			// desc is ignored, so knobs differing only in description compare equal.
			return ( (c1.type == c2.type) && (c1.rel1 == c2.rel1) && (c1.rel2 == c2.rel2) );
		}
		public static bool operator!=(TKnobs c1, TKnobs c2 )
		{
			if ( ((object)c1 == null) || ((object)c2 == null) )
			{
				return ( ((object)c1 != null) || ((object)c2 != null) );
			}

			return ( (c1.type != c2.type) || (c1.rel1 != c2.rel1) || (c1.rel2 != c2.rel2) );
		}

		public static int Compare(TKnobs knobs1, TKnobs knobs2)
		{
			if (knobs1 == null && knobs2 == null)
				return 0;
			if (knobs1 != null && knobs2 == null)
				return -1;
			if (knobs2 != null && knobs1 == null)
				return 1;

			// Non-null sorts before null, then by GetIreg at base 100: knAbs 50 against knRel1 0.8
			// gives 50 - 80, so -1.
			double d = knobs1.GetIreg(100) - knobs2.GetIreg(100);
			if (d < 0) return -1;
			if (d > 0) return 1;
			return 0;
		}
	}

	// ****************************************************************
	// C Tcblsect

	public class TCblSect
	{
		// members

		public int metal;
		public int num; // number of wires
		public int sec;

		// methods

		public TCblSect()				{ sec = -1; }

		public bool IsEmpty()			{ return sec == -1; }
	}
}
