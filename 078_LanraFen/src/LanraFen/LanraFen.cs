/*
 * Holds shared scan types: field descriptions, per-symbol field updates marked for data-contract
 * serialization, scan progress arguments, two exceptions, protocol version constants and a sound
 * helper.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Diagnostics;
using System.Runtime.Serialization;
using EldeLin;
using OSUtility;
using LanraFen.Data;
using System.Data;
namespace LanraFen
{
    // types of scan datafields
    public class ScanDataField
    {
        public ScanDataField(Type type, string name, short id, object value)
        {
            Type = type;
            Name = name;
            Id = id;
            Value = value;
        }
        public Type Type { get; set; }
        public string Name { get; set; }
        public short Id { get; set; }
        public object Value { get; set; }
    }
    [DataContract]
    public class DataFieldUpdate
    {
        [DataMember] public short Id;
        [DataMember] public object Value;
        public DataFieldUpdate(short id, object value)
        {
            Id = id;
            Value = value;
        }
    }
    [DataContract]
    public class SymbolDataFieldUpdates
    {
        [DataMember] public string Symbol;
        [DataMember] public List<DataFieldUpdate> FieldUpdates;

        /// <summary>
        /// capacity only presizes the list, and a negative value makes the List constructor throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        public SymbolDataFieldUpdates(string symbol, int capacity)
        {
            Symbol = symbol;
            FieldUpdates = new List<DataFieldUpdate>(capacity);
        }
    }
    public class ScanProgressEventArgs : EventArgs, IDisposable
    {
        public long ListId;
        public DataTable Symbols;
        public float Progress;

        public void Dispose() { }
    }
    public class ForcedUpgradeException : ApplicationException
    {
        public ForcedUpgradeException(string message) : base(message) {}
    }
    /// <summary>
    /// Derives from the WCF FaultException type so that it can be reported to a service client as a
    /// fault.
    /// </summary>
    public class MaximumScansReachedException : System.ServiceModel.FaultException
    {
        public MaximumScansReachedException(string message) : base(message) {}
    }
    public static class ProtocolInfo
    {
        /// <summary>
        /// Versions compare component by component, so Version3 (2011.1.3) orders after Version2
        /// (2011.1.1) even though both share a year.
        /// </summary>
        public static Version Version1 = new Version(2010, 1, 1);
        public static Version Version2 = new Version(2011, 1, 1);
        public static Version Version3 = new Version(2011, 1, 3);
        public static Version Version4 = new Version(2021, 1, 1);
        public static Version Version5 = new Version(2021, 1, 2);

        /// <summary>
        /// Points to Version5, the highest of the listed versions.
        /// </summary>
        public static Version CurrentVersion = Version5;
    }

    public static class SoundUtils
    {
        /// <summary>
        /// SoundPlayer.Play loads the file if needed and plays it on another thread, so this
        /// returns without waiting for the sound to finish. A missing or invalid file raises an
        /// exception that is logged instead of thrown.
        /// </summary>
        public static void PlaySound(string fileName)
        {
            try
            {
                System.Media.SoundPlayer s = new System.Media.SoundPlayer();

                s.SoundLocation = fileName;
                s.Play();
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
            }
        }
    }
}
