using System;
using System.Runtime.Serialization;
using System.Threading;
using OSUtility;

namespace LanraFen
{
    /// <summary>
    /// Wraps a request of type T as an IAsyncResult. Completion is signalled once through a
    /// ManualResetEvent, and the callback is invoked separately, so a caller must call both
    /// SignalCompletion and InvokeCallback.
    /// </summary>
    [DataContractAttribute()]
    public class ScanAsyncResult<T> : IAsyncResult
    {
        #region Private Types

        /// <summary>
        /// Data of this request.
        /// </summary>
        private T moData;


        /// <summary>
        /// State of this asynchronous request.
        /// </summary>
        private object moState;


        /// <summary>
        /// Callback for when a request is conducted asynchronously.
        /// </summary>
        private AsyncCallback moCallback;


        /// <summary>
        /// Gets a value that indicates whether the asynchronous operation
        /// completed.
        /// </summary>
        private bool mbCompleted;


        /// <summary>
        /// Handle for waiting until asynchronous process is complete.
        /// </summary>
        private ManualResetEvent moWaitHandle;


        /// <summary>
        /// Object for locking down object so it can only have the value once.
        /// </summary>
        private CNSLock moSyncLock = null;

        #endregion


        /// <summary>
        /// Creates a result wrapper for supporting asynchronous functionality
        /// for the request of type T.
        /// </summary>
        /// <param name="oData">Data for the asynchronous request.</param>
        /// <param name="oState">State of the asynchronous request.</param>
        /// <param name="oCallback">Callback to invoke when asynchronous
        /// request completes.</param>
        public ScanAsyncResult(T oData, object oState, AsyncCallback oCallback)
        {
            try
            {
                this.moData = oData;
                this.moState = oState;
                this.moCallback = oCallback;

                // The lock guards mbCompleted and the wait handle. If creating or taking it
                // throws, the catch only logs, and moSyncLock or moWaitHandle may stay null, so
                // later property reads would fail.
                this.moSyncLock = new CNSLock("", "NSAsyncResult", 10000);

                this.moSyncLock.AcquireWriterLock();
                try
                {
                    // The event starts unsignalled. Being manual-reset, once Set it stays
                    // signalled, so every thread waiting on AsyncWaitHandle for the same
                    // completion wakes, including later waiters.
                    this.moWaitHandle = new ManualResetEvent(false);
                    this.mbCompleted = false;
                }
                finally
                {
                    moSyncLock.ReleaseWriterLock();
                }
            }
            catch (Exception ex)
            {
                EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message,
                                           ex.StackTrace, true);
            }
        }


        /// <summary>
        /// Returns the state provided to the current asynchronous request.
        /// </summary>
        /// <returns>
        /// An object that was provided to the current asynchronous request.
        /// </returns>
        [DataMemberAttribute()]
        public object AsyncState
        {
            get
            {
                return this.moState;
            }
        }


        /// <summary>
        /// Returns a handle of the asynchronous request.
        /// </summary>
        /// <returns>
        /// The handle of the asynchronous request.
        /// </returns>
        [DataMemberAttribute()]
        public WaitHandle AsyncWaitHandle
        {
            get
            {
                // A reader lock allows concurrent reads of the handle while SignalCompletion holds
                // the writer lock.
                moSyncLock.AcquireReaderLock();
                try
                {
                    return this.moWaitHandle;
                }
                finally
                {
                    moSyncLock.ReleaseReaderLock();
                }
            }
        }


        /// <summary>
        /// Gets the value that indicates whether the request is completed.
        /// </summary>
        /// <returns>
        /// True if the request completed, false if not.
        /// </returns>
        public bool IsCompleted
        {
            get
            {
                moSyncLock.AcquireReaderLock();
                try
                {
                    return this.mbCompleted;
                }
                finally
                {
                    moSyncLock.ReleaseReaderLock();
                }
            }
        }


        /// <summary>
        /// Gets or sets value indicating whether this request completed
        /// synchronously.
        /// </summary>
        /// <returns>True if this request completed synchronously; otherwise
        /// false.</returns>
        public bool CompletedSynchronously { get; set; }

        
        /// <summary>
        /// Gets the data for the current asynchronous request.
        /// </summary>
        /// <returns>
        /// The data object for the request.
        /// </returns>
        [DataMemberAttribute()]
        public T Data
        {
            get
            {
                return moData;
            }
        }


        /// <summary>
        /// Force the completion of the asynchronous result by setting the
        /// complete property and signalling the wait handle so waiting
        /// clients can continue processing.
        /// </summary>
        public void SignalCompletion()
        {
            try
            {
                // The flag and the Set happen under one writer lock, so a reader never sees
                // IsCompleted true before the handle is signalled. Calling this twice just sets
                // the event again.
                moSyncLock.AcquireWriterLock();
                try
                {
                    this.mbCompleted = true;
                    this.moWaitHandle.Set();
                }
                finally
                {
                    moSyncLock.ReleaseWriterLock();
                }
            }
            catch (Exception ex)
            {
                EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message,
                                           ex.StackTrace, true);
            }
        }


        /// <summary>
        /// Invoke the callback which will call our handler code for
        /// the business object's asynchronous methods.
        /// </summary>
        public void InvokeCallback()
        {
            try
            {
                // A null callback is allowed and simply skipped. Exceptions thrown by the callback
                // are logged here and never reach the caller.
                if (moCallback != null)
                {
                    moCallback(this);
                }
            }
            catch (Exception ex)
            {
                EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message,
                                           ex.StackTrace, true);
            }
        }
    }
}
