using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace LanraFen
{
    /// <summary>
    /// Result of a scan list request: the total symbol count plus per-list starting counts and
    /// per-criterion counts.
    /// </summary>
    [DataContractAttribute()]
    public class ScanListResult : ScanResult
    {
        #region Public Types

        /// <summary>
        /// Gets or sets the total number of symbols in the list.
        /// </summary>
        /// <returns>
        /// The number of symbols in the list.
        /// </returns>
        [DataMemberAttribute()]
        public long SymbolsCount;


        /// <summary>
        /// Gets and sets the starting counts for the requested lists.
        /// </summary>
        /// <returns>
        /// A dictionary where the list id is the key and the count is the value.
        /// </returns>
        [DataMemberAttribute()]
        public Dictionary<long, int> StartListCounts;


        /// <summary>
        /// Gets or sets the counts for the criteria of the requested lists.
        /// </summary>
        /// <returns>
        /// A list of criteria counts.
        /// </returns>
        [DataMemberAttribute()]
        public List<int> CriteriaCounts;

        #endregion


        /// <summary>
        /// The dictionary and the list are not created here and stay null unless the sender fills
        /// them. SymbolsCount and the inherited ListId default to zero.
        /// </summary>
        public ScanListResult() { }
    }
}
