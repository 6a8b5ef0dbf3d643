/*
 * Draws one filled volume bar per data record into a chart area, red when the record opened above
 * its close and green otherwise. Draw works out one bar width from the area width and the number
 * of bars shown, picks the first record to draw, then calls DrawVolumeBar for each record through
 * the last. Errors in construction, disposal and drawing are logged, not thrown.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using LanraFen.Data;

namespace LanraFen.Charting
{
	public class VolumePlot : IChartPlot
	{
		#region Properties
		Pen m_volumePen;
		#endregion
		
		#region Constructors
		public VolumePlot()
		{
			try
			{
				m_volumePen=new Pen(Brushes.Green,4);
			}
			catch(Exception e)
			{
				EldeLin.modOTError.LogError(e,e.GetHashCode(),e.Message,e.StackTrace,true);
			}
		}
		#endregion
		
		#region IDisposable Methods
		public void Dispose()
		{
			try
			{
				m_volumePen.Dispose();
			}
			catch(Exception e)
			{
				EldeLin.modOTError.LogError(e,e.GetHashCode(),e.Message,e.StackTrace,true);
			}
		}
		#endregion
		
		#region IChartPlot Methods
		public void Draw(ChartArea area, IGraphics graphics)
		{
			try
			{
				// When NumBarsDisplay is 0 the whole MaxTBO-MinTBO+1 range shares the width. E.g.
				// 300 wide over 100 bars gives 3, so volumeWidth is (int)2.1 = 2, bumped to 3
				// because it is even.
				float width=area.Bounds.Width/(area.Chart.NumBarsDisplay==0?area.Chart.Data.MaxTBO-area.Chart.Data.MinTBO+1:area.Chart.NumBarsDisplay);
				float volumeWidth=(int)(width*0.7f);
				if(volumeWidth%2==0)
					volumeWidth++;
				if(volumeWidth<1)
					volumeWidth=1;
					
				// Get starting record to draw
				int startRec;
				// With a fixed bar count, drawing starts at the record for MaxTBO minus that
				// count; a negative record is clamped to 0.
				if(area.Chart.NumBarsDisplay>0)
				{
					int startTDO=area.Chart.Data.MaxTBO-area.Chart.NumBarsDisplay;
					startRec=area.Chart.Data.ConvertTBOToRecord(startTDO);
				}
				else
					startRec=0;
				if(startRec<0)
					startRec=0;
				
				for(int bar=startRec;bar<area.Chart.Data.NumRecs;bar++)
				{
					DrawVolumeBar(bar,volumeWidth,area.Chart.Data,area,graphics);
				}
			}
			catch(Exception e)
			{
				EldeLin.modOTError.LogError(e,e.GetHashCode(),e.Message,e.StackTrace,true);
			}
		}
		
		void DrawVolumeBar(int bar,float volumeWidth,HistoricalData data,ChartArea area,IGraphics graphics)
		{
			// Calculate top left for candle
			float xCandle=area.ScaleX(area.Chart.Data.ArrTBO[bar],area.Chart.MinTBO,area.Chart.MaxTBO);
			float yCandle=area.ScaleY(area.Chart.Data.ArrVolume[bar],area.Chart.MinVolume,area.Chart.MaxVolume);
			// Height from the bar top down to the MinVolume baseline; the fill adds one pixel to
			// it.
			float maxY2=area.ScaleY(area.Chart.MinVolume,area.Chart.MinVolume,area.Chart.MaxVolume)-yCandle;
			Brush b=area.Chart.Data.ArrOpen[bar]>area.Chart.Data.ArrClose[bar]?Brushes.Red:Brushes.Green;
			graphics.FillRectangle(b,xCandle,yCandle,volumeWidth-1,maxY2+1);
		}
		#endregion
	}
}
