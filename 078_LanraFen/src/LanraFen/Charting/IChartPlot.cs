using System;

namespace LanraFen.Charting
{
	/// <summary>
	/// Interface for drawing chart information on an IChart
	/// </summary>
	public interface IChartPlot : IDisposable
	{
		#region Methods
		/// <summary>
		/// Plots draw into the given area; VolumePlot logs exceptions instead of throwing them.
		/// </summary>
		void Draw(ChartArea area,IGraphics graphics);
		#endregion
	}
}
