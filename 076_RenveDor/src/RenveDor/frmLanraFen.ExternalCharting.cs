/*
 * Sends the symbol selected in the tdbSymbols grid to an installed VisualTrader, and loads and
 * saves the charting options kept in the settings INI file. ChartSymbolInVT picks the newest
 * version that has a registry App Paths entry. When no live control object exists for that
 * version, it stores the install folder in m_exePath and starts and connects through the matching
 * StartVT method. It then calls ReplaceChart on the control returned by reference. Each StartVT
 * method attaches ResolveReferences to AppDomain.AssemblyResolve only while it loads and connects,
 * and ResolveReferences reads m_exePath, so that field has to be set before a StartVT call.
 * LoadChartSettings and SaveChartSettings share the same sections and keys, and SetChartToolbar
 * turns the stored app name back into the state of the tbChart button.
 */
#region Imports
using C1.Win.C1TrueDBGrid;
using Microsoft.Win32;
using EldeLin;
using OSUtility;
using System;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DorbeTor;
using VTBase90;

#endregion

namespace RenveDor
{
	public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
	{
		#region VT  

        #region Methods

        /// <summary>
        /// Versions are tried from 12 down to 7, and only the first one with an App Paths entry is
        /// used. If starting it fails, the method shows the diagnostic and returns without trying
        /// an older version. The m_ctrlVT fields keep their control object between calls, so a
        /// later chart request for a VisualTrader that is still running skips the start and
        /// connection step.
        /// </summary>
        private void ChartSymbolInVT()
		{

			// A negative Row, or one at or beyond RowCount, has no data row to read a symbol from,
			// so the method stops before touching any VisualTrader.
			if ((tdbSymbols.Row < 0) || (tdbSymbols.Row >= tdbSymbols.RowCount))
			{
				MessageBox.Show("No symbol selected.");
				return;
			}

			// GetEXEPath answers an empty string when the version has no App Paths key, which is
			// what makes this test and the ones below fall through to the next older version.
			if (GetEXEPath(VT12_EXE_NAME) != "")
			{
				// Found VT 12.
				if ((m_ctrlVT12 == null) | (!ProcessIsRunning(VT12_EXE_NAME)))
				{
					// The control is rebuilt when none exists yet or when no process of that name
					// is running any more; an existing object for a running process is reused as
					// is. m_exePath is refreshed here because ResolveReferences reads it while
					// StartVT12 loads assemblies.
					m_exePath = GetEXEPath(VT12_EXE_NAME);
					string sDiagnosticMsg = "";
					// The executable name is appended straight to the registry Path value, so that
					// value is expected to end in a path separator; ResolveReferences builds its
					// file paths the same way.
					if (!StartVT12(m_exePath + "VisualTrader120.exe", VT12_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT12))
					{
						MessageBox.Show("Can't start VisualTrader 12: " + sDiagnosticMsg);
						return;
					}
				}
				// The display row is turned into a bookmark once, before the attempts, and each
				// attempt reads the Symbol cell at that bookmark.
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				// Each of the two passes calls ReplaceChart. An exception on the first pass is
				// ignored and the second pass runs, while an exception on the second pass is
				// logged and ends the method.
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						// Holding Ctrl while charting sets the third argument.
						m_ctrlVT12.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							return;
						}
					}
				}
				// Returning here keeps the older-version tests below from running once
				// VisualTrader 12 has been handled.
				return; // Sucess
			}

			// Reached only when VisualTrader 12 has no App Paths entry; this branch repeats the
			// same steps with the version 11 control field, process name and executable.
			if (GetEXEPath(VT11_EXE_NAME) != "")
			{
				// Found VT 11.
				if ((m_ctrlVT11 == null) | (!ProcessIsRunning(VT11_EXE_NAME)))
				{
					m_exePath = GetEXEPath(VT11_EXE_NAME);
					string sDiagnosticMsg = "";
					if (!StartVT11(m_exePath + "VisualTrader110.exe", VT11_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT11))
					{
						MessageBox.Show("Can't start VisualTrader 11: " + sDiagnosticMsg);
						return;
					}
				}
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						m_ctrlVT11.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							return;
						}
					}
				}
				// As after the version 12 branch, returning stops the search at the version that
				// was found.
				return; // Sucess
			}

			// From here versions 10 down to 7 form one if-else chain, so at most one of them runs
			// and the method ends after it without an explicit return.
			if (GetEXEPath(VT10_EXE_NAME) != "")
			{
				// Found VT 10.
				if ((m_ctrlVT10 == null) | (!ProcessIsRunning(VT10_EXE_NAME)))
				{
					m_exePath = GetEXEPath(VT10_EXE_NAME);
					string sDiagnosticMsg = "";
					if (!StartVT10(m_exePath + "VisualTrader100.exe", VT10_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT10))
					{
						MessageBox.Show("Can't start VisualTrader 10: " + sDiagnosticMsg);
						return;
					}
				}
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						m_ctrlVT10.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							return;
						}
					}
				}
			}
			else if (GetEXEPath(VT9_EXE_NAME) != "")
			{
				// Found VT 9.
				if ((m_ctrlVT9 == null) | (!ProcessIsRunning(VT9_EXE_NAME)))
				{
					m_exePath = GetEXEPath(VT9_EXE_NAME);
					string sDiagnosticMsg = "";
					if (!StartVT9(m_exePath + "VisualTrader90.exe", VT9_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT9))
					{
						MessageBox.Show("Can't start VisualTrader 9: " + sDiagnosticMsg);
						return;
					}
				}
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						m_ctrlVT9.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							return;
						}
					}
				}
			}
			else if (GetEXEPath(VT8_EXE_NAME) != "")
			{
				// Found VT 8.
				if ((m_ctrlVT8 == null) | (!ProcessIsRunning(VT8_EXE_NAME)))
				{
					m_exePath = GetEXEPath(VT8_EXE_NAME);
					string sDiagnosticMsg = "";
					if (!StartVT8(m_exePath + "VisualTrader80.exe", VT8_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT8))
					{
						// Versions 8 and 7 report a failed start with the shorter "Can't start VT"
						// prefix instead of naming the version.
						MessageBox.Show("Can't start VT: " + sDiagnosticMsg);
						return;
					}
				}
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						m_ctrlVT8.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							return;
						}
					}
				}
			}
			else if (GetEXEPath(VT7_EXE_NAME) != "")
			{
				// Found VT 7.
				if ((m_ctrlVT7 == null) | (!ProcessIsRunning(VT7_EXE_NAME)))
				{
					m_exePath = GetEXEPath(VT7_EXE_NAME);
					string sDiagnosticMsg = "";
					if (!StartVT7(m_exePath + "VisualTrader70.exe", VT7_EXE_NAME, ref sDiagnosticMsg, ref m_ctrlVT7))
					{
						MessageBox.Show("Can't start VT: " + sDiagnosticMsg);
						return;
					}
				}
				int iBookmark = tdbSymbols.RowBookmark(tdbSymbols.Row);
				for (int i = 1; i <= 2; i++)
				{
					// Repeat the following lines of code to try again in the
					// event VT is stopped after the above IsVTRunning function call.
					try
					{
						m_ctrlVT7.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(iBookmark)
												, false
												, ModifierKeys == Keys.Control);
					}
					catch (Exception ex)
					{
						if (i > 1)
						{
							modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
							// break leaves the retry loop, and since nothing follows the loop in
							// this branch, it has the same effect as the return used in the other
							// branches.
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// Every value has a default passed to CIni. A missing file or key gives the app from
		/// GetDefaultChartingApp, preview on, auto preview off, a 3 by 2 chart grid and list sync
		/// off.
		/// </summary>
		private void LoadChartSettings()
		{
			string chartingApp = CIni.LoadStringFromIni(Globals.SettingsFile, "Charting", "App", GetDefaultChartingApp());
			SetChartToolbar(chartingApp);

			// m_setUIFromCode is true only while these controls are filled from the file, marking
			// the assignments as made by code. It is cleared before EnableChartPreview runs.
			m_setUIFromCode = true;
			chkChartPreview.Checked = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Charting", "Preview", true);
			chkAutoChartPreview.Checked = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Charting", "AutoChartPreview", false);
			// int.Parse throws on text that is not a whole number, and NumericUpDown.Value throws
			// ArgumentOutOfRangeException when the number lies outside the control's Minimum and
			// Maximum.
			numUpDownChartRows.Value = int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "Charting", "ChartRows", "3"));
			numUpDownChartColumns.Value = int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "Charting", "ChartColumns", "2"));
			// The list-sync flag lives in the Sync section rather than Charting, and
			// SaveChartSettings writes it back to the same place.
			tbAutoSyncLists.Checked = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "Sync", "Enabled", false);
			m_setUIFromCode = false;
			// EnableChartPreview receives the Preview value just loaded into the checkbox, after
			// the flag has been cleared.
			EnableChartPreview(chkChartPreview.Checked);
		}

		/// <summary>
		/// Writes the same sections and keys that LoadChartSettings reads, so a value saved here is
		/// the one restored at the next load. The App key takes tbChart.Tag, which SetChartToolbar
		/// copied from one of its three template buttons.
		/// </summary>
		private void SaveChartSettings()
		{
			CIni.SaveStringToIni(Globals.SettingsFile, "Charting", "App", (string)tbChart.Tag);
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Charting", "Preview", chkChartPreview.Checked);
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Charting", "AutoChartPreview", chkAutoChartPreview.Checked);
			// Value is a decimal; for a whole number its ToString gives text such as "3", which
			// int.Parse accepts at load.
			CIni.SaveStringToIni(Globals.SettingsFile, "Charting", "ChartRows", numUpDownChartRows.Value.ToString());
			CIni.SaveStringToIni(Globals.SettingsFile, "Charting", "ChartColumns", numUpDownChartColumns.Value.ToString());
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "Sync", "Enabled", tbAutoSyncLists.Checked);
		}

		/// <summary>
		/// Copies Image, Text and Tag into tbChart from one of three template buttons: tbChartOT
		/// for "OT", tbChartVT for "VT", and tbNoExternalCharting for any other name. ToUpper makes
		/// the match ignore case, so "vt" also selects VisualTrader, while a null name throws at
		/// ToUpper.
		/// </summary>
		private void SetChartToolbar(string chartingApp)
		{
			if (chartingApp.ToUpper() == "OT")
			{
				tbChart.Image = tbChartOT.Image;
				tbChart.Text = tbChartOT.Text;
				tbChart.Tag = tbChartOT.Tag;
				// All three branches pick the sync icon the same way: image 0 of imgListToolbar
				// when tbAutoSyncLists is checked, image 1 when it is not.
				tbAutoSyncLists.Image = tbAutoSyncLists.Checked ? imgListToolbar.Images[0] : imgListToolbar.Images[1];
			}
			else if (chartingApp.ToUpper() == "VT")
			{
				tbChart.Image = tbChartVT.Image;
				tbChart.Text = tbChartVT.Text;
				tbChart.Tag = tbChartVT.Tag;
				tbAutoSyncLists.Image = tbAutoSyncLists.Checked ? imgListToolbar.Images[0] : imgListToolbar.Images[1];
			}
			else
			{
				tbChart.Image = tbNoExternalCharting.Image;
				tbChart.Text = tbNoExternalCharting.Text;
				tbChart.Tag = tbNoExternalCharting.Tag;
				tbAutoSyncLists.Image = tbAutoSyncLists.Checked ? imgListToolbar.Images[0] : imgListToolbar.Images[1];
			}
		}

		/// <summary>
		/// Takes a process name without the .exe extension, as GetProcessesByName expects, and
		/// answers true when at least one process of that name exists on the local machine.
		/// </summary>
		internal static bool ProcessIsRunning(string processName)
		{
			Process[] pList = Process.GetProcessesByName(processName);
			return (pList != null) && (pList.Length > 0);
		}

		/// <summary>
		/// Opens exeName plus ".exe" under the App Paths key of HKEY_LOCAL_MACHINE and returns its
		/// Path value, which ChartSymbolInVT treats as the install folder. A missing key gives an
		/// empty string.
		/// </summary>
		internal static string GetEXEPath(string exeName)
		{
			RegistryKey key;
			key = Registry.LocalMachine.OpenSubKey(string.Format("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\App Paths\\{0}.exe", exeName));
			if (key == null)
				return string.Empty;

			return (string)key.GetValue("Path");
		}

		/// <summary>
		/// Launches the executable with /AutoBuild when no process named sProgID is running, then
		/// obtains the control objects. Only after a fresh launch does it poll VTStatus, until
		/// VisualTrader reports started or 300 seconds pass. The result is true when VisualTrader
		/// is taken as ready. oLanbeTro is reset to null first, so it holds an object only if the
		/// assembly scan found one.
		/// </summary>
		private bool StartVT7(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			VTBase90.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				// The two-second pause gives the new process time to start before its objects are
				// requested. bTimedOut records that this call launched the process, which is what
				// switches on the status polling below.
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				// ResolveReferences is attached before any assembly is loaded and detached in the
				// finally block, so it is removed on every exit from the try, including the early
				// return false.
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				// A ProgID ending in "40" takes its walk-forward object from CreateCOMObject
				// instead of the assembly scan below.
				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (VTBase90.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					// Assembly.Load takes the simple name sProgID, and when the runtime cannot
					// find it, ResolveReferences is asked and looks under m_exePath. The current
					// directory set just before is process-wide and stays changed after this
					// method returns.
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					// Only public types are scanned, and names are matched without regard to case;
					// if several types match a name, the last one found is kept.
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						// Activator.GetObject makes a .NET Remoting proxy for the object published
						// at that URL on local port 2001. The proxy is built without contacting
						// the server, so a VisualTrader that cannot be reached shows up at the
						// first call, such as VTStatus.
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (VTBase90.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				// Both the walk-forward object, which this method uses for the status poll, and
				// the IOTLanbeTro handed back to the caller are required; if either type was not
				// found, the method returns false with this message.
				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					// Polling every 250 ms for up to 300 seconds allows about 1200 status checks.
					// Each pass of the inner loop calls VTStatus: an exception on the first pass
					// is ignored, and one on the second is rethrown to the outer catch.
					dateStart = System.DateTime.Now;
					do
					{
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						// bWithin turns false once 300 seconds have passed since dateStart, and
						// the do-while keeps looping while bStarted is false and bWithin is true.
						// For example, if VTStatus sets bStarted after 40 seconds, the loop ends
						// at about 40 seconds with bWithin still true.
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					// The timeout message replaces any earlier text in sDiagnosticMsg, and
					// bStarted stays false, so the method returns false.
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					// A process that was already running is taken as ready, so VTStatus is never
					// called on this path.
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				// Errors from loading, from the type scan or from a second failed VTStatus call
				// land here. The text is appended to whatever the caller passed in, and the method
				// returns the value bStarted held at that moment.
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		/// <summary>
		/// ChartSymbolInVT passes the version 8 executable and process name here. The remoting URLs
		/// on port 2001 are the same for every version, so whichever VisualTrader is running
		/// answers at that address.
		/// </summary>
		private bool StartVT8(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			// Same steps as StartVT7.
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			VTBase90.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (VTBase90.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (VTBase90.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					dateStart = System.DateTime.Now;
					do
					{
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		/// <summary>
		/// Repeats the steps of StartVT7 with the VTBase90 interfaces. ChartSymbolInVT passes
		/// VT9_EXE_NAME as sProgID, which serves both as the process name checked and as the
		/// assembly name loaded.
		/// </summary>
		private bool StartVT9(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			VTBase90.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (VTBase90.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (VTBase90.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					dateStart = System.DateTime.Now;
					do
					{
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		private bool StartVT12(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			// Same steps as StartVT7, with the DorbeTor interfaces.
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			// Here the walk-forward object is cast to the DorbeTor interface, while oLanbeTro
			// keeps the EldeLin type shared with the other versions, so m_ctrlVT12 is driven the
			// same way in ChartSymbolInVT.
			DorbeTor.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (DorbeTor.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (DorbeTor.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					dateStart = System.DateTime.Now;
					do
					{
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		private bool StartVT11(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			// Same steps as StartVT7.
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			VTBase90.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				// Process.Start receives the full executable path built from the App Paths folder,
				// while the running check above uses sProgID, the name without extension.
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (VTBase90.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (VTBase90.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					dateStart = System.DateTime.Now;
					do
					{
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		private bool StartVT10(string sEXEPath, string sProgID, ref string sDiagnosticMsg, ref EldeLin.IOTLanbeTro oLanbeTro)
		{
			// Same steps as StartVT7.
			System.Reflection.Assembly asm = null;
			Type[] types = null;
			string sExeFolderPath = Path.GetDirectoryName(sEXEPath);
			string sVersion = FileVersionInfo.GetVersionInfo(sEXEPath).FileVersion;
			string sFullName = Path.GetFileNameWithoutExtension(sEXEPath) + ", Version=" + sVersion + ", Culture=neutral, PublicKeyToken=null";
			DateTime dateStart = new DateTime();
			bool bStarted = false;
			bool bEnabled = false;
			VTBase90.IVTWalkForward oWalkForward = null;
			oLanbeTro = null;
			bool bWithin = false;
			bool bTimedOut = false;

			if (!ProcessIsRunning(sProgID))
			{
				Process.Start(sEXEPath, " /AutoBuild");
				bTimedOut = true;
				Thread.Sleep(2000);
			}
			try
			{
				AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(ResolveReferences);

				if (sProgID.EndsWith("40"))
				{
					// Use new COM interfaces
					oWalkForward = (VTBase90.IVTWalkForward)CreateCOMObject(sProgID + ".CCTRLWalkforward");
				}
				else
				{
					Directory.SetCurrentDirectory(sExeFolderPath);
					asm = System.Reflection.Assembly.Load(sProgID);
					types = asm.GetExportedTypes();
					// Now loop through the each type and look for classes
					for (int i = 0; i <= types.Length - 1; i++)
					{
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlWalkForward", true) == 0)
							oWalkForward = (VTBase90.IVTWalkForward)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlWalkForward");
						if (types[i].IsClass && string.Compare(types[i].Name, "CCtrlLanbeTro", true) == 0)
							oLanbeTro = (EldeLin.IOTLanbeTro)Activator.GetObject(types[i], "HTTP://localhost:2001/CCtrlLanbeTro");
					}
				}

				if ((oWalkForward == null) | (oLanbeTro == null))
				{
					sDiagnosticMsg = "Failed to create VT control object.";
					return false;
				}

				// Wait for 300 seconds before timing out
				if (bTimedOut)
				{
					dateStart = System.DateTime.Now;
					do
					{
						// Counting the two-second pause after launch, the first status check comes
						// about 2.25 seconds after Process.Start, and later checks follow every
						// 250 ms plus the time each VTStatus call takes.
						Thread.Sleep(250);
						// Repeat the following lines of code to try again in the
						// event VT is stopped after the above IsVTRunning function call.
						for (int i = 1; i <= 2; i++)
						{
							try
							{
								oWalkForward.VTStatus(ref bStarted, ref bEnabled);
							}
							catch
							{
								if (i == 1)
									continue;
								else
									throw;
							}
						}
						bWithin = (System.DateTime.Now < dateStart.AddSeconds(300));
					} while (!(bStarted | !bWithin));
					if (!bWithin)
						sDiagnosticMsg = "Product failed to start within " + 300 + " seconds!";
				}
				else
				{
					bStarted = true;
				}
			}
			catch (Exception e)
			{
				sDiagnosticMsg += ("Runtime Error: " + e.Message);
			}
			finally
			{
				AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(ResolveReferences);
			}

			return bStarted;
		}

		/// <summary>
		/// ResolveReferences
		/// </summary>
		public System.Reflection.Assembly ResolveReferences(object sender, ResolveEventArgs oRequestedAssembly)
		{
			// Resolves assemblies that VisualTrader needs by looking first in m_exePath\Dlls as a
			// .dll, then in m_exePath itself as an .exe. Otherwise it answers null, so the runtime
			// reports the failed load.
			System.Reflection.Assembly asm = null;
			string sRequestedAssemblyInfo = string.Empty;
			string sRequestedAssemblyShortName = string.Empty;
			string sIntendedAssemblyPath = string.Empty;

			// Generate a shortened assembly name from RequestedAssembly
			// For example, "VOverlay, Version=3.0.0.0, PublicKeyToken=null" would be converted in just "VOverlay"
			sRequestedAssemblyInfo = oRequestedAssembly.Name;
			// Split keeps the text before the first comma, so a name without any comma is used
			// whole.
			sRequestedAssemblyShortName = sRequestedAssemblyInfo.Split(new char[] { ',' })[0];
			// With m_exePath ending in a separator and the short name Foo, the file checked first
			// is Dlls\Foo.dll under m_exePath and then Foo.exe directly in m_exePath. A .dll
			// placed directly in m_exePath is not looked for.
			if (File.Exists(m_exePath + "Dlls\\" + sRequestedAssemblyShortName + ".dll"))
			{
				sIntendedAssemblyPath = m_exePath + "Dlls\\" + sRequestedAssemblyShortName + ".dll";
			}
			else if (File.Exists(m_exePath + sRequestedAssemblyShortName + ".exe"))
			{
				sIntendedAssemblyPath = m_exePath + sRequestedAssemblyShortName + ".exe";
			}

			// If the assembly has a probable name then it exists
			if (sIntendedAssemblyPath.Length > 0)
			{
				// Loads the assembly
				asm = System.Reflection.Assembly.LoadFrom(sIntendedAssemblyPath);
			}
			else
			{
				// Neither file exists. Loading by the same name here would raise this event again
				// without end, so null is returned and the load fails in the caller of the resolve.
				asm = null;
			}

			// The runtime uses the returned assembly, or null, as the answer for the load that
			// raised the event, such as the Assembly.Load in a StartVT method.
			return asm;
		}

		#endregion

		#region tbSettings control

		/// <summary>
		/// Calls ShowSettingsForm with -1 and two true flags, then repaints tdbSymbols so the grid
		/// redraws once that call returns.
		/// </summary>
		private void tbSettings_Click(object sender, EventArgs e)
		{
			ShowSettingsForm(-1, true, true);
			tdbSymbols.Refresh();
		}

		#endregion
		#endregion
	}
}
