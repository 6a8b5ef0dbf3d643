/*
 * Paints the header strip of a chart: the symbol and optionally its timeframe on the left, and on
 * the right the scan name and the date of the last record. Chart.Draw only reaches this plot when
 * Data is set and has records, so the last record can be indexed without a check. ShowTimeframe
 * and AutoTimeframe decide whether the text makes room for the hosting control's combo box and
 * whether the timeframe is printed, and ShowHeaderTimeInterval picks between centred and
 * right-aligned layouts.
 */
using LanraFen.Data;
using EldeLin;
using System;
using System.Drawing;

namespace LanraFen.Charting
{
    public class ChartHeaderPlot : IChartPlot, IDisposable
    {
        public void Draw(ChartArea area, IGraphics graphics)
        {
            try
            {
                int start = area.Chart.NumBarsDisplay > 0 ? area.Chart.Data.NumRecs - area.Chart.NumBarsDisplay : 0;
                if (start < 0)
                    start = 0;
                // The last record gives the date shown at the right of the header.
                DateTime date = area.Chart.Data.ArrDateTime[area.Chart.Data.NumRecs - 1];
                StringFormat format = new StringFormat();
                format.LineAlignment = StringAlignment.Center;
                RectangleF tempBounds = area.Bounds;
                // Right-aligned text is kept 5 px away from the right edge.
                tempBounds.Width -= 5;
                string dateStr = string.Empty;
                // Non-minute data shows only the date; minute data shows just the time when the
                // last bar is from today, otherwise the full date and time.
                if (area.Chart.Data.Timeframe.Periodicity != enuPeriodicity.enuPeriodMinutes)
                    dateStr = date.ToShortDateString();
                else
                {
                    if (date.Date == DateTime.Now.Date)
                        dateStr = date.ToString("h:mm:ss tt");
                    else
                        dateStr = date.ToString();
                }
                format.Alignment = StringAlignment.Near;
                string str;
                if(area.Chart.ShowTimeframe)
                {
                    // With a manual timeframe the combo box already shows it, so only the symbol
                    // is printed; in auto mode the timeframe is appended.
                    if(area.Chart.AutoTimeframe())
                        str = string.Format("{0}   {1}", area.Chart.Data.Symbol, area.Chart.Data.Timeframe.ShortDescriptionTL);
                    else
                        str = string.Format("{0}", area.Chart.Data.Symbol);
                    RectangleF bounds = area.Bounds;
                    // X 55 puts the text just past the 53 px wide combo box that the control
                    // places at (0,0); the width is not reduced.
                    bounds.X = 55;
                    graphics.DrawString(str, null, Brushes.Blue, bounds,
                        format);
                }
                else
                {
                    str = string.Format("{0}   {1}", area.Chart.Data.Symbol, area.Chart.Data.Timeframe.ShortDescriptionTL);
                    graphics.DrawString(str, null, Brushes.Blue, area.Bounds,
                        format);
                }

                if (area.Chart.ShowHeaderTimeInterval)
                {
                    format.Alignment = StringAlignment.Center;
                    // Scan name is centred and the date is pushed to the right edge of the same
                    // rectangle.
                    graphics.DrawString(area.Chart.ScanName, null, Brushes.Blue, tempBounds, format);
                    format.Alignment = StringAlignment.Far;
                    graphics.DrawString(dateStr, null, Brushes.Blue, tempBounds, format);
                }
                else
                {
                    format.Alignment = StringAlignment.Far;
                    // Without the interval layout, scan name and date are joined into one
                    // right-aligned string.
                    str = string.Format("{0}  {1}", area.Chart.ScanName, dateStr);
                    graphics.DrawString(str, null, Brushes.Blue, tempBounds, format);
                }
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        public void Dispose()
        {
        }
    }
}
