/*
 * Reads a server's connection settings from the "DalrizaRT" ini section or from a
 * StringDictionary, using the same key scheme for both. Main servers are read from prefix+1,
 * prefix+2 and so on, backups from prefix+"Bak"+n, delayed servers from the delayed prefix+n, and
 * flags and ports from prefix+"Model2", prefix+"LocalPort" and prefix+"StackSize". One of the two
 * loaders must run before the public fields are read, since the collections are created only
 * there. Both loaders are virtual so a subclass can load more keys after calling the base.
 */
using System;
using System.Collections.Specialized;

namespace OmniDataRT
{
	/// <summary>
	/// Connection settings from the DalrizaRT ini section or from a dictionary, with key names
	/// built from the prefixes.
	/// </summary>
	class ServerSettings
	{
		private string msPrefix;
		private string msDelayedPrefix;
		private int 	mnDefaultLocalPort;
		private int 	mnDefaultRemotePort;
		private int 	mnDefaultStackSize;

		public StringCollection MainServers;
		public StringCollection BackupServers;
		public StringCollection DelayedServers;
		public bool				Model2;
		public int				LocalPort;
		public int            	StackSize;					// StackSize in BYTES.
		
		/// <summary>
		/// Only stores the prefixes and defaults; nothing is loaded until a Load method is called.
		/// </summary>
		public ServerSettings (string sPrefix, string sDelayedPrefix, int nDefaultRemotePort, int nDefaultLocalPort, int nDefaultStackSize)
		{
			mnDefaultLocalPort  = nDefaultLocalPort;
			mnDefaultRemotePort = nDefaultRemotePort;
			mnDefaultStackSize  = nDefaultStackSize;
			
			msPrefix            = sPrefix;
			msDelayedPrefix		= sDelayedPrefix;
		}
		
		/// <summary>
		/// Missing Model2 defaults to false, and missing LocalPort or StackSize fall back to the
		/// constructor defaults.
		/// </summary>
		public virtual void LoadFromIniFile (string sIniFile)
		{
			int    i;
			string sItem;
			string sValue;
		
			sItem          = msPrefix + "Model2";
			Model2         = OSUtility.CIni.LoadStringBooleanFromIni (sIniFile, "DalrizaRT", sItem, false);

			MainServers = new StringCollection ();
			
			// Counting starts at 1 and stops at the first missing or empty key, so a gap ends the
			// list: with keys X1, X2 and X4, only two servers load.
			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msPrefix + i.ToString();
				sValue   = OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "");
			
				if (sValue.Length == 0) break;
			
				MainServers.Add (sValue);
			}

			// At least one main server is required; the message names the last key tried, which is
			// prefix+"1" when none were found.
			if (MainServers.Count == 0) throw new System.ApplicationException (string.Format ("Server settings not found ({0}).", sItem));
			
			// Backup and delayed lists are optional and may end up empty.
			BackupServers = new StringCollection ();

			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msPrefix + "Bak" + i.ToString();
				sValue   = OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "");
			
				if (sValue.Length == 0) break;
			
				BackupServers.Add (sValue);
			}
			
			DelayedServers = new StringCollection ();
			
			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msDelayedPrefix + i.ToString();
				sValue   = OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, "");

				if (sValue.Length == 0) break;

				DelayedServers.Add (sValue);
			}
			
			
			sItem     = msPrefix + "LocalPort";
			sValue    = OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, mnDefaultLocalPort.ToString ());
			// Int32.Parse throws on a non-numeric value, and that exception is not caught here.
			LocalPort = Int32.Parse(sValue);
			
			sItem     = msPrefix + "StackSize";
			// The default here is the stack size given to the constructor.
			sValue    = OSUtility.CIni.LoadStringFromIni(sIniFile, "DalrizaRT", sItem, mnDefaultStackSize.ToString ());
			StackSize = Int32.Parse (sValue);
		}
		
		/// <summary>
		/// Applies the same key scheme and defaults as LoadFromIniFile; StringDictionary matches
		/// keys without regard to case.
		/// </summary>
		public virtual void LoadFromCollection (System.Collections.Specialized.StringDictionary settings)
		{
			int    i;
			string sItem;
			string sValue;
		
			sItem  = msPrefix + "Model2";
			Model2 = GetBooleanValue(settings, sItem, false);
			
			MainServers = new StringCollection ();
			
			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msPrefix + i.ToString();
				sValue   = GetStringValue(settings, sItem, "");
			
				if (sValue.Length == 0) break;
			
				MainServers.Add (sValue);
			}

			if (MainServers.Count == 0) throw new System.ApplicationException (string.Format ("Server settings not found ({0}).", sItem));
			
			BackupServers = new StringCollection ();

			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msPrefix + "Bak" + i.ToString();
				sValue   = GetStringValue(settings, sItem, "");
			
				if (sValue.Length == 0) break;
			
				BackupServers.Add (sValue);
			}
			
			DelayedServers = new StringCollection ();
			
			for (i=1; i<int.MaxValue; ++i) {
				sItem    = msDelayedPrefix + i.ToString();
				sValue   = GetStringValue(settings, sItem, "");

				if (sValue.Length == 0) break;

				DelayedServers.Add (sValue);
			}
			
			
			sItem     = msPrefix + "LocalPort";
			LocalPort = GetIntValue(settings, sItem, mnDefaultLocalPort);
			
			sItem     = msPrefix + "StackSize";
			StackSize = GetIntValue(settings, sItem, mnDefaultStackSize);
		}
		
		/// <summary>
		/// A key that is present gives true only when its value is "True" in any case; any other
		/// present value gives false, not the default.
		/// </summary>
		protected bool GetBooleanValue (StringDictionary settings, string sItem, bool bDefault)
		{
			if (!settings.ContainsKey(sItem)) return bDefault;
			
			return (0 == string.Compare (settings[sItem], bool.TrueString, true));
    	}
		
		/// <summary>
		/// int.Parse throws when a present value is not a valid integer.
		/// </summary>
		protected int GetIntValue (StringDictionary settings, string sItem, int nDefault)
		{
			if (!settings.ContainsKey(sItem)) return nDefault;
			
			return int.Parse (settings[sItem]);
    	}

        protected string GetStringValue(StringDictionary settings, string sItem, string sDefault)
        {
            if (!settings.ContainsKey(sItem)) return sDefault;

            return settings[sItem];
        }
	}
}
