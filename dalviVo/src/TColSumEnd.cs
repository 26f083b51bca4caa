/*
 * Keeps four per-slot records of end-of-column results and answers queries either for one slot or,
 * through the index -1, across slots. Each getter and setter resolves its index against the shared
 * list sum. The setters and the isValid, validRX and col getters treat -1 as the last slot. The
 * numeric and status getters instead treat -1 as a request to combine every slot whose isValid
 * flag is set. Values are written with the set_ methods and slots are switched in or out with
 * set_valid; reads then go per slot or combined.
 */
using System;
using System.Collections.Generic;
using System.Linq;
namespace dalviVo
{
	public class TColSumEnd
	{
		/// <summary>
		/// One slot's results; its isValid flag decides whether the slot enters the combined values
		/// returned for index -1.
		/// </summary>
		public class Tagsum
		{
			public bool validRX;

			public double totR20F;

			public double totXF;

			public double totDv;

			public double iccMaxF;

			public double iccMaxFN;

			public double iccMaxN;

			public double iccMaxP;

			public double iccMinF;

			public double iccMinP;

			public TProStatus proTerOvl;

			public TProStatus proFltMin;

			public TProStatus proFltMax;

			public TProStatus proFltPe;

			public double proIter;

			public double proIflt;

			public TElColData col;

			public bool isValid;

			public Tagsum()
			{
			}

			/// <summary>
			/// Copies every field declared above from copy, one field at a time.
			/// </summary>
			public Tagsum(Tagsum copy)
			{
				isValid = copy.isValid;
				validRX = copy.validRX;
				totR20F = copy.totR20F;
				totXF = copy.totXF;
				totDv = copy.totDv;
				iccMaxF = copy.iccMaxF;
				iccMaxFN = copy.iccMaxFN;
				iccMaxN = copy.iccMaxN;
				iccMaxP = copy.iccMaxP;
				iccMinF = copy.iccMinF;
				iccMinP = copy.iccMinP;
				proTerOvl = copy.proTerOvl;
				proFltMin = copy.proFltMin;
				proFltMax = copy.proFltMax;
				proFltPe = copy.proFltPe;
				proIter = copy.proIter;
				proIflt = copy.proIflt;
				col = copy.col;
			}
		}

		/// <summary>
		/// Built with four slots by the constructor; being public, callers may add or remove slots,
		/// which changes what Count, the -1 lookups and the combined reads see.
		/// </summary>
		public List<Tagsum> sum;

		/// <summary>
		/// Starts with slot 0 valid and slots 1 to 3 invalid, all numbers 0.0, so until set_valid
		/// is called a combined read such as totR20F() sees only slot 0 and returns 0.0, because
		/// the first valid value always replaces the starting -1.0.
		/// </summary>
		public TColSumEnd()
		{
			sum = new List<Tagsum>();
			sum.Add(new Tagsum());
			sum.Add(new Tagsum());
			sum.Add(new Tagsum());
			sum.Add(new Tagsum());
			sum[0].isValid = true;
			sum[1].isValid = false;
			sum[2].isValid = false;
			sum[3].isValid = false;
		}

		/// <summary>
		/// LINQ Count over the list, which is 4 after construction.
		/// </summary>
		public int Count()
		{
			return sum.Count();
		}

		/// <summary>
		/// Index -1 reads the last slot rather than combining slots; an index outside the list
		/// yields false instead of throwing.
		/// </summary>
		public bool isValid(int idx = -1)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				// sum.Last() throws InvalidOperationException when the list is empty, so -1 needs
				// at least one slot.
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum == null)
			{
				return false;
			}
			return tagsum.isValid;
		}

		/// <summary>
		/// Same lookup as isValid: -1 means the last slot, and an out-of-range index gives false.
		/// </summary>
		public bool validRX(int idx = -1)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum == null)
			{
				return false;
			}
			return tagsum.validRX;
		}

		/// <summary>
		/// For an index other than -1, returns that slot's value; for -1, returns the largest
		/// totR20F among valid slots, or -1.0 when no slot is valid. Example: valid slots holding
		/// 3.5 and 7.0 and an invalid slot holding 9.0 give 7.0.
		/// </summary>
		public double totR20F(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				// The index must lie within 0 to Count()-1 here; outside that range tagsum stays
				// null and reading the field throws NullReferenceException, with no fallback as in
				// isValid.
				return tagsum.totR20F;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				// While the running value is negative, the next valid slot replaces it whatever
				// its value; this is what lets the first valid slot displace the -1.0 start even
				// when it holds 0.0.
				if (item.isValid && (num < 0.0 || num < item.totR20F))
				{
					num = item.totR20F;
				}
			}
			return num;
		}

		/// <summary>
		/// Same per-slot or combined-maximum rule as totR20F, applied to totXF.
		/// </summary>
		public double totXF(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.totXF;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.totXF))
				{
					num = item.totXF;
				}
			}
			return num;
		}

		/// <summary>
		/// Unlike the other numeric getters, an out-of-range index returns -1.0 instead of reading
		/// a missing slot, so a caller cannot tell it apart from the combined result when no slot
		/// is valid.
		/// </summary>
		public double totDv(int idx = -1)
		{
			if (idx != -1)
			{
				if (idx >= 0 && idx < sum.Count)
				{
					return sum[idx].totDv;
				}
				return -1.0;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid)
				{
					if (num < 0.0 || num < item.totDv)
					{
						num = item.totDv;
					}
				}
			}
			return num;
		}

		/// <summary>
		/// Per-slot value or, for -1, the largest iccMaxF among valid slots, by the totR20F rule.
		/// </summary>
		public double iccMaxF(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMaxF;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMaxF))
				{
					num = item.iccMaxF;
				}
			}
			return num;
		}

		public double iccMaxFN(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMaxFN;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMaxFN))
				{
					num = item.iccMaxFN;
				}
			}
			return num;
		}

		public double iccMaxN(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMaxN;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMaxN))
				{
					num = item.iccMaxN;
				}
			}
			return num;
		}

		public double iccMaxP(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMaxP;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMaxP))
				{
					num = item.iccMaxP;
				}
			}
			return num;
		}

		/// <summary>
		/// The combined read also keeps the largest iccMinF among valid slots, using the same
		/// comparison as the maximum getters.
		/// </summary>
		public double iccMinF(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMinF;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMinF))
				{
					num = item.iccMinF;
				}
			}
			return num;
		}

		/// <summary>
		/// The combined read keeps the largest iccMinP of the valid slots, as iccMinF does.
		/// </summary>
		public double iccMinP(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.iccMinP;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.iccMinP))
				{
					num = item.iccMinP;
				}
			}
			return num;
		}

		/// <summary>
		/// For -1, starts from TProStatus.proNA and keeps the status that compares greatest, by the
		/// enum's underlying order, among valid slots; with no valid slot, or none above proNA, the
		/// result is proNA.
		/// </summary>
		public TProStatus proTerOvl(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proTerOvl;
			}
			TProStatus status = TProStatus.proNA;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && status < item.proTerOvl)
				{
					status = item.proTerOvl;
				}
			}
			return status;
		}

		/// <summary>
		/// Same greatest-status rule as proTerOvl, applied to proFltMin.
		/// </summary>
		public TProStatus proFltMin(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proFltMin;
			}
			TProStatus status = TProStatus.proNA;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && status < item.proFltMin)
				{
					status = item.proFltMin;
				}
			}
			return status;
		}

		public TProStatus proFltMax(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proFltMax;
			}
			TProStatus status = TProStatus.proNA;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && status < item.proFltMax)
				{
					status = item.proFltMax;
				}
			}
			return status;
		}

		/// <summary>
		/// Same greatest-status rule as proTerOvl, applied to proFltPe.
		/// </summary>
		public TProStatus proFltPe(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proFltPe;
			}
			TProStatus status = TProStatus.proNA;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && status < item.proFltPe)
				{
					status = item.proFltPe;
				}
			}
			return status;
		}

		/// <summary>
		/// Per-slot or combined-maximum value as in totR20F; the combined form returns -1.0 when no
		/// slot is valid.
		/// </summary>
		public double proIter(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proIter;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.proIter))
				{
					num = item.proIter;
				}
			}
			return num;
		}

		public double proIflt(int idx = -1)
		{
			if (idx != -1)
			{
				Tagsum tagsum = null;
				if (idx >= 0 && idx < sum.Count)
				{
					tagsum = sum[idx];
				}
				return tagsum.proIflt;
			}
			double num = -1.0;
			foreach (Tagsum item in sum)
			{
				if (item.isValid && (num < 0.0 || num < item.proIflt))
				{
					num = item.proIflt;
				}
			}
			return num;
		}

		/// <summary>
		/// No default index: -1 reads the last slot and an out-of-range index returns null, never a
		/// combination of slots.
		/// </summary>
		public TElColData col(int idx)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum == null)
			{
				return null;
			}
			return tagsum.col;
		}

		/// <summary>
		/// Marks a slot as taking part (true) or not (false) in the combined reads; -1 targets the
		/// last slot, and an out-of-range index is ignored without error.
		/// </summary>
		public void set_valid(int idx, bool v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.isValid = v;
			}
		}

		public void set_validRX(int idx, bool v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.validRX = v;
			}
		}

		/// <summary>
		/// Setters write one slot only, with -1 meaning the last slot rather than every slot. So
		/// set_totR20F(-1, v) followed by totR20F() returns the maximum over the valid slots; at
		/// construction that is only slot 0, so v is not seen until the last slot is made valid.
		/// Out-of-range indexes are ignored.
		/// </summary>
		public void set_totR20F(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.totR20F = v;
			}
		}

		public void set_totXF(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.totXF = v;
			}
		}

		public void set_totDv(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.totDv = v;
			}
		}

		public void set_iccMaxF(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMaxF = v;
			}
		}

		public void set_iccMaxFN(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMaxFN = v;
			}
		}

		public void set_iccMaxN(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMaxN = v;
			}
		}

		public void set_iccMaxP(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMaxP = v;
			}
		}

		public void set_iccMinF(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMinF = v;
			}
		}

		public void set_iccMinP(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.iccMinP = v;
			}
		}

		/// <summary>
		/// Stores a status in one slot; the combined proTerOvl read counts it only while that slot
		/// is valid.
		/// </summary>
		public void set_proTerOvl(int idx, TProStatus i)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proTerOvl = i;
			}
		}

		public void set_proFltMin(int idx, TProStatus i)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proFltMin = i;
			}
		}

		public void set_proFltMax(int idx, TProStatus i)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proFltMax = i;
			}
		}

		public void set_proFltPe(int idx, TProStatus i)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proFltPe = i;
			}
		}

		public void set_proIter(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proIter = v;
			}
		}

		public void set_proIflt(int idx, double v)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.proIflt = v;
			}
		}

		/// <summary>
		/// Stores the column object for one slot; -1 means the last slot, and an out-of-range index
		/// leaves the list unchanged.
		/// </summary>
		public void set_col(int idx, TElColData c)
		{
			Tagsum tagsum = null;
			if (idx == -1)
			{
				tagsum = sum.Last();
			}
			else if (idx >= 0 && idx < sum.Count)
			{
				tagsum = sum[idx];
			}
			if (tagsum != null)
			{
				tagsum.col = c;
			}
		}
	}
}
