// Stand-in for the Nanexx (NeXX core) client API: the wrapper over the vendor's native stream
// client (NEXX_SClient_*) and bar-data client (NEXX_BDClient_*) that 088_OmniDataRT calls. The
// native library and the vendor's stream/history servers are not part of the suite. This holds
// the types and calls the code uses. Start opens a TCP connection to the address and port given to
// SetParms and reports the outcome through the callback (CONNECTIONESTABLISH, or CONNECTIONERROR
// when nothing listens there); the vendor's own wire protocol (logon, interest, bar data) is not
// spoken, so interest and bar requests are refused with a non-zero code.
using System;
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
		public uint Volume;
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

/// <summary>One client (stream or bar data): settings, callback and the TCP connection.</summary>
internal sealed class NanexxClient
{
	private string msAddress;
	private int mnPort;
	private NanexxTypes.NanexxCallback moCallback;
	private TcpClient moTcp;

	public NanexxTypes.errorCodeInit Init(int nStackSize, int nTimeout)
	{
		return nStackSize > 0 ? NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR : NanexxTypes.errorCodeInit.NEXX_MEMORYERROR;
	}

	public void SetParms(string sAddress, int nPort) { msAddress = sAddress; mnPort = nPort; }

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

	private void Connect()
	{
		NanexxTypes.subMsgAdmin nMsg;
		try
		{
			moTcp = new TcpClient();
			moTcp.Connect(msAddress, mnPort);
			nMsg = NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONESTABLISH;
		}
		catch (SocketException)
		{
			nMsg = NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR;
		}
		NanexxTypes.NanexxCallback oCallback = moCallback;
		if (oCallback != null) oCallback(NanexxTypes.mainMsg.NEXX_NXX_ADMIN, (int)nMsg, 0, "", 0, IntPtr.Zero, 0);
	}

	public void Stop()
	{
		TcpClient oTcp = moTcp;
		moTcp = null;
		if (oTcp == null) return;
		oTcp.Close();
		NanexxTypes.NanexxCallback oCallback = moCallback;
		if (oCallback != null)
			oCallback(NanexxTypes.mainMsg.NEXX_NXX_ADMIN, (int)NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT, 0, "", 0, IntPtr.Zero, 0);
	}

	public void ShutDown() { Stop(); moCallback = null; }
}

public static class NanexxStream
{
	private static readonly NanexxClient moClient = new NanexxClient();

	public static NanexxTypes.errorCodeInit NEXX_SClient_Init(int nStackSize, int nTimeout) { return moClient.Init(nStackSize, nTimeout); }
	public static void NEXX_SClient_SetParms(string sAddress, int nPort, string sUser, string sPassword, string sProduct) { moClient.SetParms(sAddress, nPort); }
	public static void NEXX_SClient_SetCallback(NanexxTypes.NanexxCallback oCallback) { moClient.SetCallback(oCallback); }
	public static void NEXX_SClient_SetGlobalListenFlag(int nFlag) { }
	public static void NEXX_SClient_GetVersions(StringBuilder sServer, StringBuilder sClient, StringBuilder sLatest) { moClient.GetVersions(sServer, sClient, sLatest); }
	public static NanexxTypes.errorCodeInit NEXX_SClient_Start() { return moClient.Start(); }
	public static void NEXX_SClient_Stop() { moClient.Stop(); }
	public static void NEXX_SClient_ShutDown() { moClient.ShutDown(); }
	/// <summary>Refused (1): the vendor's interest protocol is not spoken.</summary>
	public static int NEXX_SClient_SetInterest(string sSymbol, byte nInterest, int nFlags) { return 1; }
	public static int NEXX_SClient_KillInterest(string sSymbol, int nFlags) { return 1; }
	public static void NEXX_SClient_ExtractQuote(IntPtr pData, ref NanexxTypes.NEXX_SType_Quote tQuote) { tQuote = (NanexxTypes.NEXX_SType_Quote)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_Quote)); }
	public static void NEXX_SClient_ExtractBBOQuote(IntPtr pData, ref NanexxTypes.NEXX_SType_BBOQuote tQuote) { tQuote = (NanexxTypes.NEXX_SType_BBOQuote)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_BBOQuote)); }
	public static void NEXX_SClient_ExtractTrade(IntPtr pData, ref NanexxTypes.NEXX_SType_Trade tTrade) { tTrade = (NanexxTypes.NEXX_SType_Trade)Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_SType_Trade)); }
}

public static class NanexxHistory
{
	private static readonly NanexxClient moClient = new NanexxClient();

	public static NanexxTypes.errorCodeInit NEXX_BDClient_Init(int nStackSize, int nTimeout) { return moClient.Init(nStackSize, nTimeout); }
	public static void NEXX_BDClient_SetParms(string sAddress, int nPort, string sUser, string sPassword, string sProduct) { moClient.SetParms(sAddress, nPort); }
	public static void NEXX_BDClient_SetCallback(NanexxTypes.NanexxCallback oCallback) { moClient.SetCallback(oCallback); }
	public static void NEXX_BDClient_GetVersions(StringBuilder sServer, StringBuilder sClient, StringBuilder sLatest) { moClient.GetVersions(sServer, sClient, sLatest); }
	public static NanexxTypes.errorCodeInit NEXX_BDClient_Start() { return moClient.Start(); }
	public static void NEXX_BDClient_Stop() { moClient.Stop(); }
	public static void NEXX_BDClient_ShutDown() { moClient.ShutDown(); }
	/// <summary>Refused (1): the vendor's bar-data protocol is not spoken.</summary>
	public static int NEXX_BDClient_GetBarData(ref NEXX_BType_BarDataHeader oHeader, int nRequestId, int nFlags) { return 1; }
	public static void NEXX_BDClient_DeleteBarData(IntPtr pData) { }
}
