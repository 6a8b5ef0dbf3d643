/*
 * Keeps pending commands keyed by Command.Key and polls them once a second on a thread-pool timer.
 * On each pass a command whose Execute returns true is dropped; one that returns false and has
 * outlived its timeout is cancelled, dropped and reported through CommandTimeout. Callers can also
 * complete or cancel a command by key, cancel everything, or block until the queue drains.
 * Initialize must run before any other member, because the dictionary it creates is the lock
 * object used everywhere else; Terminate stops the timer and then cancels whatever is still
 * queued.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using LanraFen;
using EldeLin;
using Timer = System.Threading.Timer;

namespace CommandProcessing
{
    // Command Queue that holds commands to be processed with time delay
    #region CommandQueue
    class CommandQueue
    {
        private Timer m_checkCommandsTimer = null; // Timer check queue
        private SortedDictionary<object, Command> m_commandsQueue = null;
        /// <summary>
        /// Snapshot buffer for the timer. Its length of 1000 is also the queue's capacity limit
        /// checked in QueueCommand.
        /// </summary>
        private Command[] m_commandsArray;
        /// <summary>
        /// 0 while no timer pass is running and non-zero while one is, so overlapping ticks are
        /// skipped instead of run concurrently.
        /// </summary>
        private long m_inTimer = 0;
        /// <summary>
        /// Set by Terminate so that WaitComplete stops waiting.
        /// </summary>
        private bool m_closing;

        public delegate void CommandTimeoutDelegate(Command command);
        public event CommandTimeoutDelegate CommandTimeout;

        public delegate void CommandCanceledDelegate(Command command);
        public event CommandCanceledDelegate CommandCanceled;

        public void Initialize()
        {
            // Create the list
            m_commandsQueue = new SortedDictionary<object, CommandProcessing.Command>();
            // Due time 0 runs the first check at once, then every 1000 ms on a pool thread;
            // CommandTimeout handlers are therefore raised off the UI thread.
            m_checkCommandsTimer = new Timer(CheckCommandsTimer, null, 0, 1000);
            m_commandsArray = new Command[1000];
        }

        public void Terminate()
        {
            // Set before the timer is disposed, so that a WaitComplete loop on another thread ends
            // instead of waiting out its timeout.
            m_closing = true;

            if (m_checkCommandsTimer != null)
            {
                CommandProcessing.CommandQueue.DisposeTimer("CheckCommandsTimer", m_checkCommandsTimer);
                m_checkCommandsTimer = null;
            }

            CancelAllCommands();
        }

        public int Count
        {
            get
            {
                lock (m_commandsQueue)
                {
                    return m_commandsQueue.Count;
                }
            }
        }

        public Command Command(int index)
        {
            lock (m_commandsQueue)
            {
                // Builds a fresh array in key order on every call, so looping over all indexes
                // copies the values once per index; an out-of-range index throws.
                return m_commandsQueue.Values.ToArray()[index];
            }
        }

        /// <summary>
        /// Polls every millisecond and pumps Windows messages in between so a UI-thread caller
        /// stays responsive. It returns once the queue is empty, throws ApplicationException once
        /// the timeout has passed, and returns with commands still queued if Terminate sets the
        /// closing flag.
        /// </summary>
        public void WaitComplete(TimeSpan timeout)
        {
            DateTime startedAt = DateTime.Now;

            while (!m_closing)
            {
                // Wait for queue to empty
                lock (m_commandsQueue)
                {
                    if (m_commandsQueue.Count == 0)
                    {
                        return;
                    }
                }
                if (DateTime.Now.Subtract(startedAt) > timeout)
                {
                    // Time is up
                    throw new ApplicationException("Command Processing Timeout");
                }
                Thread.Sleep(1);
                Application.DoEvents();
            }
        }

        public void QueueCommand(Command command)
        {
            lock (m_commandsQueue)
            {
                // With 1000 commands queued, the 1001st is rejected here rather than overflowing
                // the snapshot buffer during CopyTo.
                if (m_commandsQueue.Count >= m_commandsArray.Length)
                    throw new ApplicationException("Too many commands in the queue.");

                // Starts the timeout window at queue time; ClientCommand.Execute restamps it when
                // the command runs.
                command.StartedAt = DateTime.Now;
                m_commandsQueue.Add(command.Key, command);
            }
        }

        public void CancelCommand(object commandKey)
        {
            lock (m_commandsQueue)
            {
                Command command;
                if (m_commandsQueue.TryGetValue(commandKey, out command))
                {
                    // The command is flagged and removed, and the event is raised while the lock
                    // is still held, so handlers run inside it.
                    command.Cancel();

                    m_commandsQueue.Remove(commandKey);

                    if (CommandCanceled != null)
                    {
                        CommandCanceled(command);
                    }
                }
            }
        }

        /// <summary>
        /// Removes without cancelling and without raising any event, and returns null if the key is
        /// not queued, for example after the command has already timed out.
        /// </summary>
        public Command CompleteCommand(object commandKey)
        {
            Command command = null;
            lock (m_commandsQueue)
            {
                if (m_commandsQueue.TryGetValue(commandKey, out command))
                {
                    m_commandsQueue.Remove(commandKey);
                }
            }
            return command;
        }

        public void CancelAllCommands()
        {
            lock (m_commandsQueue)
            {
                // Every queued command is cancelled and reported one by one before the dictionary
                // is cleared in a single step.
                foreach (Command command in m_commandsQueue.Values)
                {
                    command.Cancel();

                    if (CommandCanceled != null)
                    {
                        CommandCanceled(command);
                    }
                }
                m_commandsQueue.Clear();
            }
        }

        public void CheckCommandsTimer(object stateInfo)
        {
            // Only allow one instance of timer to be running
            if (0 != Interlocked.Read(ref m_inTimer))
            {
                return;
            }

            Interlocked.Increment(ref m_inTimer);
            try
            {
                int index;

                lock (m_commandsQueue)
                {
                    // Check if the queue is empty
                    if (m_commandsQueue.Count == 0)
                    {
                        return;
                    }

                    // Copies the values in key order into the buffer so that the Execute calls
                    // below run without holding the dictionary lock. Slots at or beyond the count
                    // keep stale entries from earlier passes, so the loop reads only up to the
                    // count.
                    m_commandsQueue.Values.CopyTo(m_commandsArray, 0);

                    index = m_commandsQueue.Count;
                }

                lock (m_commandsArray)
                {
                    for (int i = 0; i < index; i++)
                    {
                        // Commands queued after the snapshot wait for the next pass; a
                        // ServerCommand returns false here and falls through to the timeout check.
                        if (m_commandsArray[i].Execute())
                        {
                            lock (m_commandsQueue)
                            {
                                m_commandsQueue.Remove(m_commandsArray[i].Key);
                            }

                            continue;
                        }

                        // Checked once per pass, so with a 5 s timeout a pending command is
                        // cancelled on the first one-second tick more than 5 s after StartedAt.
                        if (m_commandsArray[i].CheckTimeout())
                        {
                            m_commandsArray[i].Cancel();

                            // Clean up the command queue
                            lock (m_commandsQueue)
                            {
                                m_commandsQueue.Remove(m_commandsArray[i].Key);
                            }

                            if (CommandTimeout != null)
                            {
                                CommandTimeout(m_commandsArray[i]);
                            }
                        }
                    }
                }
            }
            finally
            {
                Interlocked.Decrement(ref m_inTimer);
            }
        }

        /// <summary>
        /// Dispose(WaitHandle) signals the event once any callback still running has finished. This
        /// waits up to 5000 ms for it, then traces an error and returns false; Terminate goes on to
        /// cancel the commands either way.
        /// </summary>
        internal static bool DisposeTimer(string sName, Timer timer)
        {
            AutoResetEvent timerIsStopped = new AutoResetEvent(false);

            timer.Dispose(timerIsStopped);

            // Wait until it really is stopped.
            if (!timerIsStopped.WaitOne(5000, false))
            {
                modOTError.TraceError("{0}: Dispose timer timeout.", sName);
                return false;
            }
            return true;
        }
    }
    #endregion
}
