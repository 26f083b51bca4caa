/*
 * Holds a sheet's three areas, working, sheet and plot, each given by two points, along with an
 * empty flag and a description. The constructor fills every point, and the properties hand out the
 * stored arrays themselves.
 */
namespace soltaRa
{
    class clSheet
    {
        /// <summary>
        /// Each point is a two-element array with x at index 0 and y at index 1.
        /// </summary>
        private double[] m_workingAreaP1 = new double[2];
        private double[] m_workingAreaP2 = new double[2];
        private double[] m_sheetAreaP1 = new double[2];
        private double[] m_sheetAreaP2 = new double[2];
        private double[] m_sheetPlotAreaP1 = new double[2];
        private double[] m_sheetPlotAreaP2 = new double[2];
        private bool m_isEmpty = true;
        private string m_sheet_description = "";

        /// <summary>
        /// Copies each coordinate into the arrays allocated by the field initializers rather than
        /// replacing those arrays.
        /// </summary>
        public clSheet(double workingAreaP1_x,
            double workingAreaP1_y,
            double workingAreaP2_x,
            double workingAreaP2_y,
            double areaP1_x,
            double areaP1_y,
            double areaP2_x,
            double areaP2_y,
            double plotAreaP1_x,
            double plotAreaP1_y,
            double plotAreaP2_x,
            double plotAreaP2_y,
            bool isEmpty,
            string description)
        {
            m_workingAreaP1[0] = workingAreaP1_x;
            m_workingAreaP1[1] = workingAreaP1_y;

            m_workingAreaP2[0] = workingAreaP2_x;
            m_workingAreaP2[1] = workingAreaP2_y;

            m_sheetAreaP1[0] = areaP1_x;
            m_sheetAreaP1[1] = areaP1_y;

            m_sheetAreaP2[0] = areaP2_x;
            m_sheetAreaP2[1] = areaP2_y;

            m_sheetPlotAreaP1[0] = plotAreaP1_x;
            m_sheetPlotAreaP1[1] = plotAreaP1_y;

            m_sheetPlotAreaP2[0] = plotAreaP2_x;
            m_sheetPlotAreaP2[1] = plotAreaP2_y;

            m_isEmpty = isEmpty;

            m_sheet_description = description;
        }
        public bool IsEmpty
        {
            get { return m_isEmpty; }
            set { m_isEmpty = value; }
        }
        /// <summary>
        /// The getter returns the stored array, so element writes change this sheet. The setter
        /// keeps the caller's array as given, sharing it, whatever its length.
        /// </summary>
        public double[] WorkingAreaP1
        {
            get { return m_workingAreaP1; }
            set { m_workingAreaP1 = value; }
        }
        public double[] WorkingAreaP2
        {
            get { return m_workingAreaP2; }
            set { m_workingAreaP2 = value; }
        }
        /// <summary>
        /// There is no setter, but the returned array's elements can still be written.
        /// </summary>
        public double[] SheetAreaP1 { get { return m_sheetAreaP1; } }
        public double[] SheetAreaP2 { get { return m_sheetAreaP2; } }
        public double[] SheetPlotAreaP1 { get { return m_sheetPlotAreaP1; } }
        public double[] SheetPlotAreaP2 { get { return m_sheetPlotAreaP2; } }
    }
}
