/*
 * Chart plot with empty Draw and Dispose methods, so adding it draws nothing.
 */
using LanraFen.Data;
using EldeLin;
using System;

namespace LanraFen.Charting
{
    public class PriceScalePlot : IChartPlot, IDisposable
    {
        public void Draw(ChartArea area, IGraphics graphics)
        {
        }
        public void Dispose()
        {
        }
    }
}
