using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace LanraFen
{
    /// <summary>
    /// Captures the data returned from the connection to LanraFen.
    /// </summary>
    [DataContractAttribute()]
    public class LoginResult : ScanResult

    {
        #region Public Instance Fields

        /// <summary>
        /// Gets or sets the current version of LanraFen server.
        /// </summary>
        /// <returns>
        /// Returns the current version of LanraFen server.
        /// </returns>
        [DataMemberAttribute()]
        public string ServerVersion;


        /// <summary>
        /// Gets or sets the client's Customer Number.
        /// </summary>
        /// <returns>
        /// The client's Customer Number.
        /// </returns>
        [DataMemberAttribute()]
        public int CustNum;


        /// <summary>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </summary>
        /// <returns>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </returns>
        [DataMemberAttribute()]
        public short MinListUpdateInterval;


        /// <summary>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </summary>
        /// <returns>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </returns>
        [DataMemberAttribute()]
        public short MaxSimultaneousLists;


        /// <summary>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </summary>
        /// <returns>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </returns>
        [DataMemberAttribute()]
        public string Entitlements;


        /// <summary>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </summary>
        /// <returns>
        /// DO NOT USE. NOT YET IMPLEMENTED!
        /// </returns>
        [DataMemberAttribute()]
        public string Reserved;


        /// <summary>
        /// Lists the DataColumns the client can use.
        /// </summary>
        /// <returns>
        /// Description of DataColumns the client can manipulate.
        /// </returns>
        [DataMemberAttribute()]
        public List<ScanDataColumn> DataColumns;


        /// <summary>
        /// Lists the patterns that the client can use.
        /// </summary>
        /// <returns>
        /// List of enabled patterns using ID and Name.
        /// </returns>
        [DataMemberAttribute()]
        public List<PatternInfo> EnabledPatterns;

        #endregion


        /// <summary>
        /// Parameterless constructor leaves every field at its default: ServerVersion,
        /// Entitlements, Reserved, DataColumns and EnabledPatterns are null, CustNum and the shorts
        /// are zero. Succeeded starts false and Exception null through the base ScanResult
        /// constructor. Callers reading DataColumns or EnabledPatterns on a result built here must
        /// check for null before enumerating, because nothing in this class creates the lists.
        /// </summary>
        public LoginResult() { }
    }
}
