/*
 * Adds three stream options to the base settings and loads them after the base keys, so a missing
 * main server throws before they are read. These keys use fixed names rather than the prefix, with
 * defaults true, false and 6.
 */
using System;
using System.Collections.Specialized;

namespace OmniDataRT
{
	class StreamServerSettings : ServerSettings
	{
		public bool ForceBidAsk;
		public bool ResetBidAsk;
		public int BadTickLevel;
		
		public StreamServerSettings (string sPrefix, string sDelayedPrefix, int nDefaultRemotePort, int nDefaultLocalPort, int nDefaultStackSize) : base (sPrefix, sDelayedPrefix, nDefaultRemotePort, nDefaultLocalPort, nDefaultStackSize)
		{
		}
		
		public override void LoadFromIniFile (string sIniFile)
		{
			base.LoadFromIniFile (sIniFile);
			
			ForceBidAsk  = OSUtility.CIni.LoadStringBooleanFromIni(sIniFile, "DalrizaRT", "SSBidAsk", true);
			ResetBidAsk  = OSUtility.CIni.LoadStringBooleanFromIni(sIniFile, "DalrizaRT", "SSResetBidAsk", false);
			// A non-numeric SSBadTickLevel makes Int32.Parse throw, and that exception is not
			// caught here.
			BadTickLevel = Int32.Parse( OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", "SSBadTickLevel", "6"));
		}

		public override void LoadFromCollection (System.Collections.Specialized.StringDictionary settings)
		{
			base.LoadFromCollection (settings);
			
			ForceBidAsk  = GetBooleanValue(settings, "SSBidAsk", true);
			ResetBidAsk  = GetBooleanValue(settings, "SSResetBidAsk", false);
			BadTickLevel = GetIntValue(settings, "SSBadTickLevel", 6);
		}
	}
}
