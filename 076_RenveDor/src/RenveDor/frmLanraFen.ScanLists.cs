/*
 * Runs the form's scan-list side: it reacts to events from the list control, keeps
 * m_selectedLists, m_checkedLists, the scan combo box and the results grid in step, and starts or
 * cancels server scans. Each server request is queued as a command in m_scanCommands or
 * m_unsubscribeCommands before it is sent, and the async callbacks complete that command, which
 * releases any caller waiting on it, then marshal the result to the UI thread with BeginInvoke.
 * Symbol added, removed and data-field events from the server are held in m_serverEventsQueue
 * while m_paused is set. The wait cursor and the progress bar each keep a counter, so nested enter
 * and exit calls must be paired.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.ServiceModel;
using System.Windows.Forms;

using C1.Win.C1TrueDBGrid;

using LanraFen;
using EldeLin;
using OSExchangeMgr;
using RaltaTra;
using OSUtility;

namespace RenveDor
{
    public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
    {
		#region Utilities

		/// <summary>
		/// Shows the settings dialog, on tab selectTab when it is above 0, and after OK reconnects
		/// the scan server and/or the chart feed. Each reconnect happens only when the dialog
		/// reports that a restart is needed or the link is down. Cancel leaves every connection as
		/// it was.
		/// </summary>
		private void ShowSettingsForm( int selectTab, bool connectOmniScan, bool connectDataFeed )
		{
			frmSettings settingsForm = new frmSettings();
			if (selectTab > 0)
				settingsForm.SelectTab(selectTab);
			if (settingsForm.ShowDialog(this) != DialogResult.OK)
				return;

			if (connectOmniScan)
			{
				if ((settingsForm.NeedsScansServerRestart == true) || !m_connected)
				{
					// The connection-check timer is stopped for the whole reconnect and turned
					// back on only after it succeeds, so it cannot fire while the link is being
					// rebuilt.
					tmrCheckConnection.Enabled = false;
					Application.DoEvents();
				// Retry target for a non-credential failure the user chose to retry. Each pass
				// enters the wait state once, and the catch exits it before jumping back, so the
				// counter stays balanced.
				retryConnect:
					EnterWaitState();
					try
					{
						DisconnectLanraFen( false );

						ProcessMajor = modLocalize.TL("Reconnecting to the CysaTro server...");
						// The steps after the connect depend on it: grid columns are loaded and
						// pushed to the server, saved scans are reloaded and the chart preview is
						// reset.
						ConnectLanraFen(false, false);

						LoadGridColumnsSafe();
						SetGridColumnsToServer(0, false, true);

						LoadSavedScans();

						SetChartsPreviewPage(-1, true);

						ProcessMajor = modLocalize.TL("Reconnect to CysaTro server succeeded.");
						ExitWaitState();
						Application.DoEvents();
						tmrCheckConnection.Enabled = true;
					}
					catch (System.Exception e)
					{
						ExitWaitState();
						ProcessMajor = "Reconnect to the CysaTro server failed.";

						// Communication failures are only written to the log, while any other
						// exception goes through the full error reporter.
						if (LanraFenAPI.IsCommunicationException(e))
							modOTError.Log("Failed to reconnect to CysaTro server: " + e.ToString());
						else
							modOTError.LogError(e, -1, e.Message, e.StackTrace, true, true);

						DialogResult tryAgain;
						if (LanraFenAPI.IsBadCredentialsException(e))
							tryAgain = MessageBox.Show(modLocalize.TL("Failed to login into the CysaTro Server: %1\nWould you like to modify your login settings?", e.Message), "Login Failure", MessageBoxButtons.YesNo);
						else
							tryAgain = MessageBox.Show(modLocalize.TL("Failed to connect to the CysaTro Server: %1\nWould you like to retry?", e.Message), "Connect Failure", MessageBoxButtons.YesNo);
						if (tryAgain != DialogResult.Yes)
							return;
						// Bad credentials reopen this dialog with the same arguments instead of
						// retrying, so the user can correct the login. The nested call does its
						// own reconnect, and this call then returns.
						if (LanraFenAPI.IsBadCredentialsException(e))
						{
							ShowSettingsForm(selectTab, connectOmniScan, connectDataFeed);
							return;
						}
						goto retryConnect;
					}
				}
			}

			if (connectDataFeed)
			{
				if ((settingsForm.NeedsChartsServerRestart == true) || !TelvoDexager.Instance.Connected)
				{
                    Application.DoEvents();
					EnterWaitState();
					try
					{
						TelvoDexager.Instance.Disconnect();

						// With no data feed selected, or with charting served by the scan server,
						// the feed stays disconnected after Disconnect and only the wait state is
						// cycled.
						if (!UserSettings.NoDataFeedSelected() && !UseCysaTroForCharting())
						{
							ProcessMajor = modLocalize.TL("Connecting to the Charts server (%1)...", UserSettings.ChartSettings.LoginSettings.DataProvider);

							TelvoDexager.Instance.Connect();

							ProcessMajor = modLocalize.TL("Connect to the Charts server (%1) succeded.", UserSettings.ChartSettings.LoginSettings.DataProvider);
						}

                        ExitWaitState();
                        Application.DoEvents();
					}
					catch (System.Exception e)
					{
						ExitWaitState();
						ProcessMajor = modLocalize.TL("Connect to the Charts server (%1) failed.", UserSettings.ChartSettings.LoginSettings.DataProvider);

						modOTError.Log("Failed to connect to the Charts server " + UserSettings.ChartSettings.LoginSettings.DataProvider + ": " + e.Message);

						if (TelvoDexager.Instance.BadCredentials)
							MessageBox.Show(modLocalize.TL("%1: Invalid user id and/or password", UserSettings.ChartSettings.LoginSettings.DataProvider), modLocalize.TL("Charts Provider Error"));
						else
							modOTError.LogError(e, -1, e.Message, e.StackTrace, true);

						// Bad credentials reopen settings on tab 1 for the chart feed alone,
						// passing false so the scan server is not reconnected again.
						if (TelvoDexager.Instance.BadCredentials)
							ShowSettingsForm(1, false, true);
					}
				}
			}
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// Writes the Symbol of each row the grid shows for the current filter to a chosen text
		/// file, one per line, with the file named after the selected combo entry. Any failure is
		/// logged by the outer catch.
		/// </summary>
		private void tbExport_ButtonClick(object sender, System.EventArgs e)
		{
			try
			{
					
				ScanListItem item = (ScanListItem)cmbScanList.Items[cmbScanList.SelectedIndex];
				saveFileDialog.Title = "Export " + item.Caption + " Stocks";
				saveFileDialog.FileName = item.Caption + ".txt";
				saveFileDialog.Filter = "Text Files|*.txt";

				if (saveFileDialog.ShowDialog() != DialogResult.OK)
					return;

				System.IO.StreamWriter writer = new System.IO.StreamWriter(saveFileDialog.FileName);
				try
				{
					// Server callbacks change m_gridData on other threads, so the rows are read
					// under its lock.
					lock (m_gridData)
					{
						// Select with the view's RowFilter returns only the rows that pass the
						// current filter, not the whole table.
						DataRow[] dRwSymbols = m_gridView.Table.Select(m_gridView.RowFilter);
						foreach (DataRow dRw in dRwSymbols)
							writer.WriteLine((string)dRw["Symbol"]);
					}
				}
				finally
				{
					// Closing in finally releases the file even when a row read throws midway.
					writer.Close();
				}
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
		}

		/// <summary>
		/// Makes a list picked in the control the current list: it is recorded in m_selectedLists
		/// and added to the combo box and selected. If it is not checked, it gets a one-off local
		/// scan (runOnServer false), because checked lists already hold live results.
		/// </summary>
		private void ctlLanraFen_ListSelected(string listId)
		{
			// Guards against re-entry. Work done here, such as ScanList unchecking a list through
			// ctlLanraFen.CheckList, can raise another list event on the control while this one
			// is still running. The flag is always cleared in finally, even on an early return.
			if (m_inCtlOmniScanListEvent)
				return;

			m_inCtlOmniScanListEvent = true;
			try
			{
				// m_setUIFromCode is set while the form changes the control itself, so the event
				// that comes back is ignored.
				if (m_setUIFromCode == true)
					return;

				// A non-numeric id throws here, and the catch logs it.
				long id = long.Parse(listId);
				m_selectedListId = id;
				if (!m_selectedLists.ContainsKey(id))
				{
					CSymbolList list = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId);
					// A list the manager cannot find is still tracked, with an empty name.
					m_selectedLists.Add(id, new ScanListData(id, (list != null) ? list.ListName : string.Empty));
				}
				AddListToComboBox(id, true);

				//	Start scanning if the list is not checked
				bool wasChecked = m_checkedLists.ContainsKey(id);
				if (!wasChecked)
					ScanList(id, wasChecked, true, false);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
			finally
			{
				m_inCtlOmniScanListEvent = false;
			}
		}

		/// <summary>
		/// Checking a list adds it and starts a server scan only when it was not already checked.
		/// Unchecking waits for the server to unsubscribe, then drops the list. Its combo entry and
		/// grid rows are removed only when CurrentListId() returns 0.
		/// </summary>
		private void ctlLanraFen_ListCheckStateChanged(string listId, bool isChecked)
		{
			if (m_inCtlOmniScanListEvent)
				return;

			m_inCtlOmniScanListEvent = true;
			try
			{
				long id = long.Parse(listId);
				m_selectedListId = id;
				if (isChecked)
				{
					if (AddCheckedList(id, false))
						ScanList(id, true, true, false);
				}
				else
				{
					UnsubscribeFromList(id, true);
					RemoveCheckedList(id, CurrentListId() == 0);
				}
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
			finally
			{
				m_inCtlOmniScanListEvent = false;
			}
		}

		/// <summary>
		/// Rescans with force. The results run on the server only when the list is checked.
		/// </summary>
		private void ctlLanraFen_ListRecalculated(string listId)
		{
			if (m_inCtlOmniScanListEvent)
				return;

			m_inCtlOmniScanListEvent = true;
			try
			{
				if (m_setUIFromCode == true)
					return;

				long id = long.Parse(listId);
				ScanList(id, m_checkedLists.ContainsKey(id), true, true);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
			finally
			{
				m_inCtlOmniScanListEvent = false;
			}
		}

		/// <summary>
		/// errors is cleared first, so every early return reports success. It turns true only when
		/// ScanList returns false.
		/// </summary>
		private void ctlLanraFen_ListRecompile(string listId, ref bool errors)
		{
			errors = false;

			if (m_inCtlOmniScanListEvent)
				return;

			m_inCtlOmniScanListEvent = true;
			try
			{
				if (m_setUIFromCode == true)
					return;

				long id = long.Parse(listId);
				errors = !ScanList(id, m_checkedLists.ContainsKey(id), true, true);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
			finally
			{
				m_inCtlOmniScanListEvent = false;
			}
		}

		/// <summary>
		/// Lists set to update periodically are rescanned, and ScanList subscribes on the server
		/// only if the list is also checked. Other lists are unsubscribed.
		/// </summary>
		private void ctlLanraFen_ListUpdateFrequencyChanged(string listId)
		{
			if (m_inCtlOmniScanListEvent)
				return;

			m_inCtlOmniScanListEvent = true;
			try
			{
				if (m_setUIFromCode == true)
					return;

				CSymbolList list = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId);
				if (list == null)
					return;

				long id = long.Parse(listId);
				// ScanList itself ANDs runOnServer with UpdatePeriodically, so this branch and
				// that check agree.
				if (list.UpdatePeriodically)
					ScanList(id, m_checkedLists.ContainsKey(id), true, true);
				else
					UnsubscribeFromList(id, true);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
			finally
			{
				m_inCtlOmniScanListEvent = false;
			}

		}

		/// <summary>
		/// Renames the combo entry by replacing it with a new item at the same index and selecting
		/// that index again. m_setUIFromCode keeps the selection change from being handled as a
		/// user pick.
		/// </summary>
		private void ctlLanraFen_ListRenamed(string listId)
		{
			try
			{
				CSymbolList list = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId);
				if (list == null)
					return;

				long id = long.Parse(listId);
				int index = ListIndex(id);
				if (index < 0)
					return;

				m_setUIFromCode = true;
				try
				{
					cmbScanList.Items.RemoveAt(index);
					cmbScanList.Items.Insert(index, new ScanListItem(id, list.ListName));
					cmbScanList.SelectedIndex = index;
				}
				finally
				{
					m_setUIFromCode = false;
				}
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
		}

		/// <summary>
		/// Unsubscribes and waits, then removes the list from the checked set with removeFromList
		/// true, so its combo entry and grid rows go too.
		/// </summary>
		private void ctlLanraFen_ListDeleted(string listId)
		{
			try
			{
				long id = long.Parse(listId);
				UnsubscribeFromList(id, true);
				RemoveCheckedList(id, true);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
		}

		/// <summary>
		/// A new list is checked and then scanned on the server with force. The scan runs even when
		/// AddCheckedList returns false because the list was already checked.
		/// </summary>
		private void ctlLanraFen_ListAdded(string listId)
		{
			try
			{
				long id = long.Parse(listId);
				AddCheckedList(id, false);
				ScanList(id, true, true, true);
			}
			catch (System.Exception err)
			{
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
		}

		/// <summary>
		/// Returns false and changes nothing for a list that is already checked. Otherwise it
		/// records the list under the m_checkedLists lock, adds it to the combo box and saves the
		/// checked set through SaveSelectedScans.
		/// </summary>
		private bool AddCheckedList(long listId, bool selectCurrent)
		{
			if (m_checkedLists.ContainsKey(listId))
				return false;

			//	Update the recent scans
			lock (m_checkedLists)
			{
				CSymbolList list = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId.ToString());
				m_checkedLists.Add(listId, new ScanListData(listId, (list != null) ? list.ListName : string.Empty));
			}

			AddListToComboBox(listId, selectCurrent);

			// When nothing is selected, for example the first list added with selectCurrent false,
			// the first entry is selected with m_setUIFromCode set, so no handler treats it as a
			// user choice.
			if (cmbScanList.SelectedIndex < 0)
			{
				m_setUIFromCode = true;
				cmbScanList.SelectedIndex = 0;
				m_setUIFromCode = false;
			}
			SaveSelectedScans();
			return true;
		}

		/// <summary>
		/// Does nothing for an id that is not checked. With removeFromList set, the grid rows are
		/// cleared and the count updated only when RemoveListFromComboBox returns true, that is,
		/// when the entry existed and was not the selected one.
		/// </summary>
		private void RemoveCheckedList(long listId, bool removeFromList)
		{
			if (!m_checkedLists.ContainsKey(listId))
				return;

			lock (m_checkedLists)
			{
				m_checkedLists.Remove(listId);
			}
			if (removeFromList)
			{
				// remove list from combo box list. 
				if (RemoveListFromComboBox(listId))
				{
					//	Remove the results with the current id
					RemoveListFromGrid(listId.ToString());
					UpdateSymbolCount();
				}
			}
		}

		/// <summary>
		/// Returns true only when a new entry was appended; an existing entry is reused. For a list
		/// the manager cannot find, it returns false with nothing added or selected, even if
		/// selectCurrent is set.
		/// </summary>
		private bool AddListToComboBox(long listId, bool selectCurrent)
		{
			int index = ListIndex(listId);
			bool added = index < 0;
			if (index < 0)
			{
				CSymbolList list = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId.ToString());
				if (list == null)
					return false;

				cmbScanList.Items.Add(new ScanListItem(listId, list.ListName));
				index = cmbScanList.Items.Count - 1;
			}

			if (selectCurrent)
			{
				m_setUIFromCode = true;
				try
				{
					cmbScanList.SelectedIndex = index;
				}
				finally
				{
					m_setUIFromCode = false;
				}
			}

			return added;
		}

		/// <summary>
		/// Returns false when the id has no entry or when the removed entry was the selected one.
		/// </summary>
		private bool RemoveListFromComboBox(long listId)
		{
			int index = ListIndex(listId);
			if (index < 0)
			{
				return false;
			}

			bool selectedIndexRemoved = index == cmbScanList.SelectedIndex;
			cmbScanList.Items.RemoveAt(index);
			// The selection moves to the entry that took the removed one's place, or to the new
			// last entry. Removing selected index 2 of 3 selects index 1. Removing the only entry
			// sets -1 and clears the selection.
			if (selectedIndexRemoved)
			{
				if (index < cmbScanList.Items.Count)
					cmbScanList.SelectedIndex = index;
				else
					cmbScanList.SelectedIndex = cmbScanList.Items.Count - 1;
			}
			return !selectedIndexRemoved;
		}

		/// <summary>
		/// Runs the whole scan under the write lock of m_scanningLock, so scans do not overlap. It
		/// returns false for id 0, untracked data, an unknown list, a user list without rules or
		/// start lists, or a caught error. With waitComplete, it blocks up to m_scanTimeout and an
		/// unsuccessful server result also gives false.
		/// </summary>
		private bool ScanList(long listId, bool runOnServer, bool waitComplete, bool force)
		{
			bool hasErrors = false;

			m_scanningLock.EnterWriteLock();
			try
			{
				if (listId == 0)
					return false;

				ScanListData listData = GetListData(listId);
				if (listData == null)
					return false;

				//	Save off old time so we can see if we should rescan
				DateTime oldLastScannedLocalTime = listData.LastScannedLocalTime;

				//	Reset the scan times
				listData.LastUpdated = DateTime.Now;
				listData.MostRecentEntered = DateTime.MinValue;
				listData.LastScannedSnapshot = DateTime.MinValue;
				listData.LastScannedLocalTime = DateTime.MinValue;

				//	Remove all of the results that currently exist
				RemoveListFromGrid(listId.ToString());

				CSymbolList symbolList = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId.ToString());
				if (symbolList == null)
				{
					MessageBox.Show(string.Format("List with id {0} not found", listId));
					return false;
				}

				if (symbolList.IsUserList == true)
				{
					// A user list needs at least one criteria rule and one start list. Without
					// them it returns false with no message.
					if ((symbolList.CriteriaRules.Count == 0) || (symbolList.StartLists.Count == 0))
						return false;
				}

				ProcessMajor = string.Format("Scanning {0}...", symbolList.ListName);

				// Any command still pending for this list is cancelled first, so at most one
				// scan command per list is queued. It is queued before the scan begins, since the
				// server's answer can come before BeginScanList returns.
				m_scanCommands.CancelCommand(listId);
				CommandProcessing.Command cmd = new CommandProcessing.ServerCommand("Scan Request for " + symbolList.ListName, m_scanTimeout);
				cmd.Key = listId;
				m_scanCommands.QueueCommand(cmd);

				//	Begin the scan
				System.IAsyncResult oAR = BeginScanList(symbolList, runOnServer && symbolList.UpdatePeriodically);
				cmd.UserData = oAR;
				// A null result means no request was sent, so the command is completed at once
				// instead of waiting out its timeout.
				if (oAR == null)
					m_scanCommands.CompleteCommand(listId);
				else
				{
					//	Wait for the server completion
					if (waitComplete)
					{
						// AsyncScanCompleted completes the command, which ends this wait. If the
						// wait times out with no Result, hasErrors stays false.
						m_scanCommands.WaitComplete(m_scanTimeout);
						if (cmd.Result != null)
							hasErrors = !((LanraFen.ScanResult)cmd.Result).Succeeded;
					}

					SetListRunOnServer(listId, true);
					listData.LastScannedLocalTime = DateTime.Now;
				}
				ProcessMajor = string.Format("Scan {0} completed.", symbolList.ListName);
			}
			catch (MaximumScansReachedException error)
			{
				ExitWaitState();
				MessageBox.Show( error.Message, "Maximum Scans Reached", MessageBoxButtons.OK, MessageBoxIcon.Warning );	
				ctlLanraFen.CheckList(listId.ToString(), false);
			}
			catch (System.Exception err)
			{
				hasErrors = true;
				ExitWaitState();
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
				return false;
			}
			finally
			{
				m_scanningLock.ExitWriteLock();
			}
			return !hasErrors;
		}

		/// <summary>
		/// Deletes every grid row whose ListId equals the id, under the m_gridData lock. The id
		/// goes into the filter text as is, so it must be a numeric string.
		/// </summary>
		private void RemoveListFromGrid(string listId)
		{
			DataRow[] rows;

			string selStmt = string.Empty;

			lock (m_gridData)
			{
				rows = m_gridData.Select(string.Format("ListId = {0}", listId));
				foreach (DataRow row in rows)
					m_gridData.Rows.Remove(row);
			}
			tdbSymbols.Refresh();
		}

		private void UnsubscribeFromList(long listId, bool waitComplete)
		{
			try
			{
				// Queued before the request is sent, since the server's answer can come before it returns.
				m_unsubscribeCommands.CancelCommand(listId);
				CommandProcessing.Command cmd = new CommandProcessing.ServerCommand("Unsubscribe request for " + listId, m_scanTimeout);
				cmd.Key = listId;
				m_unsubscribeCommands.QueueCommand(cmd);

				System.IAsyncResult oAR = BeginUnsubscribeFromList(listId);
				cmd.UserData = oAR;
				if (oAR == null)
					m_unsubscribeCommands.CompleteCommand(listId);
				else
				{
					//	Wait until the server has returned
					if (waitComplete)
						m_unsubscribeCommands.WaitComplete(m_scanTimeout);
				}

			}
			catch (System.Exception err)
			{
				// Errors are logged and the wait state is exited; nothing is rethrown to the
				// caller.
				ExitWaitState();
				modOTError.LogError(err, -1, err.Message, err.StackTrace, true);
			}
		}

		/// <summary>
		/// Each call resets the bar to 0 and counts one more user. Two shows followed by one hide
		/// leave it visible.
		/// </summary>
		private void ShowProgress()
		{
			Progress.Visible = true;
			Progress.Value = 0;
			++m_progressShowCount;
		}

		private void HideProgress()
		{
			// Extra hides cannot take the count below zero, and the bar hides only when the count
			// reaches zero.
			if (m_progressShowCount > 0)
				--m_progressShowCount;

			if (m_progressShowCount == 0)
				Progress.Visible = false;
		}

		private void EnterWaitState()
		{
            System.Diagnostics.Debug.WriteLine("EnterWaitState() m_waitStateCount{0}", m_waitStateCount);
			Cursor = Cursors.WaitCursor;
			ctlLanraFen.Cursor = Cursors.WaitCursor;
			// Controls are disabled only while m_initializing is set, but ExitWaitState always
			// enables them again.
			if (m_initializing)
			{
				ctlLanraFen.Enabled = false;
				btnColapse.Enabled = false;
				cmbScanList.Enabled = false;
				tabMain.Enabled = false;
				numUpDownChartColumns.Enabled = false;
				numUpDownChartRows.Enabled = false;
				cmbScanTimeframe.Enabled = false;
			}
			tdbSymbols.Cursor = Cursors.WaitCursor;

			Application.UseWaitCursor = true;
			// DoEvents lets the wait cursor paint before the long work that follows.
			Application.DoEvents();

			Capture = true;
			++m_waitStateCount;
		}

		private void ExitWaitState()
		{
            System.Diagnostics.Debug.WriteLine("ExitWaitState() m_waitStateCount{0}", m_waitStateCount);
			// Only the exit that brings the count to zero restores the UI. Enter, Enter, Exit
			// leaves the count at 1 and the wait cursor on.
			if (m_waitStateCount > 0)
				--m_waitStateCount;

			if (m_waitStateCount > 0)
				return;

			Application.UseWaitCursor = false;
			Cursor = Cursors.Default;
			ctlLanraFen.Cursor = Cursors.Default;
			ctlLanraFen.Enabled = true;
			btnColapse.Enabled = true;
			cmbScanList.Enabled = true;
			tabMain.Enabled = true;
			numUpDownChartColumns.Enabled = true;
			numUpDownChartRows.Enabled = true;
			cmbScanTimeframe.Enabled = true;
			tdbSymbols.Cursor = Cursors.Default;
			Capture = false;

			Application.DoEvents();
		}

		//	Scan Watcher callback handler
		private void AsyncScanCompleted(System.IAsyncResult result)
		{
			//	Determine whether the callback executed on a different thread
			//	If so, call this method again on the RenveDor's UI thread.
			LanraFen.ScanListResult oTmp;
			try
			{
				// Completing the command keyed by the returned list id releases a ScanList caller
				// waiting in WaitComplete.
				oTmp = m_omniScanAPI.Server.EndScan(result);
				CommandProcessing.Command cmd = m_scanCommands.CompleteCommand(oTmp.ListId);
				cmd.Result = oTmp;
			}
			catch (FaultException ex)
			{
				oTmp = new LanraFen.ScanListResult();
				// The list id is only known when exactly one command is pending. Otherwise it
				// stays unset and ScanCompleted falls back to the control's selection.
				if (m_scanCommands.Count == 1)
					oTmp.ListId = (long)m_scanCommands.Command(0).Key;
				oTmp.Exception = ex;
				oTmp.Succeeded = false;
				m_scanCommands.CancelAllCommands();
			}
			catch (System.Exception err)
			{
				m_scanCommands.CancelAllCommands();
				oTmp = new LanraFen.ScanListResult();
				if (m_scanCommands.Count == 1)
					oTmp.ListId = (long)m_scanCommands.Command(0).Key;
				oTmp.Exception = new FaultException(err.Message);
				oTmp.Succeeded = false;
			}

			// The result is passed on for the UI thread through m_delScanCompleted.
			if (InvokeRequired)
			{
				object[] oParams = new object[1];
				oParams[0] = oTmp;
				BeginInvoke(m_delScanCompleted, oParams);
				Application.DoEvents();
			}
			else
			{
				ScanCompleted(oTmp);
			}
		}

		private void AsyncUnsubscribeFromScanCompleted(System.IAsyncResult result)
		{
			LanraFen.ScanResult oTmp;
			try
			{
				// On success the unsubscribe command for the list is completed. On failure a
				// failed result carries the error, and ScanOperationCompleted shows it.
				oTmp = m_omniScanAPI.Server.EndUnsubscribeFromScan(result);
				m_unsubscribeCommands.CompleteCommand(oTmp.ListId);
			}
			catch (Exception error)
			{
				oTmp = new ScanListResult();
				oTmp.Exception = new FaultException(error.Message);
				oTmp.Succeeded = false;
			}

			if (InvokeRequired)
			{
				BeginInvoke(m_delScanOperationCompleted, new object[] { oTmp });
				Application.DoEvents();
			}
			else
			{
				ScanOperationCompleted(oTmp);
			}
		}

		private void AsyncSetDataColumnsCompleted(System.IAsyncResult result)
		{
			LanraFen.ScanResult oTmp;
			try
			{
				// Same pattern as the unsubscribe callback: the m_unsubscribeCommands entry keyed
				// by the result's list id is completed, and the result goes to
				// ScanOperationCompleted.
				oTmp = m_omniScanAPI.Server.EndSetDataColumns(result);
				m_unsubscribeCommands.CompleteCommand(oTmp.ListId);
			}
			catch (Exception error)
			{
				oTmp = new ScanListResult();
				oTmp.Exception = new FaultException(error.Message);
				oTmp.Succeeded = false;
			}

			if (InvokeRequired)
			{
				BeginInvoke(m_delScanOperationCompleted, new object[] { oTmp });
				Application.DoEvents();
			}
			else
			{
				ScanOperationCompleted(oTmp);
			}
		}

		private void AsyncUpdateDataFieldsCompleted(System.IAsyncResult result)
		{
			LanraFen.ScanResult oTmp;
			try
			{
				// Same pattern again, for the data-field update request.
				oTmp = m_omniScanAPI.Server.EndUpdateDataFields(result);
				m_unsubscribeCommands.CompleteCommand(oTmp.ListId);
			}
			catch (Exception error)
			{
				oTmp = new ScanListResult();
				oTmp.Exception = new FaultException(error.Message);
				oTmp.Succeeded = false;
			}

			if (InvokeRequired)
			{
				BeginInvoke(m_delScanOperationCompleted, new object[] { oTmp });
				Application.DoEvents();
			}
			else
			{
				ScanOperationCompleted(oTmp);
			}
		}

		private void ErrorMessage(string message, string caption)
		{
			// The wait state is exited first, so the message box is not shown under the wait
			// cursor or mouse capture.
			ExitWaitState();
			modOTError.Log(string.Format("ErrorMessage: {0}, {1}", message, caption));
			MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		private void ScanOperationCompleted(LanraFen.ScanResult result)
		{
			// Both paths exit the wait state exactly once, since ErrorMessage exits it too.
			if (result.Exception != null)
			{
				ErrorMessage(result.Exception.Message, "Server Error");
				return;
			}
			ExitWaitState();
		}

		/// <summary>
		/// Runs on the UI thread. HideProgress balances the ShowProgress made for this scan, and
		/// any exception is shown to the user.
		/// </summary>
		private void ScanCompleted(LanraFen.ScanListResult scanResult)
		{
			HideProgress();

			if (scanResult.Exception != null)
			{
				ExitWaitState();
				ProcessMajor = scanResult.Exception.Message;
				MessageBox.Show(scanResult.Exception.Message, Application.ProductName);
				// For a maximum-scans fault, the list to uncheck is m_selectedListId if it is set,
				// else the control's selected list. With nothing selected in the control, the
				// result's own id is used.
				if (scanResult.Exception.Code.Name.ToUpper() == "MAXSCANSREACHED")
				{
					long listId;
					if (ctlLanraFen.SelectedList != null)
						listId = (m_selectedListId != 0) ? m_selectedListId : long.Parse(ctlLanraFen.SelectedList.ListID);
					else
						listId = scanResult.ListId;

					// if the maxscansreached exception was thrown for list other than that one we're scanning (i.e. Trades list) 
					// then don't uncheck our list
					if ( listId != 0 )
                    {
						ctlLanraFen.CheckList(listId.ToString(), false);
						lock (m_checkedLists)
						{
							if (m_checkedLists.ContainsKey(listId))
								m_checkedLists.Remove(listId);
						}
					}
				}
				return;
			}

			//	Update Symbols count
			UpdateList(scanResult);
			SaveListCount(scanResult.ListId);
			m_listCountsDirty = true;
			ctlLanraFen.RefreshSelectedSymbolCount(true, false);
			ctlLanraFen.RefreshCriteriaRuleDisplay();

			ExitWaitState();

			tdbSymbols.Refresh();
		}

		/// <summary>
		/// Copies the counts from the server result into the matching lists. Start lists the
		/// manager cannot find are skipped.
		/// </summary>
		private void UpdateList(ScanListResult oResult)
		{
			//	Update the actual list
			RaltaTra.CSymbolList symbolList = null;
			RaltaTra.CSymbolList startList = null;

			symbolList = GetSymbolList(oResult.ListId);
			if (symbolList == null)
				return;

			symbolList.Count = Convert.ToInt32(oResult.SymbolsCount);

			foreach (long oId in oResult.StartListCounts.Keys)
			{
				startList = GetSymbolList(oId);
				if (startList != null)
				{
					startList.Count = oResult.StartListCounts[oId];
				}
			}

			// Rules and counts are paired by index up to the shorter of the two. With 3 rules and
			// 2 counts, rules 0 and 1 are updated.
			for (int ctr = 0; ctr <= Math.Min(symbolList.CriteriaRules.Count, oResult.CriteriaCounts.Count) - 1; ++ctr)
			{
				symbolList.CriteriaRules[ctr].SymbolCount = oResult.CriteriaCounts[ctr];
			}
		}

		private void ScanProgress(object sender, ScanProgressEventArgs args)
		{
			// Progress for a list that is neither selected nor checked is dropped. List id 0
			// always passes.
			if (!m_selectedLists.ContainsKey(args.ListId) &&
				!m_checkedLists.ContainsKey(args.ListId) &&
				args.ListId != 0)
				return;

			if (InvokeRequired)
			{
				object[] oParams = new object[2];
				oParams[0] = sender;
				oParams[1] = args;
				BeginInvoke(m_delScanProgress, oParams);
			}
			else
			{
				ScanProgressDelegate(sender, args);
			}
		}

		private void RefreshDataColumnsProgress(object sender, ScanProgressEventArgs args)
		{
			// Same filter as ScanProgress, for refreshing data columns, with id 0 also passing.
			if (args.ListId != 0 &&
				!m_selectedLists.ContainsKey(args.ListId) &&
				!m_checkedLists.ContainsKey(args.ListId))
				return;

			if (InvokeRequired)
			{
				object[] oParams = new object[2];
				oParams[0] = sender;
				oParams[1] = args;
				BeginInvoke(m_delRefreshDataColumnsProgress, oParams);
			}
			else
			{
				RefreshDataColumnsDelegate(sender, args);
			}
		}

		private void ScanSymbolAdded(long scanId, object[] values, short[] columns)
		{
			ScanSymbolAddedInternal(scanId, values, columns, false);
		}

		/// <summary>
		/// Drops events after closing and for unchecked lists. While paused, the event is queued
		/// under the queue's lock. Passing ignorePaused true skips that queue so stored events can
		/// be delivered directly.
		/// </summary>
		private void ScanSymbolAddedInternal(long scanId, object[] values, short[] columns, bool ignorePaused)
		{
			if (m_closing)
				return;

			if (!m_checkedLists.ContainsKey(scanId))
				return;

			if (!ignorePaused && m_paused)
			{
				lock (m_serverEventsQueue)
				{
					m_serverEventsQueue.Enqueue(new SymbolAddedEventData(scanId, values, columns));
				}
				return;
			}
			if (InvokeRequired)
			{
				object[] oParams = new object[3];
				oParams[0] = scanId;
				oParams[1] = values;
				oParams[2] = columns;
				BeginInvoke(m_delScanSymbolAdded, oParams);
			}
			else
			{
				ScanSymbolAddedDelegate(scanId, values, columns);
			}
		}

		private void ScanSymbolRemoved(long scanId, string symbol, DateTime tradeTime)
		{
			ScanSymbolRemovedInternal(scanId, symbol, tradeTime, false);
		}

		/// <summary>
		/// Same flow as ScanSymbolAddedInternal, for a symbol that left the scan.
		/// </summary>
		private void ScanSymbolRemovedInternal(long scanId, string symbol, DateTime tradeTime, bool ignorePaused)
		{
			if (m_closing)
				return;

			if (!m_checkedLists.ContainsKey(scanId))
				return;

			if (!ignorePaused && m_paused)
			{
				lock (m_serverEventsQueue)
				{
					m_serverEventsQueue.Enqueue(new SymbolRemovedEventData(scanId, symbol, tradeTime));
				}
				return;
			}

			if (InvokeRequired)
			{
				object[] oParams = new object[3];
				oParams[0] = scanId;
				oParams[1] = symbol;
				oParams[2] = tradeTime;
				BeginInvoke(m_delScanSymbolRemoved, oParams);
			}
			else
			{
				ScanSymbolRemovedDelegate(scanId, symbol, tradeTime);
			}
		}

        public void DataFieldsChanged(List<SymbolDataFieldUpdates> updates)
        {
            DataFieldsChangedInternal(updates, false);
        }

        /// <summary>
        /// Same pause and marshal flow as the symbol events, but with no per-list filter, since one
        /// update batch is not tied to a single list id.
        /// </summary>
        public void DataFieldsChangedInternal(List<SymbolDataFieldUpdates> updates, bool ignorePaused)
        {
            if (m_closing)
                return;

            if (!ignorePaused && m_paused)
            {
                lock (m_serverEventsQueue)
                {
                    m_serverEventsQueue.Enqueue(new DataFieldsChangedEventData(updates));
                }
                return;
            }

            if (InvokeRequired)
            {
                object[] oParams = new object[1];

                oParams[0] = updates;

                BeginInvoke(m_delDataFieldsChanged, oParams);
            }
            else
            {
                DataFieldsChangedDelegate(updates);
            }
        }

		/// <summary>
		/// Marshals the disconnect notice to the UI thread, where dialogs can be shown.
		/// </summary>
		private void UserDisconnected(string reason, bool manualReconnect, bool forceUpgrade)
		{
			if (InvokeRequired)
			{
				object[] oParams = new object[3];
				oParams[0] = reason;
				oParams[1] = manualReconnect;
				oParams[2] = forceUpgrade;
				BeginInvoke(m_delUserDisconnected, oParams);
			}
			else
			{
				UserDisconnectedDelegate(reason, manualReconnect, forceUpgrade);
			}
		}

		private void UserDisconnectedDelegate(string reason, bool manualReconnect, bool forceUpgrade)
		{
			//	Notify the user about the disconnect
			DialogResult result;
			// A forced upgrade only informs the user and counts as No. Manual reconnect asks the
			// user. Otherwise it counts as Yes with no prompt.
			if (forceUpgrade)
			{
				MessageBox.Show(modLocalize.TL("You have been disconnected from the server:\r\n" + reason), modLocalize.TL("User Disconnected"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				result = DialogResult.No;
			}
			else if (manualReconnect)
				result = MessageBox.Show(modLocalize.TL("You have been disconnected from the server:\r\n" + reason + "\r\nWould you like to re-connect?"), modLocalize.TL("User Disconnected"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
			else
				result = DialogResult.Yes;

			ProcessMajor = modLocalize.TL("Disconnected: " + reason);

			m_connected = false;
			SetUIConnectionStatus(false);

			// Declining disconnects fully and sets m_manualReconnect. A later Yes reconnects only
			// when that flag was set by an earlier decline.
			if (result != DialogResult.Yes)
			{
				DisconnectLanraFen( true );
				m_manualReconnect = true;
			}
			else if (m_manualReconnect)
			{
				ReconnectToServer();
			}
		}

		private void ScanProgressDelegate(object sender, ScanProgressEventArgs args)
		{
			if (m_closing)
				return;

			// New symbols are added before the bar moves. args.Progress is a fraction, so 0.42
			// shows as 42.
			AddSymbolsToGrid(args.ListId, args.Symbols);
			Progress.Value = (int)(args.Progress * 100f);
			// The status bar is refreshed at once so progress shows during a long scan.
			statusBar.Refresh();
		}

		private void RefreshDataColumnsDelegate(object sender, ScanProgressEventArgs args)
		{
			if (m_closing)
				return;

			// Updates rows already in the grid instead of adding them, then moves the bar the same
			// way.
			RefreshGridSymbols(args.ListId, args.Symbols);
			Progress.Value = (int)(args.Progress * 100f);
			statusBar.Refresh();
		}

		#endregion
    }
}
