using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace NDS
{
   /// <summary>
   /// Result returned by service calls; Succeeded is false and Exception null until set otherwise.
   /// </summary>
   [DataContract]
   public class NDSResult
   {
      #region Public Variables

      //
      // Succeeded
      //
      // True if the operation succeeded, False otherwise.
      //
      [DataMember]
      public bool Succeeded;

      //
      // Exception
      //
      // Reference to the FaultException object if the operation failed.
      //
      [DataMember]
      public FaultException Exception;

      #endregion

      #region Construction

      //
      // NDSResult
      //
      // Default constructor. Basic initialization.
      //
      public NDSResult()
      {
         try
         {
            Succeeded = false;
            Exception = null;
         }
         catch (Exception e)
         {
            EldeLin.modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
         }
      }

      //
      // NDSResult
      //
      // Constructor given success and exception details.
      //
      public NDSResult(bool bSucceeded, FaultException oException)
      {
         try
         {
            Succeeded = bSucceeded;
            Exception = oException;
         }
         catch (Exception e)
         {
            EldeLin.modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
         }
      }
      #endregion
   }
}
