/*
 * Defines the unit of work that CommandQueue holds: an abstract command with a name, a timeout, a
 * lookup key, a start time and a cancel flag, plus two concrete kinds. A ClientCommand runs its
 * callback as soon as it is executed and reports itself finished. A ServerCommand's Execute
 * returns false, so the queue keeps it until a caller completes or cancels it by key, or until
 * CheckTimeout reports that its time is up.
 */
using System;
using LanraFen;
using EldeLin;

namespace CommandProcessing
{
    #region Command

    #region Base Command
    abstract class Command
    {
        private string m_name; // Command name
        /// <summary>
        /// Measured from StartedAt by CheckTimeout, not from construction.
        /// </summary>
        private TimeSpan m_timeout; // Timeout

        public abstract bool Execute();

        public Command(string name, TimeSpan timeout)
        {
            m_name = name;
            m_timeout = timeout;
        }

        public string Name
        {
            get { return m_name; }
        }

        public object UserData { get; set; }

        public ScanListResult Result { get; set; }

        /// <summary>
        /// Used by CommandQueue as the SortedDictionary key, so it must be non-null, comparable by
        /// the default comparer, and distinct from every other queued command's key, or Add throws.
        /// </summary>
        public object Key { get; set; }
        public DateTime StartedAt { get; set; }
        public bool Canceled { get; set; }

        /// <summary>
        /// Returns true is the command timed out
        /// </summary>
        public bool CheckTimeout()
        {
            // Local clock, strict comparison: with a 30 s timeout and StartedAt 10:00:00, 10:00:30
            // is not yet timed out but 10:00:31 is.
            return DateTime.Now.Subtract(StartedAt) > m_timeout;
        }

        public virtual void Cancel()
        {
            Canceled = true;
        }
    }
    #endregion

    #region ClientCommand
    /// <summary>
    /// Command that executes on the client.  Lets user execute callback to invoke control methods.
    /// </summary>
    class ClientCommand : Command
    {
        public delegate void ClientCommandCallback(object args);

        private ClientCommandCallback m_callback;
        private object m_callbackArgs;

        public ClientCommand(string name, TimeSpan timeout, ClientCommandCallback callback, object callbackArgs)
            : base(name, timeout)
        {
            m_callback = callback;
            m_callbackArgs = callbackArgs;
        }

        public override bool Execute()
        {
            // Resets the cancel flag and restamps the start so a re-run command gets a fresh
            // timeout window; the callback runs synchronously on the caller's thread, and any
            // exception it throws propagates.
            Canceled = false;
            StartedAt = DateTime.Now;
            m_callback(m_callbackArgs);
            return true;
        }
    }
    #endregion

    #region ServerCommand
    /// <summary>
    /// Base class for server commands
    /// </summary>
    class ServerCommand : Command
    {
        public ServerCommand(string name, TimeSpan timeout)
            : base(name, timeout)
        {
        }

        public override void Cancel()
        {
            Canceled = true;
        }

        public override bool Execute()
        {
            // False keeps the command queued on each timer pass, leaving it to CompleteCommand,
            // CancelCommand or the timeout check to remove it.
            return false;
        }
    }
    #endregion

    #endregion
}
