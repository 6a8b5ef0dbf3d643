/*
 * Draws one candlestick chart from a HistoricalData series into whatever IGraphics it is handed.
 * The chart is a stack of three ChartArea objects (header, price, volume), each holding one plot.
 * Assigning Data or NumBarsDisplay calls CalcScale, which recomputes the TBO, price and volume
 * ranges over the visible window; the plots read those ranges back through ChartArea.Chart. Resize
 * sets the overall size and lays out the area rectangles, and Draw then walks the areas in order.
 * Most public methods catch exceptions and pass them to modOTError.LogError instead of rethrowing.
 */
using LanraFen.Data;
using EldeLin;
using System;
using System.Collections.Generic;
using System.Drawing;
using OSUtility;

namespace LanraFen.Charting
{
    /// <summary>
    /// This object represents a candlestick chart.
    /// The chart has 3 areas: header, price and volume
    /// </summary>
    public class Chart : IDisposable
    {
        /// <summary>
        /// Fixed order matters: index 0 is the header, 1 the price area and 2 the volume area,
        /// because ResizeAreas and Draw address the areas by position.
        /// </summary>
        private List<ChartArea> m_areas;
        /// <summary>
        /// Only Width and Height are ever assigned (in Resize), so X and Y stay 0 and every area
        /// rectangle is relative to the control's top-left corner.
        /// </summary>
        private RectangleF m_bounds;
        private Pen m_penSelection;
        private HistoricalData m_data;
        /// <summary>
        /// Zero means no window: CalcScale and the price plot then use every record.
        /// </summary>
        private int m_numBarsDisplay;
        /// <summary>
        /// Starts true in the constructor and is read by the header plot to decide whether the
        /// timeframe text is drawn.
        /// </summary>
        private bool m_autoTimeframe;
        /// <summary>
        /// Constructor
        /// </summary>
        public Chart()
        {
            // A failure here is logged and not rethrown, so the caller still receives a Chart,
            // possibly with fewer than three areas.
            try
            {
                this.m_areas = new List<ChartArea>(20);
                ChartArea area;
                area = new ChartArea("Header", this);
                area.AddPlot(new ChartHeaderPlot());
                this.m_areas.Add(area);
                area = new ChartArea("Price", this);
                area.AddPlot(new PricePlot());
                this.m_areas.Add(area);
                area = new ChartArea("Volume", this);
                area.AddPlot(new VolumePlot());
                this.m_areas.Add(area);
                this.m_penSelection = new Pen(Brushes.Blue, 2.0f);
                this.m_autoTimeframe = true;
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// Releases the chart areas
        /// </summary>
        public void Dispose()
        {
            try
            {
                // Each area in turn disposes its own plots.
                foreach (ChartArea area in this.m_areas)
                {
                    area.Dispose();
                }
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// Any user object associated with this chart
        /// </summary>
        public object UserData { get; set; }
        /// <summary>
        /// The bounds that the chart paints
        /// </summary>
        public RectangleF Bounds
        {
            get { return m_bounds; }
        }
        /// <summary>
        /// Whether the bounds of the chart show the time interval. This is only shown in single chart mode
        /// </summary>
        public bool ShowHeaderTimeInterval { get; set; }

        /// <summary>
        /// Read by ChartHeaderPlot: when true, the symbol text moves right to leave room for the
        /// timeframe combo of the hosting control.
        /// </summary>
        public bool ShowTimeframe { get; set; }
        public void SetAutoTimeframe(bool value)
        {
            try
            {
                this.m_autoTimeframe = value;
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        public bool AutoTimeframe()
        {
            try
            {
                return this.m_autoTimeframe;
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
                return false;
            }
        }
        public bool Selected { get; set; }
        /// <summary>
        /// Setting this rescans the data, so the scale always matches the current window; setting
        /// it before Data is assigned just returns early in CalcScale.
        /// </summary>
        public int NumBarsDisplay
        {
            get { return m_numBarsDisplay; }
            set
            {
                m_numBarsDisplay = value;
                CalcScale();
            }
        }
        /// <summary>
        /// Written by CalcScale and used by the plots to map data to pixels; the public setters let
        /// callers override them until the next recompute.
        /// </summary>
        public int MinTBO { get; set; }
        public int MaxTBO { get; set; }
        public float MinPrice { get; set; }
        public float MaxPrice { get; set; }
        public float MinVolume { get; set; }
        public float MaxVolume { get; set; }
        /// <summary>
        /// DateTime.MinValue means unset; PricePlot skips any boundary line whose date is still
        /// MinValue.
        /// </summary>
        public DateTime TradingSessionOpenDate { get; set; }
        public DateTime TradingSessionCloseDate { get; set; }
        public DateTime TradingSessionPrevCloseDate { get; set; }
        public DateTime EntryDate { get; set; }
        public DateTime ExitDate { get; set; }
        /// <summary>
        /// Resizes the chart. This calculates the bounds for the subareas
        /// </summary>
        public void Resize(SizeF newSize)
        {
            try
            {
                // Position is left unchanged, so the chart always starts at (0,0).
                m_bounds.Height = newSize.Height;
                m_bounds.Width = newSize.Width;
                ResizeAreas();
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        /// <summary>
        /// The data associate with this chart
        /// </summary>
        public HistoricalData Data
        {
            get { return m_data; }
            set
            {
                // Assigning null is allowed: CalcScale returns immediately and Draw shows its
                // empty-state message.
                m_data = value;
                CalcScale();
            }
        }
        /// <summary>
        /// Name of the scan which the symbol displayed in this chart satisfies
        /// </summary>
        public string ScanName { get; set; }
        /// <summary>
        /// Scans the last NumBarsDisplay records and keeps the extremes of TBO, low/high price and
        /// volume. With no data the previous ranges are kept; with zero records the sentinel values
        /// below are left in place.
        /// </summary>
        private void CalcScale()
        {
            if (m_data == null)
                return;

            // Sentinels are set so the first record compared always replaces both ends of each
            // range.
            MinPrice = float.MaxValue;
            MaxPrice = float.MinValue;
            MinVolume = float.MaxValue;
            MaxVolume = float.MinValue;

            MinTBO = int.MaxValue;
            MaxTBO = int.MinValue;
            // Example: 250 records with NumBarsDisplay 100 gives start 150, so records 150 to 249
            // are scanned; with only 60 records the start would be -40 and is clamped to 0.
            int start = NumBarsDisplay > 0 ? m_data.NumRecs - NumBarsDisplay : 0;
            if (start < 0)
                start = 0;
            for (int i = start; i < m_data.NumRecs; i++)
            {
                if (m_data.ArrTBO[i] < MinTBO)
                    MinTBO = m_data.ArrTBO[i];
                if (m_data.ArrTBO[i] > MaxTBO)
                    MaxTBO = m_data.ArrTBO[i];

                if (m_data.ArrLow[i] < MinPrice)
                    MinPrice = m_data.ArrLow[i];
                if (m_data.ArrHigh[i] > MaxPrice)
                    MaxPrice = m_data.ArrHigh[i];

                if (m_data.ArrVolume[i] < MinVolume)
                    MinVolume = m_data.ArrVolume[i];
                if (m_data.ArrVolume[i] > MaxVolume)
                    MaxVolume = m_data.ArrVolume[i];
            }
        }
        /// <summary>
        /// Draw the chart
        /// </summary>
        public void Draw(IGraphics graphics)
        {
            try
            {
                // Before any area is drawn, no data or an empty series ends drawing here, which
                // also means the plots never see a null or empty series. The message depends on
                // ShowHeaderTimeInterval, so a grid cell shows "NOT SET" while a full chart
                // distinguishes no symbol from no data.
                if (Data == null || this.Data.NumRecs == 0)
                {
                    StringFormat sf = new StringFormat();
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;
                    if (this.ShowHeaderTimeInterval)
                        graphics.DrawString(this.Data == null ? "CLICK ON A SYMBOL" : "NO DATA", null, Brushes.Blue, m_bounds, sf);
                    else
                        graphics.DrawString("NOT SET", null, Brushes.Blue, m_bounds, sf);
                    return;
                }
                for (int i = 0; i < this.m_areas.Count; i++)
                {
                    // A separator is drawn along the bottom of every area except the last, so the
                    // volume area has no line beneath it.
                    if (i < this.m_areas.Count - 1)  // separator line
                        graphics.DrawLine(Pens.Blue, m_areas[i].FullBounds.Left, m_areas[i].FullBounds.Bottom, m_areas[i].FullBounds.Right, m_areas[i].FullBounds.Bottom);
                    m_areas[i].Draw(graphics);
                }
                if (this.Selected)
                {
                    // The selection outline is drawn last so it sits on top of every plot.
                    graphics.DrawRectangle(m_penSelection, m_bounds.Left + 1, m_bounds.Top + 1, m_bounds.Width - 6, m_bounds.Height - 6);
                }
            }
            catch (Exception exc)
            {
                modOTError.LogError(exc, exc.GetHashCode(), exc.Message, exc.StackTrace, true);
            }
        }
        private void ResizeAreas()
        {
            // Example: for a height of 221, the header takes 21 px, the price area (int)(200 *
            // 0.8) = 160 px starting at y 21, and the volume area the remaining 40 px starting at
            // y 181.
            RectangleF rec = m_bounds;
            rec.Height = 21;
            RectangleF priceRec = m_bounds;
            priceRec.Offset(0, rec.Height);
            priceRec.Height = (int)((m_bounds.Height - rec.Height) * 0.8f);
            RectangleF volumeRec = m_bounds;
            volumeRec.Offset(0, priceRec.Height + rec.Height);
            volumeRec.Height = m_bounds.Height - priceRec.Height - rec.Height;
            // The header uses the same rectangle for both bounds, so its text has no inset.
            m_areas[0].FullBounds = rec;
            m_areas[0].Bounds = rec;
            m_areas[1].FullBounds = priceRec;
            m_areas[2].FullBounds = volumeRec;
            // Inner bounds are 5 px narrower on each side and 3 px shorter at top and bottom;
            // plots scale into Bounds but draw grid and separators on FullBounds.
            priceRec.Inflate(-5, -3);
            m_areas[1].Bounds = priceRec;
            volumeRec.Inflate(-5, -3);
            m_areas[2].Bounds = volumeRec;
        }
    }
}
