using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace RenveDor.Tests
{
    /// <summary>
    /// Runs inside a program process that a test starts: the program's own start (Program.Main) on the main thread, and a
    /// user beside it who, once the main window has started and its grid holds rows (within the start's time,
    /// ProgramTests.StartSeconds), clicks the first row (unless the second argument is "noclick") and waits for the chart
    /// preview (up to 30 s more). What the preview then holds (symbol, scan, and each bar: date, open, high, low, close,
    /// volume) is written to the file named by the first argument, and the window is closed. The process is a small program the test compiles into the
    /// program folder (its name and version are the program's), so the program finds its files beside it as it does.
    /// </summary>
    public static class ProgramDriver
    {
        public static void Run(string[] args)
        {
            Thread user = new Thread(() => ClickFirstRowAndReadThePreview(args[0], args.Length < 2 || args[1] != "noclick"));
            user.IsBackground = true;
            user.Start();
            typeof(RenveDor.Program).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { new string[0] });
        }

        private static object Field(object form, string name)
        {
            return form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static T OnForm<T>(Form form, Func<T> work)
        {
            return (T)form.Invoke(work);
        }

        private static void ClickFirstRowAndReadThePreview(string resultFile, bool click)
        {
            StringBuilder result = new StringBuilder();
            Form form = null;
            try
            {
                DateTime end = DateTime.Now.AddSeconds(ProgramTests.StartSeconds);
                for (; form == null && DateTime.Now < end; Thread.Sleep(200))
                {
                    try
                    {
                        foreach (Form open in Application.OpenForms)
                            if (open is frmLanraFen && open.IsHandleCreated)
                                form = open;
                    }
                    catch (InvalidOperationException)
                    {
                    }
                }
                C1.Win.C1TrueDBGrid.C1TrueDBGrid grid = (C1.Win.C1TrueDBGrid.C1TrueDBGrid)Field(form, "tdbSymbols");
                LanraFen.Charting.ctlChart preview = (LanraFen.Charting.ctlChart)Field(form, "ctlChartPreview");
                // As a user, who can click only once the window's start is over (input is held until then).
                while (OnForm(form, () => grid.RowCount == 0 || (bool)Field(form, "m_initializing")) && DateTime.Now < end)
                    Thread.Sleep(200);

                // The user clicks the first row of the grid.
                if (click)
                {
                    OnForm(form, () =>
                    {
                        grid.Row = 0;
                        form.GetType().GetMethod("tdbSymbols_MouseUp", BindingFlags.NonPublic | BindingFlags.Instance)
                            .Invoke(form, new object[] { grid, new MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0) });
                        return true;
                    });
                }
                LanraFen.Data.HistoricalData data = null;
                for (DateTime wait = DateTime.Now.AddSeconds(30); DateTime.Now < wait; Thread.Sleep(200))
                {
                    data = OnForm(form, () => preview.Chart.Data);
                    if (data != null && data.NumRecs > 0)
                        break;
                }
                if (data != null)
                {
                    result.AppendLine(data.Symbol + "," + preview.Chart.ScanName);
                    for (int i = 0; i < data.NumRecs; i++)
                        result.AppendLine(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5}", data.ArrDateTime[i],
                            data.ArrOpen[i], data.ArrHigh[i], data.ArrLow[i], data.ArrClose[i], data.ArrVolume[i]));
                }
            }
            catch (Exception ex)
            {
                result.AppendLine(ex.ToString());
            }
            File.WriteAllText(resultFile, result.ToString());
            if (form != null)
                form.BeginInvoke(new MethodInvoker(form.Close));
        }
    }
}
