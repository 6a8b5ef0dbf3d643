using System;
using System.Runtime.Serialization;
using System.ServiceModel;
using EldeLin;

namespace LanraFen
{
    /// <summary>
    /// Base data contract for server replies: a success flag, an optional FaultException from the
    /// server, and the list id.
    /// </summary>
    [DataContractAttribute()]
    public class ScanResult
    {
        #region Public Instance Fields

        /// <summary>
        /// Gets or sets whether the server returned results or not.
        /// </summary>
        /// <returns>
        /// True if results were returned, otherwise false.
        /// </returns>
        [DataMemberAttribute()]
        public bool Succeeded;


        /// <summary>
        /// Gets or sets exception returned by server.
        /// </summary>
        /// <returns>
        /// FaultException with exception information.
        /// </returns>
        [DataMemberAttribute()]
        public FaultException Exception;


        /// <summary>
        /// Gets or sets the numeric ID of the list.
        /// </summary>
        /// <returns>
        /// The unique ID that identifies the list.
        /// </returns>
        [DataMemberAttribute()]
        public long ListId;

        #endregion


        /// <summary>
        /// Defaults to a failed reply with no exception. ListId is not set and stays zero.
        /// </summary>
        public ScanResult()
        {
            try
            {
                this.Succeeded = false;
                this.Exception = null;
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, ex.GetHashCode(), ex.Message,
                                    ex.StackTrace, true);
            }
        }


        /// <summary>
        /// Both values are stored as given. Nothing enforces that a failed reply carries an
        /// exception or that a successful one has none.
        /// </summary>
        public ScanResult(bool bSucceeded, FaultException oException)
        {
            try
            {
                this.Succeeded = bSucceeded;
                this.Exception = oException;
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, ex.GetHashCode(), ex.Message,
                                    ex.StackTrace, true);
            }
        }
    }
}
