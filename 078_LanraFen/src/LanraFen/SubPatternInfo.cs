using System;
using System.Runtime.Serialization;
using System.ServiceModel;
using EldeLin;

namespace LanraFen
{
    /// <summary>
    /// Data contract for a child pattern held in PatternInfo.SubPatterns, identified by name and
    /// short id.
    /// </summary>
    [DataContractAttribute()]
    public class SubPatternInfo
    {
        #region Public Instance Fields

        /// <summary>
        /// Gets or sets the name of the sub-pattern.
        /// </summary>
        /// <returns>
        /// The name of the sub-pattern as a string.
        /// </returns>
        [DataMemberAttribute()]
        public string Name;


        /// <summary>
        /// Gets or sets the numeric ID of the pattern.
        /// </summary>
        /// <returns>
        /// The sub-pattern's numeric identification.
        /// </returns>
        [DataMemberAttribute()]
        public short Id;
        #endregion

        /// <summary>
        /// Stores the values as given; null names and duplicate ids are not checked. Exceptions are
        /// logged rather than rethrown.
        /// </summary>
        public SubPatternInfo(string name, short id)
        {
            try
            {
                this.Name = name;
                this.Id = id;
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
            }
        }
    }
}
