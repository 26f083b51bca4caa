/*
 * Groups the summary objects. The constructor marks production as the production side and then
 * builds usr over production and consumption, so usr compares exactly those two instances.
 */
namespace dalviVo
{
	public class TColSummary
	{
		public TColSumUsrWorse usr;

		public TColSumPow pow = new TColSumPow();

		public TColSumUsr production = new TColSumUsr();

		public TColSumUsr consumption = new TColSumUsr();

		public TColSumSwt swt = new TColSumSwt();

		public TColSumIso iso = new TColSumIso();

		public TColSumCbl cbl = new TColSumCbl();

		public TColSumEnd end = new TColSumEnd();

		public TColSumBal balProduction = new TColSumBal();

		public TColSumBal balConsumption = new TColSumBal();

		public TColSummary()
		{
			production.isProduction = true;
			usr = new TColSumUsrWorse(production, consumption);
		}
	}
}
