using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;
using EldeLin;

namespace LanraFen
{
    /// <summary>
    /// Data contract describing one chart pattern the client may request, with its id, name, term
    /// usage, minimum strength and child sub-patterns.
    /// </summary>
    [DataContractAttribute()]
    public class PatternInfo
    {
        #region Public Instance Fields

        /// <summary>
        /// Gets or sets the name of the pattern.
        /// </summary>
        /// <returns>
        /// The name of the pattern as a string.
        /// </returns>
        [DataMemberAttribute()]
        public string Name;


        /// <summary>
        /// Gets or sets the numeric ID of the pattern.
        /// </summary>
        /// <returns>
        /// The pattern's numeric identification.
        /// </returns>
        [DataMemberAttribute()]
        public short Id;


        /// <summary>
        /// Gets or sets if the pattern is time-period specific.
        /// </summary>
        /// <returns>
        /// True if uses term (period); otherwise, false.
        /// </returns>
        [DataMemberAttribute()]
        public bool UseTerm;


        /// <summary>
        /// Gets or sets the minimum power necessary for pattern to register.
        /// </summary>
        /// <returns>
        /// The minimum strength as a value from the enuPatternPower enumeration.
        /// </returns>
        [DataMemberAttribute()]
        public enuPatternPower MinStrength;


        /// <summary>
        /// Gets or sets the children patterns to this pattern.
        /// </summary>
        /// <returns>
        /// A list of children patterns of type SubPatternInfo.
        /// </returns>
        [DataMemberAttribute()]
        public List<SubPatternInfo> SubPatterns;

        #endregion

        /// <summary>
        /// SubPatterns always starts as an empty list, so callers can add children without a null
        /// check. A null name is stored as given.
        /// </summary>
        public PatternInfo(string name, short id, bool useTerm,
                         enuPatternPower minStrength)
        {
            // The assignments themselves do not throw; any exception is logged through modOTError
            // rather than rethrown, so construction never fails to the caller.
            try
            {
                this.Name = name;
                this.Id = id;
                this.UseTerm = useTerm;
                this.MinStrength = minStrength;
                this.SubPatterns = new List<SubPatternInfo>();
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
            }
        }
    }
}
