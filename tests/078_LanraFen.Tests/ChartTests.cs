/*
 * Builds HistoricalData from CSV text written into a per-test temp folder and checks the chart
 * control, its timeframe combo and the chart grid against it. Data copies each bar from the CSV
 * provider into parallel arrays, then calls Process with a trade calendar, taken either from a
 * second CSV or from a proxy that answers the calendar calls itself. The tests read the processed
 * bars for dropped out-of-session bars, price and volume extremes and trade-bar offsets. They also
 * render a chart to a bitmap and read its candle colours, and fill a two-cell grid past one page.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using EldeLin;
using LanraFen.Charting;
using LanraFen.Data;
using OSUtility;
using Xunit;

/// <summary>The chart control (ctlChart) and the bar data it draws (HistoricalData), as the scanner's preview uses them.</summary>
public class ChartTests : IDisposable
{
	/// <summary>
	/// A GUID in the name gives each test instance its own folder, so bars.csv and calendar.csv are
	/// never shared between tests.
	/// </summary>
	private readonly string msDir = Path.Combine(Path.GetTempPath(), "lanrafen_chart_" + Guid.NewGuid().ToString("N"));

	public ChartTests()
	{
		Directory.CreateDirectory(msDir);
		TestLog.Init();
	}

	public void Dispose()
	{
		// Only an IOException is swallowed, so a folder that fails to delete does not turn a
		// passing test into a failure.
		try { Directory.Delete(msDir, true); } catch (IOException) { }
	}

	/// <summary>The bars of a CSV file as HistoricalData, processed with the trade calendar of the calendar file's bars.</summary>
	private HistoricalData Data(string sBars, INSTradePeriodPC oTP, CPeriod oTimeframe)
	{
		// Data and Calendar write to different file names, so a calendar file and a bars file can
		// both exist in the same test.
		string sFile = Path.Combine(msDir, "bars.csv");
		File.WriteAllText(sFile, sBars);
		Host.CBarsDP oDP = Host.CBarsDP.FromCsv(sFile);
		HistoricalData oData = new HistoricalData();
		oData.Symbol = "AAA";
		oData.Timeframe = oTimeframe;
		// The count and every array are sized from the provider before Process runs. ArrOpenInt is
		// allocated but the loop never fills it, so it stays all zeros.
		oData.NumRecs = oDP.NumRec;
		oData.ArrDateTime = new DateTime[oDP.NumRec];
		oData.ArrOpen = new float[oDP.NumRec];
		oData.ArrHigh = new float[oDP.NumRec];
		oData.ArrLow = new float[oDP.NumRec];
		oData.ArrClose = new float[oDP.NumRec];
		oData.ArrVolume = new float[oDP.NumRec];
		oData.ArrOpenInt = new float[oDP.NumRec];
		for (int i = 0; i < oDP.NumRec; i++)
		{
			oData.ArrDateTime[i] = oDP.get_Date(i);
			// The provider returns doubles, which are narrowed to float. For example, 9.5 stays
			// exactly 9.5f, so the assertions can compare floats directly.
			oData.ArrOpen[i] = (float)oDP.get_Open(i);
			oData.ArrHigh[i] = (float)oDP.get_High(i);
			oData.ArrLow[i] = (float)oDP.get_Low(i);
			oData.ArrClose[i] = (float)oDP.get_Close(i);
			oData.ArrVolume[i] = (float)oDP.get_Volume(i);
		}
		// Process filters and indexes the bars with the calendar. In the intraday test it leaves
		// NumRecs at 3 of the 4 bars.
		oData.Process(oTP);
		return oData;
	}

	/// <summary>The trade calendar of the bars of a CSV file (the host stand-in's).</summary>
	private INSTradePeriodPC Calendar(string sBars)
	{
		string sFile = Path.Combine(msDir, "calendar.csv");
		File.WriteAllText(sFile, sBars);
		return new Host.CBarsTradePeriod(Host.CBarsDP.FromCsv(sFile));
	}

	/// <summary>A one-minute trade period with a 9:30 to 16:00 session; a bar's offset counts the minutes from 9:30 on 5 March 2024.</summary>
	private sealed class MinuteSession : RealProxy
	{
		/// <summary>
		/// The RealProxy implements the interface by dispatching on the method name, so the test
		/// answers just three calls.
		/// </summary>
		private MinuteSession() : base(typeof(INSTradePeriodPC)) { }
		public static INSTradePeriodPC Create() { return (INSTradePeriodPC)new MinuteSession().GetTransparentProxy(); }
		public override IMessage Invoke(IMessage msg)
		{
			IMethodCallMessage call = (IMethodCallMessage)msg;
			object oResult;
			// The first argument is used as the date when it is a DateTime. Otherwise it falls
			// back to MinValue, whose 00:00 time lies outside the session.
			DateTime d = call.ArgCount > 0 && call.GetArg(0) is DateTime ? (DateTime)call.GetArg(0) : DateTime.MinValue;
			switch (call.MethodName)
			{
				// The session is half-open: a 9:30 bar is in, a 16:00 bar is out, and the 08:00
				// bar is rejected.
				case "InSession": oResult = d.TimeOfDay >= new TimeSpan(9, 30, 0) && d.TimeOfDay < new TimeSpan(16, 0, 0); break;
				// The offset is whole minutes from the fixed 9:30 start. For example, a 9:31 bar
				// gives 1, which the last intraday assertion reads back.
				case "ConvertDateToTBO": oResult = (int)(d - new DateTime(2024, 3, 5, 9, 30, 0)).TotalMinutes; break;
				case "MakeTradeDate": oResult = d; break;
				default: throw new NotSupportedException(call.MethodName);
			}
			// The ReturnMessage carries oResult back as the return value of the call made through
			// the transparent proxy.
			return new ReturnMessage(oResult, null, 0, call.LogicalCallContext, call);
		}
	}

	/// <summary>
	/// Three bars close above, below, then above their open, giving up, down, up. Their lowest low
	/// is 9.5 and their highest high is 11.5.
	/// </summary>
	private const string DAILY = "Date,Open,High,Low,Close,Volume\n2024-03-01,10,11,9.5,10.8,1000\n2024-03-04,10.8,11,10,10.2,3000\n2024-03-05,10.2,11.5,10.1,11.3,2000\n";

	[Fact]
	public void TheChartDrawsOneCandlePerBarColouredByDirection()
	{
		// The calendar is built from the same bars, so each bar gets its own offset: 0, 1 and 2.
		HistoricalData oData = Data(DAILY, Calendar(DAILY), new CPeriod(enuPeriodicity.enuPeriodDaily, 1));
		using (Form oForm = new Form())
		using (ctlChart oChart = new ctlChart())
		{
			oForm.ClientSize = new Size(300, 221);
			oChart.Dock = DockStyle.Fill;
			oForm.Controls.Add(oChart);
			oForm.Show();
			oChart.Chart.Data = oData;
			using (Bitmap oBitmap = new Bitmap(oChart.Width, oChart.Height))
			{
				oChart.DrawToBitmap(oBitmap, new Rectangle(0, 0, oChart.Width, oChart.Height));
				// The candle bodies from left to right, in the price area (below the 21 px header).
				List<string> asCandles = new List<string>();
				string sPrevious = null;
				for (int x = 0; x < oBitmap.Width; x++)
				{
					string sColour = null;
					// Each column is scanned downward from the first row below the header until it
					// meets the first pure green or red pixel.
					for (int y = 22; y < oBitmap.Height && sColour == null; y++)
					{
						Color c = oBitmap.GetPixel(x, y);
						if (c.ToArgb() == Color.Green.ToArgb()) sColour = "up";
						else if (c.ToArgb() == Color.Red.ToArgb()) sColour = "down";
					}
					// Adjacent columns of one colour merge into one candle. A column with no
					// colour resets sPrevious, so two same-coloured candles separated by a gap are
					// counted twice.
					if (sColour != null && sColour != sPrevious) asCandles.Add(sColour);
					sPrevious = sColour;
				}
				Assert.Equal(new[] { "up", "down", "up" }, asCandles.ToArray());
			}
			oForm.Close();
		}
		Assert.Equal(9.5f, oData.MinPrice);
		Assert.Equal(11.5f, oData.MaxPrice);
		Assert.Equal(new[] { 0, 1, 2 }, oData.ArrTBO);
	}

	[Fact]
	public void ChoosingATimeframeRaisesTimeframeChangedAndLeavesAutoMode()
	{
		using (ctlChart oChart = new ctlChart())
		{
			ComboBox oCombo = (ComboBox)oChart.Controls["cmbTimeframe"];
			// The full list has seven timeframes. InitializeTimeframes(true) cuts it to two, with
			// "(Auto)" first.
			Assert.Equal(7, oCombo.Items.Count);
			oChart.InitializeTimeframes(true);
			Assert.Equal(2, oCombo.Items.Count);
			Assert.Equal("(Auto)", oCombo.Items[0].ToString());

			oChart.InitializeTimeframes(false);
			CPeriod oChosen = null;
			oChart.TimeframeChanged += p => oChosen = p;
			// Index 3 of the full list maps to 5-minute bars, and choosing it turns auto mode off.
			oCombo.SelectedIndex = 3;
			Assert.Equal(enuPeriodicity.enuPeriodMinutes, oChosen.Periodicity);
			Assert.Equal((short)5, oChosen.Compression);
			Assert.False(oChart.Chart.AutoTimeframe());

			// New data shows its own timeframe in the combo without raising the event again.
			oChosen = null;
			oChart.ShowTimeframe = true;
			HistoricalData oData = new HistoricalData();
			oData.Timeframe = new CPeriod(enuPeriodicity.enuPeriodMinutes, 15);
			oChart.Chart.Data = oData;
			// DataUpdated selects the 15-minute entry (index 4) without raising TimeframeChanged,
			// so oChosen stays null.
			oChart.DataUpdated();
			Assert.Equal(4, oCombo.SelectedIndex);
			Assert.Null(oChosen);

			// Index 0 maps to enuPeriodAll, and choosing it turns auto mode back on.
			oCombo.SelectedIndex = 0;
			Assert.Equal(enuPeriodicity.enuPeriodAll, oChosen.Periodicity);
			Assert.True(oChart.Chart.AutoTimeframe());
		}
	}

	[Fact]
	public void TheChartsGridShowsOnePageOfChartsAndStartsANewPageWhenFull()
	{
		// 5 symbols on a grid of 1 row x 2 columns: 3 pages, the last holding the fifth symbol alone.
		PageCounter oPages = new PageCounter();
		oPages.NumItems = 5;
		oPages.NumItemsPerPage = 2;
		// 5 items at 2 per page gives 3 pages. The last page (index 2) starts and ends at item 4.
		oPages.CurrentPage = oPages.NumPages - 1;
		Assert.Equal(3, oPages.NumPages);
		Assert.Equal(4, oPages.FirstPageItem);
		Assert.Equal(4, oPages.LastPageItem);

		using (Form oForm = new Form())
		{
			Panel oPanel = new Panel();
			oPanel.Size = new Size(400, 200);
			oForm.Controls.Add(oPanel);
			ChartGrid oGrid = new ChartGrid(oForm, oPanel);
			oGrid.SetRowsCols(1, 2);
			oGrid.Resize(oPanel.Size);
			oGrid.Reset();
			DataRequestInfo[] aoInfo = new DataRequestInfo[3];
			for (int i = 0; i < 3; i++)
			{
				aoInfo[i] = new DataRequestInfo();
				aoInfo[i].Symbol = "S" + i;
				aoInfo[i].ScanName = "Gainers";
				aoInfo[i].Timeframe = new CPeriod(enuPeriodicity.enuPeriodDaily, 1);
			}
			HistoricalData oData = Data(DAILY, Calendar(DAILY), new CPeriod(enuPeriodicity.enuPeriodDaily, 1));
			oGrid.Chart(oData, aoInfo[0], false);
			oGrid.Chart(oData, aoInfo[1], false);
			Assert.True(oGrid.Contains(aoInfo[0]));
			Assert.True(oGrid.Contains(aoInfo[1]));
			ctlChart oSecond = (ctlChart)oPanel.Controls[1];
			// A 400-pixel panel split into 2 columns makes 200-pixel cells, so the second chart
			// sits at x = 200.
			Assert.Equal(new Point(200, 0), oSecond.Location);
			Assert.Equal("Gainers", oSecond.Chart.ScanName);
			// The third chart opens the next page: the grid is cleared and it takes the first cell.
			oGrid.Chart(oData, aoInfo[2], false);
			Assert.True(oGrid.Contains(aoInfo[2]));
			Assert.False(oGrid.Contains(aoInfo[0]));
			Assert.False(oGrid.Contains(aoInfo[1]));
			// The second control remains in use, but its data is cleared when the new page starts.
			Assert.Null(oSecond.Chart.Data);
			oGrid.Dispose();
		}
	}

	[Fact]
	public void IntradayBarsOutsideTheSessionAreDropped()
	{
		// The 08:00 bar lies outside the session. Of the three kept bars, the lows give 9.9, the
		// highs give 10.4, and the volumes range from 90 to 120.
		string sBars = "Date,Time,Open,High,Low,Close,Volume\n2024-03-05,08:00,9,9.1,8.9,9,50\n2024-03-05,09:30,10,10.2,9.9,10.1,100\n2024-03-05,09:31,10.1,10.3,10,10.2,120\n2024-03-05,09:32,10.2,10.4,10.1,10.3,90\n";
		HistoricalData oData = Data(sBars, MinuteSession.Create(), new CPeriod(enuPeriodicity.enuPeriodMinutes, 1));
		Assert.Equal(3, oData.NumRecs);
		Assert.Equal(new DateTime(2024, 3, 5, 9, 30, 0), oData.ArrDateTime[0]);
		Assert.Equal(9.9f, oData.MinPrice);
		Assert.Equal(10.4f, oData.MaxPrice);
		Assert.Equal(90f, oData.MinVolume);
		Assert.Equal(120f, oData.MaxVolume);
		Assert.Equal(new[] { 0, 1, 2 }, new[] { oData.ArrTBO[0], oData.ArrTBO[1], oData.ArrTBO[2] });
		Assert.Equal(1, oData.ConvertDateToTBO(new DateTime(2024, 3, 5, 9, 31, 0)));
	}
}
