// Stand-in for the data vendor's stream and history servers that the Nanexx client connects to. It
// serves a folder of files on a TCP port of this machine, in the line protocol of this stand-in's
// client (NanexxClient in Nanexx.cs); run it with Server/NanexxServer.exe <folder> <port>.
//   users.txt            "user password" a line: the accounts; no file or no line refuses the logon
//   SYMBOL.ticks.csv     "HH:mm:ss,T,price,size,totalvolume" or "HH:mm:ss,Q,bid,bidsize,ask,asksize": streamed in order once
//                        interest is set
//   SYMBOL.daily.csv     "yyyy-MM-dd,open,high,low,close,volume": daily bars, weeks and months are made from them
//   SYMBOL.minute.csv    "yyyy-MM-dd HH:mm,open,high,low,close,volume": 1-minute bars, longer minute bars are made from them
// A symbol's '/' is '_' in its file names. Times are the server's (exchange) time.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

public sealed class NanexxServer
{
	private readonly string msFolder;
	private readonly TcpListener moListener;
	private int mnNextId;

	public NanexxServer(string sFolder, int nPort)
	{
		msFolder = sFolder;
		moListener = new TcpListener(IPAddress.Loopback, nPort);
	}

	/// <summary>The port listened on (the one given, or the one picked for 0).</summary>
	public int Port { get { return ((IPEndPoint)moListener.LocalEndpoint).Port; } }

	public void Start()
	{
		moListener.Start();
		new Thread(Accept) { IsBackground = true }.Start();
	}

	public void Stop() { moListener.Stop(); }

	private void Accept()
	{
		try
		{
			while (true)
			{
				TcpClient oClient = moListener.AcceptTcpClient();
				new Thread(() => Serve(oClient)) { IsBackground = true }.Start();
			}
		}
		catch (SocketException) { }
		catch (ObjectDisposedException) { }
	}

	private void Serve(TcpClient oClient)
	{
		bool bLoggedOn = false;
		try
		{
			using (oClient)
			using (StreamReader oIn = new StreamReader(oClient.GetStream(), Encoding.UTF8))
			using (StreamWriter oOut = new StreamWriter(oClient.GetStream(), new UTF8Encoding(false)) { AutoFlush = true, NewLine = "\n" })
			{
				string sLine;
				while ((sLine = oIn.ReadLine()) != null)
				{
					string[] asPart = sLine.Split('\t');
					if (asPart[0] == "LOGON")
					{
						string sAnswer = Logon(asPart[1], asPart[2]);
						bLoggedOn = sAnswer == "NEXX_NXX_READY";
						oOut.WriteLine("ADMIN\t" + sAnswer);
					}
					else if (!bLoggedOn)
						oOut.WriteLine("ADMIN\tNEXX_NXX_BADLOGIN");
					else if (asPart[0] == "INTEREST")
						Interest(oOut, asPart[1]);
					else if (asPart[0] == "KILL")
						oOut.WriteLine("INTERESTDEL\t" + asPart[1]);
					else if (asPart[0] == "BARS")
						Bars(oOut, asPart);
				}
			}
		}
		catch (IOException) { }
		catch (ObjectDisposedException) { }
	}

	private string Logon(string sUser, string sPassword)
	{
		string sUsers = Path.Combine(msFolder, "users.txt");
		if (File.Exists(sUsers))
		{
			foreach (string sLine in File.ReadAllLines(sUsers))
			{
				string[] asPart = sLine.Trim().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
				if (asPart.Length == 2 && string.Compare(asPart[0], sUser, true) == 0)
					return asPart[1] == sPassword ? "NEXX_NXX_READY" : "NEXX_NXX_BADLOGIN";
			}
		}
		return "NEXX_NXX_BADUSER";
	}

	private string DataFile(string sSymbol, string sKind)
	{
		return Path.Combine(msFolder, sSymbol.Replace('/', '_') + "." + sKind + ".csv");
	}

	private void Interest(StreamWriter oOut, string sSymbol)
	{
		string sFile = DataFile(sSymbol, "ticks");
		if (!File.Exists(sFile))
		{
			oOut.WriteLine("INTERESTSETERROR\t" + sSymbol);
			return;
		}
		int nId = Interlocked.Increment(ref mnNextId);
		oOut.WriteLine("INTERESTSET\t{0}\t{1}", nId, sSymbol);
		double dPrevLast = 0;
		foreach (string sLine in File.ReadAllLines(sFile))
		{
			string[] a = sLine.Split(',');
			if (a.Length < 4) continue;
			if (a[1] == "T")
			{
				double dPrice = Number(a[2]);
				oOut.WriteLine("TRADE\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}", nId, sSymbol, a[0], a[2], a[3], a.Length > 4 ? a[4] : "0",
					(dPrevLast == 0 ? 0 : dPrice - dPrevLast).ToString(CultureInfo.InvariantCulture));
			}
			else if (a[1] == "Q" && a.Length >= 6)
				oOut.WriteLine("QUOTE\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}", nId, sSymbol, a[0], a[2], a[3], a[4], a[5]);
		}
	}

	private struct Bar
	{
		public DateTime Date;
		public double Open, High, Low, Close, Volume;
	}

	/// <summary>
	/// BARS id symbol period numbars start stop stophhmm: with a start date the bars from it to the stop date; otherwise
	/// the last numbars up to the stop date (and time). Bars go out oldest first, with the symbol's previous close
	/// and 52-week range from its daily file.
	/// </summary>
	private void Bars(StreamWriter oOut, string[] asPart)
	{
		string sId = asPart[1], sSymbol = asPart[2], sPeriod = asPart[3];
		int nNumBars = int.Parse(asPart[4]);
		DateTime dStart = asPart[5].Length > 0 ? DateTime.ParseExact(asPart[5], "yyyy-MM-dd", CultureInfo.InvariantCulture) : DateTime.MinValue;
		DateTime dStop = asPart[6].Length > 0 ? DateTime.ParseExact(asPart[6], "yyyy-MM-dd", CultureInfo.InvariantCulture) : DateTime.MinValue;
		TimeSpan tStop = asPart.Length > 7 && asPart[7].Length > 0 ? TimeSpan.ParseExact(asPart[7], "hh\\:mm", CultureInfo.InvariantCulture) : TimeSpan.Zero;
		bool bMinutes = sPeriod != "D" && sPeriod != "W" && sPeriod != "M";

		List<Bar> listDaily = Read(DataFile(sSymbol, "daily"), "yyyy-MM-dd");
		List<Bar> listBars = bMinutes ? Read(DataFile(sSymbol, "minute"), "yyyy-MM-dd HH:mm") : listDaily;
		if (listBars == null)
		{
			oOut.WriteLine("BARERROR\t{0}\t{1}\tNEXX_BD_SYMBOLERROR", sId, sSymbol);
			return;
		}
		if (sPeriod == "W" || sPeriod == "M")
			listBars = Group(listBars, b => sPeriod == "W" ? b.Date.AddDays(-(int)b.Date.DayOfWeek) : new DateTime(b.Date.Year, b.Date.Month, 1));
		else if (bMinutes && sPeriod != "1")
		{
			int nMinutes = int.Parse(sPeriod);
			listBars = Group(listBars, b => b.Date.Date.AddMinutes((int)(b.Date.TimeOfDay.TotalMinutes - 1) / nMinutes * nMinutes + nMinutes));
		}
		DateTime dLast = dStop == DateTime.MinValue ? DateTime.MaxValue : bMinutes && tStop != TimeSpan.Zero ? dStop.Add(tStop) : dStop.AddDays(1).AddTicks(-1);
		List<Bar> listOut = listBars.FindAll(b => b.Date >= dStart && b.Date <= dLast);
		if (dStart == DateTime.MinValue && nNumBars > 0 && listOut.Count > nNumBars)
			listOut.RemoveRange(0, listOut.Count - nNumBars);

		double dPrevClose = 0, dLow52 = 0, dHigh52 = 0;
		if (listDaily != null && listDaily.Count > 0)
		{
			Bar oLast = listDaily[listDaily.Count - 1];
			dPrevClose = listDaily.Count > 1 ? listDaily[listDaily.Count - 2].Close : 0;
			dLow52 = double.MaxValue;
			foreach (Bar b in listDaily.FindAll(b => b.Date > oLast.Date.AddDays(-364)))
			{
				dLow52 = Math.Min(dLow52, b.Low);
				dHigh52 = Math.Max(dHigh52, b.High);
			}
		}
		StringBuilder sb = new StringBuilder();
		sb.AppendFormat(CultureInfo.InvariantCulture, "BARDATA\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\n", sId, sSymbol, sPeriod, listOut.Count, dPrevClose, dLow52, dHigh52);
		foreach (Bar b in listOut)
			sb.AppendFormat(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm}\t{1}\t{2}\t{3}\t{4}\t{5}\n", b.Date, b.Open, b.High, b.Low, b.Close, b.Volume);
		oOut.Write(sb.ToString());
	}

	private static List<Bar> Read(string sFile, string sFormat)
	{
		if (!File.Exists(sFile)) return null;
		List<Bar> listBars = new List<Bar>();
		foreach (string sLine in File.ReadAllLines(sFile))
		{
			string[] a = sLine.Split(',');
			DateTime dDate;
			if (a.Length < 6 || !DateTime.TryParseExact(a[0].Trim(), sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dDate)) continue;
			listBars.Add(new Bar { Date = dDate, Open = Number(a[1]), High = Number(a[2]), Low = Number(a[3]), Close = Number(a[4]), Volume = Number(a[5]) });
		}
		listBars.Sort((x, y) => x.Date.CompareTo(y.Date));
		return listBars;
	}

	/// <summary>Bars of the same key (week start, month start, end of the minute bar) made into one, dated by the key.</summary>
	private static List<Bar> Group(List<Bar> listBars, Func<Bar, DateTime> fKey)
	{
		List<Bar> listOut = new List<Bar>();
		foreach (Bar b in listBars)
		{
			DateTime dKey = fKey(b);
			if (listOut.Count > 0 && listOut[listOut.Count - 1].Date == dKey)
			{
				Bar o = listOut[listOut.Count - 1];
				o.High = Math.Max(o.High, b.High);
				o.Low = Math.Min(o.Low, b.Low);
				o.Close = b.Close;
				o.Volume += b.Volume;
				listOut[listOut.Count - 1] = o;
			}
			else
				listOut.Add(new Bar { Date = dKey, Open = b.Open, High = b.High, Low = b.Low, Close = b.Close, Volume = b.Volume });
		}
		return listOut;
	}

	private static double Number(string s) { return double.Parse(s.Trim(), CultureInfo.InvariantCulture); }
}
