/*
 * Defines small private data holders and delegate signatures nested in the main form: scan-list
 * entries, timeframe choices, payloads for symbol-added, symbol-removed and field-change events,
 * and per-symbol export rows. The classes hold public fields and contain no logic beyond their
 * constructors and ToString, so two holders of the same instance see each other's changes. The
 * delegate types fix the parameter lists for chart, error-message, progress, scan-completion and
 * count-refresh callbacks.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using LanraFen;
using EldeLin;
using System.Xml.Schema;
using OSUtility;
using RaltaTra;

namespace RenveDor
{
    public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
    {
        #region Private ClassFields

        /// <summary>
        /// ToString returns Caption, so a WinForms list control holding this item displays the
        /// caption while ListId stays attached to the same object.
        /// </summary>
        private class ScanListItem
        {
            public long ListId;
            public string Caption;
            /// <summary>
            /// Both timestamps start at DateTime.MinValue, which compares earlier than any real
            /// time, and stay there until other code assigns them, because the constructor sets
            /// neither.
            /// </summary>
            public DateTime MostRecentEntered = DateTime.MinValue;
            public DateTime LastScannedSnapshot = DateTime.MinValue;


            public ScanListItem(long listId, string caption)
            {
                this.ListId = listId;
                this.Caption = caption;               
            }

            public override string ToString()
            {
                return Caption;
            }
        }

        private class ScanListData
        {
            public long ListId;
            public string ListName;
            public bool RunOnServer;
            public DateTime LastUpdated = DateTime.MinValue;
            public DateTime MostRecentEntered = DateTime.MinValue;
            public DateTime LastScannedSnapshot = DateTime.MinValue;
            public DateTime LastScannedLocalTime = DateTime.MinValue;

            /// <summary>
            /// LastUpdated is overwritten here with DateTime.Now, in local time, so its MinValue
            /// initializer never survives construction; the other three timestamps remain at
            /// MinValue until assigned.
            /// </summary>
            public ScanListData(long listId, string listName)
            {
                LastUpdated = DateTime.Now;
                ListId = listId;
                ListName = listName;
            }
        }

        /// <summary>
        /// Pairs a filter value with a period and a display caption; ToString returns Caption for
        /// the same list-display reason as ScanListItem.
        /// </summary>
        private class TimeframeItem
        {
            public RaltaTra.enuTimeframeFilter TimeframeFilter;
            public CPeriod Timeframe;
            public string Caption;

            public TimeframeItem(RaltaTra.enuTimeframeFilter timeframeFilter, CPeriod timeframe, string caption)
            {
                this.TimeframeFilter = timeframeFilter;
                this.Timeframe = timeframe;
                this.Caption = caption;
            }

            public override string ToString()
            {
                return Caption;
            }
        }

        private class SymbolAddedEventData
        {
            public long ListId;
            public object[] Values;
            public short[] Columns;

            /// <summary>
            /// Stores the caller's array references rather than copies, so changes the caller makes
            /// to those arrays after construction show through Values and Columns.
            /// </summary>
            public SymbolAddedEventData(long listId, object[] values, short[] columns)
            {
                this.ListId = listId;
                this.Values = values;
                this.Columns = columns;
            }
        }

        private class SymbolRemovedEventData
        {
            public long ListId;
            public string Symbol;
            public DateTime TradeTime;

            public SymbolRemovedEventData(long listId, string symbol, DateTime tradeTime)
            {
                this.ListId = listId;
                this.Symbol = symbol;
                this.TradeTime = tradeTime;
            }
        }

        private class DataFieldsChangedEventData
        {
            public List<SymbolDataFieldUpdates> Updates;

            /// <summary>
            /// Keeps the passed list reference itself, and a null list is stored as is without any
            /// check.
            /// </summary>
            public DataFieldsChangedEventData(List<SymbolDataFieldUpdates> updates)
            {
                this.Updates = updates;
            }
        }

        private class SymbolExportInfo
        {
            public string Symbol;
            public string Name;
            public DateTime InAt;
            public DateTime OutAt;
            public bool Halted;

            public SymbolExportInfo(string symbol, string name, DateTime inAt, DateTime outAt, bool halted)
            {
                this.Symbol = symbol;
                this.Name = name;
                this.InAt = inAt;
                this.OutAt = outAt;
                this.Halted = halted;
            }
        }

        #endregion

        #region Private Delegates

        /// <summary>
        /// Each delegate type fixes a callback's exact parameter list and return type, and only a
        /// method that matches that signature can be wrapped by it.
        /// </summary>
        private delegate void ChartSymbolDelegate(bool local);
        private delegate void ErrorMessageDelegate(string message, string caption);
        private delegate LanraFen.Data.DataRequestInfo GetDataRequestInfoFromGridDelegate(int row, bool force);
        private delegate void ProgressDelegate(object sender, ScanProgressEventArgs args);
        private delegate void RefreshChartPageDelegate();
        private delegate void ScanCompletedDelegate(ScanListResult result);
        private delegate void ScanOperationCompletedDelegate(ScanResult result);
        private delegate void SetChartPreviewDataDelegate(bool mainChart, bool dynamicUpdate, LanraFen.Data.HistoricalData data, LanraFen.Data.DataRequestInfo info, bool refresh);
        private delegate void UpdateListsCountsDelegate();


        #endregion
    }
}
