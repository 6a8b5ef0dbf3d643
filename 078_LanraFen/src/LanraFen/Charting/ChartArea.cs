using LanraFen.Data;
using EldeLin;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace LanraFen.Charting
{
    /// <summary>
    /// This is the base class for areas in the chart
    /// </summary>
    public class ChartArea : IDisposable
    {
        private Chart m_chart;
        private List<IChartPlot> m_plots;
        /// <summary>
        /// Constructor
        /// </summary>
        public ChartArea(string name, Chart chart)
        {
            try
            {
                m_chart = chart;
                m_plots = new List<IChartPlot>(5);
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// Releases the plots of this area
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Each plot is disposed, but the list keeps them, so the area is not reusable
                // after Dispose.
                foreach (IChartPlot plot in this.m_plots)
                {
                    plot.Dispose();
                }
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// The chart this area is part of
        /// </summary>
        public Chart Chart
        {
            get { return m_chart; }
        }
        /// <summary>
        /// The bounds reserved for this area in its parent chart
        /// </summary>
        public RectangleF Bounds { get; set; }
        /// <summary>
        /// The total bounds of this area, including its margins
        /// </summary>
        public RectangleF FullBounds { get; set; }
        /// <summary>
        /// Add an object that draws this area
        /// </summary>
        public void AddPlot(IChartPlot plot)
        {
            try
            {
                m_plots.Add(plot);
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// Draw this chart area
        /// </summary>
        public void Draw(IGraphics graphics)
        {
            try
            {
                foreach (IChartPlot plot in this.m_plots)
                {
                    plot.Draw(this, graphics);
                }
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// Converts an x coordinate (relative to the data not the screen) 
        /// to an x screen corrdinate specific to this area
        /// </summary>
        public float ScaleX(int x, int min, int max )
        {
            try
            {
                // Divides the width into max-min+1 equal slots, one per TBO, and returns the
                // slot's left edge. Example: width 500 with TBO range 0..99 gives 5 px per bar, so
                // TBO 10 lands at Left+50. If max is less than min, the divisor can be 0 or
                // negative.
                return Bounds.Left + (x - min) * (Bounds.Width / (max - min + 1));
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
                return 0;
            }
        }
        /// <summary>
        /// Converts an y coordinate (relative to the data not the screen) 
        /// to an y screen corrdinate specific to this area
        /// </summary>
        public float ScaleY(float y, float min, float max)
        {
            try
            {
                // A flat range, where every value is equal, would divide by zero. It returns 0,
                // which is the top of the control, not of the area.
                if (max - min == 0)
                    return 0;
                // Screen Y grows downward, so higher values move up from Bottom. Doubles are used
                // to limit rounding in the ratio.
                return (float)(Bounds.Bottom - (y - min) * ((double)Bounds.Height / (double)(max - min)));
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
                return 0;
            }
        }
    }
}
