using System;
using System.Windows.Forms;
using LanraFen.Data;
using System.Drawing;

namespace LanraFen.Charting
{
    /// <summary>
    /// This object stores all the charts that are displayed in the grid
    /// </summary>
    public class ChartGrid : IDisposable
    {
        private Control m_parentControl;
        private Form m_parentForm;
        private ctlChart[] m_chartViews;
        private int m_numRows;
        private int m_numColumns;
        /// <summary>
        /// Sequence number of the next chart to place. The slot is this value modulo the number of
        /// cells, so charts fill the grid in turn and wrap around.
        /// </summary>
        private int m_currentChart;
        /// <summary>
        /// Slot last charted, or -1 if none. Used to clear its highlight when the next chart is
        /// placed.
        /// </summary>
        private int m_prevChartIndex;
        public event EventHandler<EventArgs> DoubleClik;
        /// <summary>
        /// Constructor
        /// </summary>
        public ChartGrid(Form parentForm, Control parentControl)
        {
            m_parentForm = parentForm;
            m_parentControl = parentControl;
            m_numRows = 0;
            m_numColumns = 0;
            m_currentChart = 0;
            m_prevChartIndex = -1;
        }
        /// <summary>
        /// Number of rows in the grid
        /// </summary>
        public int NumRows
        {
            get { return m_numRows; }
        }
        /// <summary>
        /// Number of columns in the grid
        /// </summary>
        public int NumColumns
        {
            get { return m_numColumns; }
        }
        /// <summary>
        /// Number of charts that could be visible in the grid
        /// </summary>
        public int MaxCharts
        {
            get { return m_numRows * m_numColumns; }
        }
        /// <summary>
        /// Whether to highlight the mostly recently charted chart
        /// </summary>
        public bool HighlightCurrent { get; set; }
        /// <summary>
        /// Change the size of the grid by specifying rows and columns
        /// </summary>
        public void SetRowsCols(int rows, int cols)
        {
            // Zero rows or columns would leave a grid with no cells. Resize and Chart also rely on
            // both being nonzero.
            if (rows == 0 || cols == 0)
                throw new ArgumentException("Rows or columns can't be zero");

            m_numRows = rows;
            m_numColumns = cols;
            int oldLen;
            if (m_chartViews == null)
            {
                oldLen = 0;
                m_chartViews = new ctlChart[m_numRows * m_numColumns];
            }
            else
            {
                oldLen = m_chartViews.Length;
                // On shrink, the controls beyond the new count are disposed before the array is
                // truncated. On grow, only the new tail slots are created below, and existing
                // charts keep their data.
                for (int i = m_numRows * m_numColumns; i < oldLen; i++)
                    m_chartViews[i].Dispose();
                Array.Resize(ref m_chartViews, m_numRows * m_numColumns);
            }
            for (int i = oldLen; i < m_chartViews.Length; i++)
            {
                m_chartViews[i] = new ctlChart();
                // Grid cells show the compact header and the last 100 bars.
                m_chartViews[i].Chart.ShowHeaderTimeInterval = false;
                m_chartViews[i].Chart.NumBarsDisplay = 100;
                m_chartViews[i].Parent = m_parentControl;
                m_chartViews[i].BackColor = Color.White;
                m_chartViews[i].CreateControl();
                m_chartViews[i].DoubleClick += new EventHandler(DoubleClickEventHandler);
            }
            // Restart at slot 0, so the next Chart call starts a new page. The caller usually
            // calls Reset first as well.
            m_currentChart = 0;
        }
        /// <summary>
        /// Clear the grid and display an empty grid
        /// </summary>
        public void Reset()
        {
            ClearCharts();
            m_currentChart = 0;
            m_prevChartIndex = -1;
        }
        private void ClearCharts()
        {
            for (int i = 0; i < m_chartViews.Length; i++)
            {
                if (m_chartViews[i] != null)
                {
                    m_chartViews[i].Chart.Data = null;
                    m_chartViews[i].Chart.UserData = null;
                    m_chartViews[i].Refresh();
                }
            }
        }
        private void ResetSelection(bool refresh)
        {
            for (int i = 0; i < m_chartViews.Length; i++)
            {
                if (m_chartViews[i] != null)
                {
                    m_chartViews[i].Chart.Selected = false;
                    if (refresh)
                        m_chartViews[i].Refresh();
                }
            }
        }
        /// <summary>
        /// Resize the grid
        /// </summary>
        public void Resize(Size newSize)
        {
            if (m_numColumns == 0 || m_numRows == 0)
                return;
            // Integer division: leftover pixels stay empty at the right and bottom edges.
            int charWidth = newSize.Width / m_numColumns;
            int charHeight = newSize.Height / m_numRows;
            for (int i = 0; i < m_numRows; i++)
            {
                for (int j = 0; j < m_numColumns; j++)
                {
                    int ind = i * m_numColumns + j;
                    m_chartViews[ind].Height = charHeight;
                    m_chartViews[ind].Width = charWidth;
                    m_chartViews[ind].Location = new Point(j * charWidth, i * charHeight);
                    m_chartViews[ind].Refresh();
                }
            }
        }
		/// <summary>
        /// Returns true if the data is contained in any chart
        /// </summary>
        public bool Contains(DataRequestInfo info)
        {
            foreach (ctlChart chart in m_chartViews)
            {
                // Empty cells are skipped. UserData holds the DataRequestInfo that was charted
                // there.
                if (chart.Chart.Data != null && info.CompareTo(chart.Chart.UserData) == 0)
                    return true;
            }
            return false;
        }
		
        /// <summary>
        /// Chart the data in the next available position in the grid
        /// </summary>
        public void Chart(HistoricalData data, DataRequestInfo info, bool refresh)
        {
            if (m_numColumns == 0 || m_numRows == 0)
                return;
            if (HighlightCurrent && m_prevChartIndex >= 0 && m_prevChartIndex < m_chartViews.Length)
            {
                m_chartViews[m_prevChartIndex].Chart.Selected = false;
                if (refresh)
                    m_chartViews[m_prevChartIndex].Refresh();
            }
            // Wrapping back to slot 0 starts a new page. All cells are cleared so charts from the
            // previous pass don't stay mixed with the new ones.
            int ind = m_currentChart % m_chartViews.Length;
            if (ind == 0)
                ClearCharts();
            m_chartViews[ind].Chart.Data = data;
            m_chartViews[ind].Chart.ScanName = info.ScanName;
            m_chartViews[ind].Chart.UserData = info;
            // The new chart is highlighted only when HighlightCurrent is set. The previous
            // highlight was removed above.
            m_chartViews[ind].Chart.Selected = HighlightCurrent;
            if (refresh)
                m_chartViews[ind].Refresh();
            m_prevChartIndex = ind;
            m_currentChart++;
        }
        private void DoubleClickEventHandler(object sender, EventArgs e)
        {
            if (DoubleClik != null)
                DoubleClik(sender, e);
        }
        /// <summary>
        /// Releases the chart controls
        /// </summary>
        public void Dispose()
        {
            foreach (ctlChart chart in m_chartViews)
                chart.Dispose();
        }
        /// <summary>
        /// Data and scan name of a charted symbol
        /// </summary>
        private class ChartData
        {
            public HistoricalData Data { get; set; }
            public string ScanName { get; set; }
            public ChartData(HistoricalData data, string scanName)
            {
                this.Data = data;
                ScanName = scanName;
            }
        }
    }
}
