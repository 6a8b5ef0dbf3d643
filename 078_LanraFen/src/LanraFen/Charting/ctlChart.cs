/*
 * WinForms user control that hosts one Chart and acts as its IGraphics surface. On Paint it stores
 * the event's Graphics, lets the chart draw through the IGraphics methods, then clears it; on
 * Resize it passes its size to the chart. A timeframe combo box offers "(Auto)" plus fixed
 * periods: user picks update the chart's auto flag and raise TimeframeChanged, while
 * SetTimeframeCombo changes the selection without raising the event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using LanraFen.Data;
using OSUtility;
using EldeLin;

namespace LanraFen.Charting
{
    /// <summary>
    /// This object represents the User Control for a chart
    /// </summary>
    public partial class ctlChart : UserControl, IGraphics
    {
        /// <summary>
        /// When the user selects a new timeframe using the control, this event signaled
        /// </summary>
        /// <param name="newTimeframe"></param>
        public delegate void TimeframeChangedDelegate(CPeriod newTimeframe);
        /// <summary>
        /// Created in the constructor and disposed by the control's Dispose; the Chart setter can
        /// replace it.
        /// </summary>
        private Chart m_chart;
        /// <summary>
        /// Only non-null while ctlChart_Paint runs, so the IGraphics methods work only during
        /// painting.
        /// </summary>
        private Graphics m_graphics;
        public event TimeframeChangedDelegate TimeframeChanged;
        /// <summary>
        /// True while the code sets the combo selection itself, so the change handler ignores it.
        /// </summary>
        private bool m_programmaticSet;
        /// <summary>
        /// Constructor
        /// </summary>
        public ctlChart()
        {
            // InitializeComponent must run first because the combo box it creates is filled by
            // InitializeTimeframesCombo.
            InitializeComponent();
            // ResizeRedraw makes WinForms repaint the whole control on every resize, so the layout
            // set in ctlChart_Resize is drawn at once.
            this.ResizeRedraw = true;
            this.m_chart = new Chart();
            this.m_chart.ShowHeaderTimeInterval = true;
            this.m_chart.SetAutoTimeframe(true);
            this.InitializeTimeframesCombo(false);
        }
        /// <summary>
        /// The chart contains all the data and preferences for it
        /// </summary>
        public Chart Chart
        {
            get { return m_chart; }
            set { m_chart = value; }
        }
        /// <summary>
        /// Whether to show the bar period interval when this chart is displayed full-screen
        /// </summary>
        public bool ShowHeaderTimeInterval
        {
            get
            {
                return m_chart.ShowHeaderTimeInterval;
            }
            set
            {
                m_chart.ShowHeaderTimeInterval = value;
            }
        }
        /// <summary>
        /// Shows all the data periodicities in the timeframes combo
        /// </summary>
        /// <param name="dailyOnly">Only show daily</param>
        public void InitializeTimeframes(bool dailyOnly)
        {
            this.InitializeTimeframesCombo(dailyOnly);
        }
        /// <summary>
        /// Whether to show the timeframes combo
        /// </summary>
        public bool ShowTimeframe
        {
            get
            {
                return m_chart.ShowTimeframe;
            }
            set
            {
                m_chart.ShowTimeframe = value;
                // Keeps the combo visibility and the header text offset in ChartHeaderPlot in
                // step.
                this.cmbTimeframe.Visible = value;
            }
        }
        /// <summary>
        /// Number of bars that are visible in the chart
        /// </summary>
        public int NumBarsDisplay
        {
            get { return m_chart.NumBarsDisplay; }
            set
            {
                m_chart.NumBarsDisplay = value;
            }
        }
        /// <summary>
        /// Notify the chart the data was updated, such as new periodicity was created.
        /// This updates the timeframes combo
        /// </summary>
        public void DataUpdated()
        {
            // The combo is only resynchronised when it is shown.
            if (this.m_chart.ShowTimeframe)
                this.SetTimeframeCombo();
        }
        /// <summary>
        /// IGraphics calls from the chart and its plots are forwarded to the Graphics of the
        /// current Paint event.
        /// </summary>
        void IGraphics.DrawLine(Pen pen, float x1, float y1, float x2, float y2)
        {
            m_graphics.DrawLine(pen, x1, y1, x2, y2);
        }
        void IGraphics.DrawRectangle(Pen pen, float x, float y, float width, float height)
        {
            m_graphics.DrawRectangle(pen, x, y, width, height);
        }
        void IGraphics.FillRectangle(Brush brush, float x, float y, float width, float height)
        {
            m_graphics.FillRectangle(brush, x, y, width, height);
        }
        void IGraphics.DrawString(string s, Font font, Brush brush, int x, int y, StringFormat format)
        {
            // A null font falls back to the control's Font, which is how the chart and plots pass
            // null.
            m_graphics.DrawString(s, font != null ? font : this.Font, brush, x, y, format);
        }
        void IGraphics.DrawString(string s, Font font, Brush brush, RectangleF layout, StringFormat format)
        {
            m_graphics.DrawString(s, font != null ? font : this.Font, brush, layout, format);
        }
        private void ctlChart_Paint(object sender, PaintEventArgs e)
        {
            // The Graphics is kept only for this call; the finally block drops it even if drawing
            // throws.
            this.m_graphics = e.Graphics;
            try
            {
                this.m_chart.Draw(this);
            }
            finally
            {
                this.m_graphics = null;
            }
        }
        private void ctlChart_Resize(object sender, EventArgs e)
        {
            // Uses Size, not ClientSize, so the chart is sized to the control's outer size.
            if (m_chart != null)
                m_chart.Resize(this.Size);
        }
        /// <summary>
        /// Shows the data's timeframe in the combo, or "(Auto)" in auto mode, without raising
        /// TimeframeChanged.
        /// </summary>
        private void SetTimeframeCombo()
        {
            // Index 0 is the "(Auto)" item, used in auto mode or when no item matches the data's
            // timeframe.
            int index = 0;
            if (!this.m_chart.AutoTimeframe() && this.m_chart.Data != null && this.m_chart.Data.Timeframe != null)
            {
                // Starts at 1 to skip "(Auto)"; an item matches when both periodicity and
                // compression equal the data's timeframe.
                for (int i = 1; i < this.cmbTimeframe.Items.Count; i++)
                {
                    CPeriod period = (CPeriod)((modAppUtils.ListItem)this.cmbTimeframe.Items[i]).oData;
                    if (period.Periodicity == this.m_chart.Data.Timeframe.Periodicity && period.Compression == this.m_chart.Data.Timeframe.Compression)
                    {
                        index = i;
                        break;
                    }
                }
            }
            // The flag is set around the assignment so the SelectedIndexChanged it raises is
            // ignored, and reset in finally even if the assignment throws.
            this.m_programmaticSet = true;
            try
            {
                this.cmbTimeframe.SelectedIndex = index;
            }
            finally
            {
                this.m_programmaticSet = false;
            }
        }
        private void cmbTimeframe_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Programmatic changes and an empty selection (index -1) are ignored.
            if (this.m_programmaticSet || this.cmbTimeframe.SelectedIndex < 0)
                return;
            CPeriod period = (CPeriod)((modAppUtils.ListItem)this.cmbTimeframe.SelectedItem).oData;
            // Choosing item 0 turns auto mode on and any other item turns it off; the Auto item's
            // period (enuPeriodAll, -1) is still passed to subscribers.
            this.m_chart.SetAutoTimeframe(this.cmbTimeframe.SelectedIndex == 0);
            if (this.TimeframeChanged != null)
                this.TimeframeChanged(period);
        }
        private void InitializeTimeframesCombo(bool dailyOnly)
        {
            this.cmbTimeframe.Items.Clear();
            // The first item is always "(Auto)" and the second always daily; the minute periods
            // are added only when dailyOnly is false.
            CPeriod m_period = new CPeriod(enuPeriodicity.enuPeriodAll, -1);
            this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, "(Auto)"));
            m_period = new CPeriod(enuPeriodicity.enuPeriodDaily, 1);
            this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
            if (!dailyOnly)
            {
                m_period = new CPeriod(enuPeriodicity.enuPeriodMinutes, 1);
                this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
                m_period = new CPeriod(enuPeriodicity.enuPeriodMinutes, 5);
                this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
                m_period = new CPeriod(enuPeriodicity.enuPeriodMinutes, 15);
                this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
                m_period = new CPeriod(enuPeriodicity.enuPeriodMinutes, 30);
                this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
                m_period = new CPeriod(enuPeriodicity.enuPeriodMinutes, 60);
                this.cmbTimeframe.Items.Add(new modAppUtils.ListItem(m_period, m_period.ShortDescriptionTL));
            }
            // This selection is made with the flag false, so the change handler runs, switching
            // the chart to auto mode and raising TimeframeChanged for any subscriber already
            // attached.
            this.cmbTimeframe.SelectedIndex = 0;
        }
    }
}
