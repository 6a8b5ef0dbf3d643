/*
 * Paints the price area: a light grid, one candlestick per visible record, and vertical lines for
 * trading-session open and close dates. Everything is mapped to pixels through ChartArea.ScaleX
 * and ScaleY using the TBO and price ranges that Chart.CalcScale stored on the chart, so the
 * candles and session lines share one horizontal scale. Draw calls the grid first, the candles
 * next and the session lines last, so later layers paint over earlier ones.
 */
using LanraFen.Data;
using EldeLin;
using System;
using System.Drawing;
using OSUtility;
namespace LanraFen.Charting
{
    /// <summary>
    /// Draws the price area of the chart
    /// </summary>
    public class PricePlot : IChartPlot, IDisposable
    {
        public void Draw(ChartArea area, IGraphics graphics)
        {
            try
            {
                DrawGrid(area, graphics);
                DrawPrice(area, graphics);
                DrawSessionBoundaries(area, graphics);
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        public void Dispose()
        {
        }
        private void DrawPrice(ChartArea area, IGraphics graphics)
        {
            // Bar width is the area width divided by NumBarsDisplay, or by the data's TBO span
            // when NumBarsDisplay is 0.
            float barWidth = area.Bounds.Width / (area.Chart.NumBarsDisplay == 0 ? area.Chart.Data.MaxTBO - area.Chart.Data.MinTBO + 1 : area.Chart.NumBarsDisplay);
            // Candle body is about 70% of the bar width and forced odd so the wick sits in its
            // centre. Example: 700 px over 100 bars gives 7, then (int)4.9 = 4, which is even and
            // becomes 5.
            float candleWith = (int)(barWidth * 0.7f);
            if (candleWith % 2 == 0)
                candleWith++;
            if (candleWith < 1)
                candleWith = 1;
            int start;
            if (area.Chart.NumBarsDisplay > 0)
            {
                // The first candle is the record at TBO MaxTBO - NumBarsDisplay; a negative record
                // index from the conversion is clamped to 0 below.
                int firstTBO = area.Chart.Data.MaxTBO - area.Chart.NumBarsDisplay;
                start = area.Chart.Data.ConvertTBOToRecord(firstTBO);
            }
            else
                start = 0;
            if (start < 0)
                start = 0;
            for (int i = start; i < area.Chart.Data.NumRecs; i++)
            {
                DrawCandlestick(i, candleWith, area.Chart.Data, area, graphics);
            }
        }
        private void DrawGrid(ChartArea area, IGraphics graphics)
        {
            // Four rows and ten columns over the full area; each loop starts one step in, so no
            // line is drawn on the top or left edge, and lines are inset 1 px from the other
            // borders.
            float height = area.FullBounds.Height / 4;
            float width = area.FullBounds.Width / 10;
            for (float x = area.FullBounds.Left + width; x < area.FullBounds.Right; x += width)
                graphics.DrawLine(Pens.LightGray, x, area.FullBounds.Top + 1, x, area.FullBounds.Bottom - 1);
            for (float y = area.FullBounds.Top + height; y < area.FullBounds.Bottom; y += height)
                graphics.DrawLine(Pens.LightGray, area.FullBounds.Left + 1, y, area.FullBounds.Right - 1, y);
        }
        private void DrawEntryExit(ChartArea area, IGraphics graphics)
        {
            // Entry is drawn in green and skipped when it falls on the last bar; exit is drawn in
            // red.
            DrawVerticalLine(area.Chart.EntryDate, Pens.Green, true, false, area, graphics);
            DrawVerticalLine(area.Chart.ExitDate, Pens.Red, false, false, area, graphics);
        }
        private void DrawSessionBoundaries(ChartArea area, IGraphics graphics)
        {
            // The close line is only drawn when both session dates are set and map to bars more
            // than one TBO apart. Example: open at TBO 10 and close at TBO 11 gives no close line.
            bool markClose = false;
            if (area.Chart.TradingSessionOpenDate != DateTime.MinValue && area.Chart.TradingSessionCloseDate != DateTime.MinValue)
            {
                int barOpen = area.Chart.Data.ConvertDateToClosestTBO(area.Chart.TradingSessionOpenDate);
                int barClose = area.Chart.Data.ConvertDateToClosestTBO(area.Chart.TradingSessionCloseDate);
                markClose = Math.Abs(barOpen - barClose) > 1;
            }
            DrawVerticalLine(area.Chart.TradingSessionOpenDate, Pens.Green, false, true, area, graphics);
            if (markClose)
                DrawVerticalLine(area.Chart.TradingSessionCloseDate, Pens.Red, false, true, area, graphics);
            // A previous-session close is drawn only when set and different from the current close
            // date, so the same line is not drawn twice.
            if (area.Chart.TradingSessionPrevCloseDate != DateTime.MinValue && area.Chart.TradingSessionPrevCloseDate != area.Chart.TradingSessionCloseDate)
                DrawVerticalLine(area.Chart.TradingSessionPrevCloseDate, Pens.Red, false, true, area, graphics);
        }
        private void DrawVerticalLine(DateTime date, Pen pen, bool dontDisplayOnLastBar, bool drawOnClosestBar, ChartArea area, IGraphics graphics)
        {
            // DateTime.MinValue means the date is unset, so nothing is drawn.
            if (date == DateTime.MinValue)
                return;
            // Session lines snap to the closest bar, while exact matching is used otherwise; a
            // negative TBO means the date was not matched and the line is skipped.
            int barTBO = drawOnClosestBar ?  area.Chart.Data.ConvertDateToClosestTBO(date) : area.Chart.Data.ConvertDateToTBO(date);
            if (barTBO < 0 || (dontDisplayOnLastBar && barTBO == area.Chart.Data.ArrTBO[area.Chart.Data.NumRecs - 1]))
                return;
            // Uses the chart's MinTBO and MaxTBO, the same range as the candles, so the line lands
            // on the matching candle.
            int x = (int)area.ScaleX(barTBO, area.Chart.MinTBO, area.Chart.MaxTBO);
            graphics.DrawLine(pen, x, area.FullBounds.Top + 1, x, area.FullBounds.Bottom - 1);
        }
        private void DrawCandlestick(int bar, float candleWith, HistoricalData data, ChartArea area, IGraphics graphics)
        {
            int x = (int)area.ScaleX(area.Chart.Data.ArrTBO[bar], area.Chart.MinTBO, area.Chart.MaxTBO);
            int open = (int)area.ScaleY(area.Chart.Data.ArrOpen[bar], area.Chart.MinPrice, area.Chart.MaxPrice);
            int high = (int)area.ScaleY(area.Chart.Data.ArrHigh[bar], area.Chart.MinPrice, area.Chart.MaxPrice);
            int low = (int)area.ScaleY(area.Chart.Data.ArrLow[bar], area.Chart.MinPrice, area.Chart.MaxPrice);
            int close = (int)area.ScaleY(area.Chart.Data.ArrClose[bar], area.Chart.MinPrice, area.Chart.MaxPrice);
            // Wick goes from low to high. Because ScaleY flips the axis, a higher price gives a
            // smaller y.
            graphics.DrawLine(Pens.Black, x, low, x, high);

            // A larger screen y for open than for close means the close price is above the open,
            // so rising bars are filled green and falling or unchanged bars red.
            if (open > close)
            {
                // Body is centred on the wick: left edge x - candle/2, width candle - 1, drawn
                // from the upper of open and close down to the lower.
                graphics.FillRectangle(Brushes.Green, x - (int)(candleWith / 2), close, candleWith - 1, open - close);
                graphics.DrawRectangle(Pens.Black, x - (int)(candleWith / 2), close, candleWith - 1, open - close);
            }
            else
            {
                graphics.FillRectangle(Brushes.Red, x - (int)(candleWith / 2), open, candleWith - 1, close - open);
                graphics.DrawRectangle(Pens.Black, x - (int)(candleWith / 2), open, candleWith - 1, close - open);
            }
        }
    }
}
