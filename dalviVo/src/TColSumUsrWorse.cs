/*
 * Presents the worse case of a production summary and a consumption summary. For reqP, reqQ and
 * the reqIb currents it returns whichever of the two is larger, taking cons on a tie. It forwards
 * tens, the motor values and the remaining fields from cons alone.
 */
namespace dalviVo
{
	public class TColSumUsrWorse
	{
		private TColSumUsr prod;

		private TColSumUsr cons;

		public double reqP
		{
			get
			{
				if (!(prod.reqP > cons.reqP))
				{
					return cons.reqP;
				}
				return prod.reqP;
			}
		}

		public double reqQ
		{
			get
			{
				if (!(prod.reqQ > cons.reqQ))
				{
					return cons.reqQ;
				}
				return prod.reqQ;
			}
		}

		public double reqPmotors => cons.reqPmotors;

		public double reqQmotors => cons.reqQmotors;

		public double reqIb
		{
			get
			{
				if (!(prod.reqIb > cons.reqIb))
				{
					return cons.reqIb;
				}
				return prod.reqIb;
			}
		}

		public double reqIbR
		{
			get
			{
				if (!(prod.reqIbR > cons.reqIbR))
				{
					return cons.reqIbR;
				}
				return prod.reqIbR;
			}
		}

		public double reqIbS
		{
			get
			{
				if (!(prod.reqIbS > cons.reqIbS))
				{
					return cons.reqIbS;
				}
				return prod.reqIbS;
			}
		}

		public double reqIbT
		{
			get
			{
				if (!(prod.reqIbT > cons.reqIbT))
				{
					return cons.reqIbT;
				}
				return prod.reqIbT;
			}
		}

		public int tens => cons.tens;

		public double cosPhi
		{
			get
			{
				// Picks prod.cosPhi unless cons.cosPhi is positive and either below prod.cosPhi or
				// prod.cosPhi is -1. For example, cons 0.9 with prod 0.8 gives 0.8, while cons 0.9
				// with prod -1 gives 0.9.
				if (!(cons.cosPhi > 0.0) || (!(cons.cosPhi < prod.cosPhi) && prod.cosPhi != -1.0))
				{
					return prod.cosPhi;
				}
				return cons.cosPhi;
			}
		}

		public double cosPhiNoPha => cons.cosPhiNoPha;

		public double reqQNoPha => cons.reqQNoPha;

		public double maxDv => cons.maxDv;

		public double appliedKc => cons.appliedKc;

		public int numMotors => cons.numMotors;

		public TColSumUsrWorse(TColSumUsr _prod, TColSumUsr _cons)
		{
			prod = _prod;
			cons = _cons;
		}
	}
}
