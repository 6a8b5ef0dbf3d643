// Stand-in for the Nanexx (NeXX core) client API: the wrapper over the vendor's native stream
// client (NEXX_SClient_*) and bar-data client (NEXX_BDClient_*) that 088_OmniDataRT calls. The
// native library and the vendor's stream/history servers are not part of the suite. This holds
// the types and calls the code uses. Start opens a TCP connection to the address and port given to
// SetParms (CONNECTIONESTABLISH, or CONNECTIONERROR when nothing listens there) and logs on; the
// server stand-in (NanexxServer.cs) answers logon, interest and bar requests from its files in this
// stand-in's own line protocol, not the vendor's.
using System;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

public static class NanexxTypes
{
	public enum errorCodeInit { NEXX_NXX_NOERROR = 0, NEXX_MEMORYERROR = 1, NEXX_SOCKETERROR = 2 }

	public enum mainMsg { NEXX_NXX_ADMIN = 0, NEXX_NXX_STREAM = 1, NEXX_NXX_BARDATA = 2 }

	public enum subMsgAdmin
	{
		NEXX_NXX_CONNECTIONESTABLISH, NEXX_NXX_READY, NEXX_NXX_CONNECTIONERROR, NEXX_NXX_DISCONNECT,
		NEXX_NXX_SLAVERETRYCONNECTION, NEXX_NXX_SLAVERECONNECT, NEXX_NXX_ACCOUNTEXPIRED, NEXX_NXX_BADLOGIN,
		NEXX_NXX_BADUSER, NEXX_NXX_DUPUSERNOTALLOWED, NEXX_NXX_BADPRODUCTID, NEXX_NXX_INITSPIN,
		NEXX_NXX_CORESTART, NEXX_NXX_CORESTOP, NEXX_NXX_MIDNIGHTROLL, NEXX_NXX_CRCERROR, NEXX_NXX_DATALENERROR,
		NEXX_NXX_DROPPACKETERROR, NEXX_NXX_DROPREQUESTOUTERROR, NEXX_NXX_DROPREQUESTINERROR, NEXX_NXX_SERVERFULL,
		NEXX_NXX_STACKFULL, NEXX_NXX_FORMATERROR, NEXX_NXX_INTERESTERROR, NEXX_NXX_SLAVEMEMORYFAIL
	}

	[Flags]
	public enum priceFlags : byte
	{
		NEXX_PFLAG_SETOPEN = 1, NEXX_PFLAG_SETHIGH = 2, NEXX_PFLAG_SETLOW = 4, NEXX_PFLAG_SETTLEMENT = 8,
		NEXX_PFLAG_EXGINSERT = 16, NEXX_PFLAG_EXGCANCEL = 32
	}

	public enum qteQuoteFlags : byte { NEXX_SSQUOTE_BIDSIDEONLY = 1, NEXX_SSQUOTE_ASKSIDEONLY = 2, NEXX_SSQUOTE_BOTHSIDES = 3 }

	[Flags]
	public enum conditionFlags : byte { NEXX_TFLAG_NOLAST = 1 }

	public enum volumeType : byte { NEXX_VTYPE_TOTALVOL = 1, NEXX_VTYPE_TOTALVOLx100 = 2 }

	public enum enuTradeCondition : byte { enuRegular = 0 }

	public enum enuExchanges : byte
	{
		enuInvalid = 0, enuCME, enuCME_EMini, enuCBOT, enuCBOT_EMini, enuNYMEX, enuNYMEX_EMini
	}

	public delegate int NanexxCallback(mainMsg nMainMsg, int nSubMsg, uint nSymbolId,
		[MarshalAs(UnmanagedType.LPStr)] string sSymbol, int nSymCount, IntPtr pData, byte bDocId);

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_SType_SymTimeStruct
	{
		public byte Hour, Min, Sec;
		public ushort MSec;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_SType_Trade
	{
		public NEXX_SType_SymTimeStruct Header;
		public double Price, Last, Netchange;
		public uint Size;
		public ulong TotalVolume;
		public priceFlags PriceFlags;
		public conditionFlags ConditionFlags;
		public volumeType VolumeType;
		public enuTradeCondition TradeCondition;
		public byte BATECode;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_SType_Quote
	{
		public NEXX_SType_SymTimeStruct Header;
		public double Bid, Ask;
		public uint Bidsize, Asksize;
		public qteQuoteFlags QuoteFlags;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_SType_BBOQuote
	{
		public NEXX_SType_SymTimeStruct Header;
		public double Bid, Ask;
		public uint Bidsize, Asksize;
		public byte BBOFlags;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_NXXType_SmallDate
	{
		public ushort Year;
		public byte Month, Day;
		public NEXX_NXXType_SmallDate(ushort nYear, byte nMonth, byte nDay) { Year = nYear; Month = nMonth; Day = nDay; }
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_NXXType_LargeDate
	{
		public ushort Year;
		public byte Month, Day, Hour, Min, Sec;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct NEXX_BType_BarRecordUnmanaged
	{
		public NEXX_NXXType_SmallDate Date;
		public byte Hour, Min;
		public double Open, High, Low, Close;
		/// <summary>64-bit: the feed unboxes it as a long.</summary>
		public long Volume;
	}
}

public enum subMsgStream
{
	NEXX_SS_STREAM_QUOTE, NEXX_SS_STREAM_BBOQUOTE, NEXX_SS_STREAM_BBOFALLBACK, NEXX_SS_STREAM_TRADE,
	NEXX_SS_INTERESTSET, NEXX_SS_INTERESTSETINC, NEXX_SS_INTERESTSETERROR, NEXX_SS_INTERESTSETLIMITERROR,
	NEXX_SS_INTERESTDEL, NEXX_SS_INTERESTDELDEC, NEXX_SS_INTERESTDELERROR, NEXX_SS_SYMRESET,
	NEXX_SS_SIMSYMLIMITERROR, NEXX_SS_MEMERROR_INSTACKREALLOC, NEXX_SS_MEMERROR_OUTSTACKREALLOC,
	NEXX_SS_MEMERROR_SYMALLOC, NEXX_SS_MEMERROR_SYMREALLOC
}

public enum subMsgHistory
{
	NEXX_BD_BARDATAINFO, NEXX_BD_MINUTETICK, NEXX_BD_MEMORYALLOCATIONERROR, NEXX_BD_NOVALIDMONTHLYSTART,
	NEXX_BD_NOVALIDWEEKLYSTART, NEXX_BD_INVALIDSTOPTIME, NEXX_BD_INVALIDSTARTTIME, NEXX_BD_NOTIMESPECIFIED,
	NEXX_BD_INVALIDDATESEQUENCE, NEXX_BD_SYMBOLERROR, NEXX_BD_BARDATALIMITERROR
}

[StructLayout(LayoutKind.Sequential)]
public struct NEXX_BType_BarDataHeader
{
	[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
	public string Symbol;
	public uint RequestFlags;
	public int UserData1;
	[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 8)]
	public string MinutePeriod;
	public uint NumBarsRequested;
	public uint NumBars;
	public NanexxTypes.NEXX_NXXType_SmallDate StartDate, StopDate;
	public byte StartHour, StartMin, StopHour, StopMin;
}

[StructLayout(LayoutKind.Sequential)]
public struct NEXX_BType_CompInfo
{
	public byte Exchange;
	public double PrevClose, Low52, High52;
}

[StructLayout(LayoutKind.Sequential)]
public struct NEXX_BType_BarData
{
	public NEXX_BType_BarDataHeader Header;
	public NEXX_BType_CompInfo CompInfo;
	public IntPtr Data;
}

/// <summary>
/// One client (stream or bar data): settings, callback and the TCP connection to the server at the address and port
/// given to SetParms (NanexxServer.cs). Start connects and logs on; the server's lines come back through the callback
/// as the vendor's messages, with their data in unmanaged memory as the native client hands it over.
/// </summary>
internal sealed class NanexxClient
{
	private string msAddress, msUser, msPassword, msProduct;
	private int mnPort;
	private NanexxTypes.NanexxCallback moCallback;
	private TcpClient moTcp;
	private StreamWriter moOut;
	private readonly object moSendLock = new object();

	public NanexxTypes.errorCodeInit Init(int nStackSize, int nTimeout)
	{
		return nStackSize > 0 ? NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR : NanexxTypes.errorCodeInit.NEXX_MEMORYERROR;
	}

	public void SetParms(string sAddress, int nPort, string sUser, string sPassword, string sProduct)
	{
		msAddress = sAddress; mnPort = nPort; msUser = sUser; msPassword = sPassword; msProduct = sProduct;
	}

	public void SetCallback(NanexxTypes.NanexxCallback oCallback) { moCallback = oCallback; }

	public void GetVersions(StringBuilder sServer, StringBuilder sClient, StringBuilder sLatest)
	{
		sServer.Length = 0; sClient.Length = 0; sLatest.Length = 0;
		sClient.Append("stand-in");
	}

	public NanexxTypes.errorCodeInit Start()
	{
		if (moCallback == null || string.IsNullOrEmpty(msAddress)) return NanexxTypes.errorCodeInit.NEXX_SOCKETERROR;
		new Thread(Connect) { IsBackground = true }.Start();
		return NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR;
	}

	private void Admin(NanexxTypes.subMsgAdmin nMsg)
	{
		NanexxTypes.NanexxCallback oCallback = moCallback;
		if (oCallback != null) oCallback(NanexxTypes.mainMsg.NEXX_NXX_ADMIN, (int)nMsg, 0, "", 0, IntPtr.Zero, 0);
	}

	private void Connect()
	{
		TcpClient oTcp = new TcpClient();
		try
		{
			oTcp.Connect(msAddress, mnPort);
		}
		catch (SocketException)
		{
			Admin(NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR);
			return;
		}
		moTcp = oTcp;
		moOut = new StreamWriter(oTcp.GetStream(), new UTF8Encoding(false)) { AutoFlush = true, NewLine = "\n" };
		Admin(NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONESTABLISH);
		Send("LOGON", msUser, msPassword, msProduct);
		try
		{
			StreamReader oIn = new StreamReader(oTcp.GetStream(), Encoding.UTF8);
			string sLine;
			while ((sLine = oIn.ReadLine()) != null)
				Dispatch(sLine.Split('\t'), oIn);
		}
		catch (IOException) { }
		catch (ObjectDisposedException) { }
		// The server closed the connection (not Stop, which clears moTcp first).
		if (moTcp == oTcp)
		{
			moTcp = null;
			Admin(NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT);
		}
	}

	/// <summary>A request line to the server; False when not connected.</summary>
	public bool Send(params string[] asPart)
	{
		lock (moSendLock)
		{
			if (moTcp == null) return false;
			try
			{
				moOut.WriteLine(string.Join("\t", asPart));
				return true;
			}
			catch (IOException) { return false; }
			catch (ObjectDisposedException) { return false; }
		}
	}

	private void Dispatch(string[] a, StreamReader oIn)
	{
		NanexxTypes.NanexxCallback oCallback = moCallback;
		if (oCallback == null) return;
		switch (a[0])
		{
			case "ADMIN":
				Admin((NanexxTypes.subMsgAdmin)Enum.Parse(typeof(NanexxTypes.subMsgAdmin), a[1]));
				break;
			case "INTERESTSET":
				oCallback(NanexxTypes.mainMsg.NEXX_NXX_STREAM, (int)subMsgStream.NEXX_SS_INTERESTSET, uint.Parse(a[1]), a[2], 1, IntPtr.Zero, 0);
				break;
			case "INTERESTSETERROR":
				oCallback(NanexxTypes.mainMsg.NEXX_NXX_STREAM, (int)subMsgStream.NEXX_SS_INTERESTSETERROR, 0, a[1], 0, IntPtr.Zero, 0);
				break;
			case "INTERESTDEL":
				oCallback(NanexxTypes.mainMsg.NEXX_NXX_STREAM, (int)subMsgStream.NEXX_SS_INTERESTDEL, 0, a[1], 0, IntPtr.Zero, 0);
				break;
			case "TRADE":
				NanexxTypes.NEXX_SType_Trade tTrade = new NanexxTypes.NEXX_SType_Trade
				{
					Header = Time(a[3]), Price = Number(a[4]), Last = Number(a[4]), Size = uint.Parse(a[5]), TotalVolume = ulong.Parse(a[6]),
					Netchange = Number(a[7]), VolumeType = NanexxTypes.volumeType.NEXX_VTYPE_TOTALVOL
				};
				Deliver(oCallback, subMsgStream.NEXX_SS_STREAM_TRADE, a, tTrade);
				break;
			case "QUOTE":
				NanexxTypes.NEXX_SType_Quote tQuote = new NanexxTypes.NEXX_SType_Quote
				{
					Header = Time(a[3]), Bid = Number(a[4]), Bidsize = uint.Parse(a[5]), Ask = Number(a[6]), Asksize = uint.Parse(a[7]),
					QuoteFlags = NanexxTypes.qteQuoteFlags.NEXX_SSQUOTE_BOTHSIDES
				};
				Deliver(oCallback, subMsgStream.NEXX_SS_STREAM_QUOTE, a, tQuote);
				break;
			case "BARDATA":
				int nBars = int.Parse(a[4]);
				string[] asBars = new string[nBars];
				for (int n = 0; n < nBars; n++) asBars[n] = oIn.ReadLine();
				IntPtr pData = BarData(a, asBars);
				oCallback(NanexxTypes.mainMsg.NEXX_NXX_BARDATA, (int)subMsgHistory.NEXX_BD_BARDATAINFO, 0, a[2], nBars, pData, 0);
				break;
			case "BARERROR":
				oCallback(NanexxTypes.mainMsg.NEXX_NXX_BARDATA, (int)Enum.Parse(typeof(subMsgHistory), a[3]), 0, a[2], 0, IntPtr.Zero, 0);
				break;
		}
	}

	private static void Deliver<T>(NanexxTypes.NanexxCallback oCallback, subMsgStream nMsg, string[] a, T tData)
	{
		IntPtr pData = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(T)));
		try
		{
			Marshal.StructureToPtr(tData, pData, false);
			oCallback(NanexxTypes.mainMsg.NEXX_NXX_STREAM, (int)nMsg, uint.Parse(a[1]), a[2], 1, pData, 0);
		}
		finally
		{
			Marshal.FreeHGlobal(pData);
		}
	}

	/// <summary>The bar data block: header, the symbol's figures and the records, freed by DeleteBarData.</summary>
	private static IntPtr BarData(string[] a, string[] asBars)
	{
		int nSize = Marshal.SizeOf(typeof(NanexxTypes.NEXX_BType_BarRecordUnmanaged));
		NEXX_BType_BarData tData = new NEXX_BType_BarData();
		tData.Header.Symbol = a[2];
		tData.Header.UserData1 = int.Parse(a[1]);
		tData.Header.MinutePeriod = a[3];
		tData.Header.NumBars = (uint)asBars.Length;
		tData.CompInfo.PrevClose = Number(a[5]);
		tData.CompInfo.Low52 = Number(a[6]);
		tData.CompInfo.High52 = Number(a[7]);
		tData.Data = asBars.Length == 0 ? IntPtr.Zero : Marshal.AllocHGlobal(nSize * asBars.Length);
		for (int n = 0; n < asBars.Length; n++)
		{
			string[] b = asBars[n].Split('\t');
			DateTime dDate = DateTime.ParseExact(b[0], "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture);
			NanexxTypes.NEXX_BType_BarRecordUnmanaged tBar = new NanexxTypes.NEXX_BType_BarRecordUnmanaged
			{
				Date = new NanexxTypes.NEXX_NXXType_SmallDate((ushort)dDate.Year, (byte)dDate.Month, (byte)dDate.Day),
				Hour = (byte)dDate.Hour, Min = (byte)dDate.Minute,
				Open = Number(b[1]), High = Number(b[2]), Low = Number(b[3]), Close = Number(b[4]), Volume = (long)Number(b[5])
			};
			Marshal.StructureToPtr(tBar, new IntPtr(tData.Data.ToInt64() + (long)n * nSize), false);
		}
		IntPtr pData = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(NEXX_BType_BarData)));
		Marshal.StructureToPtr(tData, pData, false);
		return pData;
	}

	public static void DeleteBarData(IntPtr pData)
	{
		if (pData == IntPtr.Zero) return;
		NEXX_BType_BarData tData = (NEXX_BType_BarData)Marshal.PtrToStructure(pData, typeof(NEXX_BType_BarData));
		if (tData.Data != IntPtr.Zero) Marshal.FreeHGlobal(tData.Data);
		Marshal.DestroyStructure(pData, typeof(NEXX_BType_BarData));
		Marshal.FreeHGlobal(pData);
	}

	private static NanexxTypes.NEXX_SType_SymTimeStruct Time(string sTime)
	{
		TimeSpan t = TimeSpan.ParseExact(sTime, "hh\\:mm\\:ss", CultureInfo.InvariantCulture);
		return new NanexxTypes.NEXX_SType_SymTimeStruct { Hour = (byte)t.Hours, Min = (byte)t.Minutes, Sec = (byte)t.Seconds };
	}

	private static double Number(string s) { return double.Parse(s, CultureInfo.InvariantCulture); }

	public void Stop()
	{
		TcpClient oTcp = moTcp;
		moTcp = null;
		if (oTcp == null) return;
		oTcp.Close();
		Admin(NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT);
	}

	public void ShutDown() { Stop(); moCallback = null; }
}

public static class NanexxStream
{
	private static readonly NanexxClient moClient = new NanexxClient();

	public static NanexxTypes.errorCodeInit NEXX_SClient_Init(int nStackSize, int nTimeout) { return moClient.Init(nStackSize, nTimeout); }
	public static void NEXX_SClient_SetParms(string sAddress, int nPort, string sUser, string sPassword, string sProduct) { moClient.SetParms(sAddress, nPort, sUser, sPassword, sProduct); }
	public static void NEXX_SClient_SetCallback(NanexxTypes.NanexxCallback oCallback) { moClient.SetCallback(oCallback); }
	public static void NEXX_SClient_SetGlobalListenFlag(int nFlag) { }
	public static void NEXX_SClient_GetVersions(StringBuilder sServer, StringBuilder sClient, StringBuilder sLatest) { moClient.GetVersions(sServer, sClient, sLatest); }
	public static NanexxTypes.errorCodeInit NEXX_SClient_Start() { return moClient.Start(); }
	public static void NEXX_SClient_Stop() { moClient.Stop(); }
	public static void NEXX_SClient_ShutDown() { moClient.ShutDown(); }
	/// <summary>0 when the request went to the server; its answer comes through the callback.</summary>
	public static int NEXX_SClient_SetInterest(string sSymbol, byte nInterest, int nFlags) { return moClient.Send("INTEREST", sSymbol) ? 0 : 1; }
	public static int NEXX_SClient_KillInterest(string sSymbol, int nFlags) { return moClient.Send("KILL", sSymbol) ? 0 : 1; }
	public static void NEXX_SClient_ExtractQuote(IntPtr pData, ref NanexxTypes.NEXX_SType_Quote tQuote) { tQuote = (NanexxTypes.NEXX_SType_Quote)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_Quote)); }
	public static void NEXX_SClient_ExtractBBOQuote(IntPtr pData, ref NanexxTypes.NEXX_SType_BBOQuote tQuote) { tQuote = (NanexxTypes.NEXX_SType_BBOQuote)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_BBOQuote)); }
	public static void NEXX_SClient_ExtractTrade(IntPtr pData, ref NanexxTypes.NEXX_SType_Trade tTrade) { tTrade = (NanexxTypes.NEXX_SType_Trade)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_Trade)); }
}

public static class NanexxHistory
{
	private static readonly NanexxClient moClient = new NanexxClient();

	public static NanexxTypes.errorCodeInit NEXX_BDClient_Init(int nStackSize, int nTimeout) { return moClient.Init(nStackSize, nTimeout); }
	public static void NEXX_BDClient_SetParms(string sAddress, int nPort, string sUser, string sPassword, string sProduct) { moClient.SetParms(sAddress, nPort, sUser, sPassword, sProduct); }
	public static void NEXX_BDClient_SetCallback(NanexxTypes.NanexxCallback oCallback) { moClient.SetCallback(oCallback); }
	public static void NEXX_BDClient_GetVersions(StringBuilder sServer, StringBuilder sClient, StringBuilder sLatest) { moClient.GetVersions(sServer, sClient, sLatest); }
	public static NanexxTypes.errorCodeInit NEXX_BDClient_Start() { return moClient.Start(); }
	public static void NEXX_BDClient_Stop() { moClient.Stop(); }
	public static void NEXX_BDClient_ShutDown() { moClient.ShutDown(); }
	/// <summary>0 when the request went to the server; the bars (or the error) come through the callback.</summary>
	public static int NEXX_BDClient_GetBarData(ref NEXX_BType_BarDataHeader oHeader, int nRequestId, int nFlags)
	{
		string sStart = oHeader.StartDate.Year == 0 ? "" : string.Format("{0:0000}-{1:00}-{2:00}", oHeader.StartDate.Year, oHeader.StartDate.Month, oHeader.StartDate.Day);
		string sStop = oHeader.StopDate.Year == 0 ? "" : string.Format("{0:0000}-{1:00}-{2:00}", oHeader.StopDate.Year, oHeader.StopDate.Month, oHeader.StopDate.Day);
		string sStopTime = oHeader.StopHour == 0 && oHeader.StopMin == 0 ? "" : string.Format("{0:00}:{1:00}", oHeader.StopHour, oHeader.StopMin);
		return moClient.Send("BARS", oHeader.UserData1.ToString(), oHeader.Symbol, oHeader.MinutePeriod.Trim(), oHeader.NumBarsRequested.ToString(),
			sStart, sStop, sStopTime) ? 0 : 1;
	}
	public static void NEXX_BDClient_DeleteBarData(IntPtr pData) { NanexxClient.DeleteBarData(pData); }
}
