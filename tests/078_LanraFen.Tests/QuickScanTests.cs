/*
 * Checks the quick-scan row control against the indicators the voting engine loads. The
 * constructor copies an indicator library into a new temp folder as Dlls\OSIndicators.dll, points
 * the user app path there and initializes the engine's indicators. The test then compares both
 * indicator combo boxes with the engine's global collections and presses the clear button. Dispose
 * removes the folder.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using OSVotingEngine;
using Xunit;

/// <summary>The quick-scan condition row (RenveDor.ctlQuickScan) over the voting engine's indicators.</summary>
public class QuickScanTests : IDisposable
{
	/// <summary>
	/// A new GUID for each instance keeps folders apart; xUnit builds the class once per test, so
	/// the constructor and Dispose run around every test.
	/// </summary>
	private readonly string msDir = Path.Combine(Path.GetTempPath(), "lanrafen_qs_" + Guid.NewGuid().ToString("N"));

	public QuickScanTests()
	{
		TestLog.Init();
		// The voting engine loads its base indicators from Dlls\OSIndicators.dll under the application folder.
		Directory.CreateDirectory(Path.Combine(msDir, "Dlls"));
		// The library sits beside the test assembly as OSIndi.dll and is renamed on copy;
		// File.Copy throws if it is absent, which fails the constructor before any test runs.
		File.Copy(Path.Combine(Path.GetDirectoryName(typeof(QuickScanTests).Assembly.Location), "OSIndi.dll"), Path.Combine(msDir, "Dlls", "OSIndicators.dll"));
		OSUtility.modAppUtils.UserAppPath = msDir;
		modSDK.InitializeIndicators(msDir, new SortedList());
	}

	public void Dispose()
	{
		// Any cleanup error is swallowed, so a file still held open does not turn a passing test
		// into a failure.
		try { Directory.Delete(msDir, true); } catch (Exception) { }
	}

	[Fact]
	public void BothIndicatorListsHoldTheVotingEngineIndicatorsAndClearEmptiesTheRow()
	{
		Assert.True(modSDK.gcolAllIndicators.Count > 10);
		using (RenveDor.ctlQuickScan oRow = new RenveDor.ctlQuickScan())
		{
			oRow.Initialize();
			ComboBox oIndicator1 = (ComboBox)oRow.Controls.Find("cmbIndicator1", true)[0];
			ComboBox oIndicator2 = (ComboBox)oRow.Controls.Find("cmbIndicator2", true)[0];
			// Indicators on a global symbol ("(Global" in the short name) are left out of both lists.
			System.Collections.Generic.List<string> asGlobal = new System.Collections.Generic.List<string>();
			foreach (EldeLin.CPlottableBase oIndicator in modSDK.gcolAllIndicatorObjects.Values)
				if (oIndicator.ShortNameParam.Contains("(Global")) asGlobal.Add(oIndicator.Name);
			Assert.NotEmpty(asGlobal);
			// Worked count: with N engine indicators of which G are global, each combo box lists N
			// - G entries.
			Assert.Equal(modSDK.gcolAllIndicators.Count - asGlobal.Count, oIndicator1.Items.Count);
			Assert.Equal(oIndicator1.Items.Count, oIndicator2.Items.Count);
			string[] asListed = new string[oIndicator1.Items.Count];
			for (int i = 0; i < asListed.Length; i++) asListed[i] = oIndicator1.Items[i].ToString();
			Assert.DoesNotContain(asGlobal[0], asListed);
			// Takes the first engine key that is not global and requires it to be listed, so the
			// filter is shown to keep ordinary indicators and not just to drop entries.
			Assert.Contains((string)System.Linq.Enumerable.First(System.Linq.Enumerable.Cast<string>(modSDK.gcolAllIndicators.Keys), k => !asGlobal.Contains(k)), asListed);

			// Clear empties the row and puts the operator back to its first entry.
			ComboBox oOperator = (ComboBox)oRow.Controls.Find("cmbOperator", true)[0];
			TextBox oFormula1 = (TextBox)oRow.Controls.Find("txtFormula1", true)[0];
			NumericUpDown oBarsBack1 = (NumericUpDown)oRow.Controls.Find("numBarsBack1", true)[0];
			oOperator.SelectedIndex = 2;
			oFormula1.Text = "SMA(20)";
			oBarsBack1.Value = 3;
			((Button)oRow.Controls.Find("button1", true)[0]).PerformClick();
			Assert.Equal(0, oOperator.SelectedIndex);
			Assert.Equal("", oFormula1.Text);
			Assert.Equal(0m, oBarsBack1.Value);
			Assert.Equal(-1, oIndicator1.SelectedIndex);
		}
	}
}
