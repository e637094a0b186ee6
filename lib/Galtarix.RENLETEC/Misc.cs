/*
 * Holds small helpers: a table keyed by case-insensitive strings, a wrapper that releases COM
 * objects, a polling background thread and a binary client formatter provider. In
 * BackgroundWorker, OnStart resets one stop event and starts a thread running Run. OnStop sets the
 * event and joins, and Run checks that event before each DoWork call and waits on it between
 * calls.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Channels;
using System.Threading;

namespace Galtarix.RENLETEC.Strings
{
    /// <summary>A table of values under case-insensitive string keys.</summary>
    [Serializable]
    public class InsensitiveHash
    {
        /// <summary>
        /// With OrdinalIgnoreCase, "Key" and "KEY" name the same entry.
        /// </summary>
        private Hashtable m_oHash = new Hashtable(StringComparer.OrdinalIgnoreCase);

        protected Hashtable InnerHashtable
        {
            get { return m_oHash; }
        }

        protected object Get(string strKey)
        {
            // A missing key gives null, as the Hashtable indexer does.
            return m_oHash[strKey];
        }

        protected void Put(string strKey, object oValue)
        {
            // Assigning through the indexer adds the entry or overwrites an existing one, so a
            // duplicate key never throws.
            m_oHash[strKey] = oValue;
        }

        public virtual object this[string strKey]
        {
            get { return Get(strKey); }
        }

        public virtual int Count
        {
            get { return m_oHash.Count; }
        }

        public virtual void Clear()
        {
            m_oHash.Clear();
        }

        public virtual bool ContainsKey(string strKey)
        {
            return m_oHash.ContainsKey(strKey);
        }

        public virtual void Remove(string strKey)
        {
            // Removing a missing key does nothing.
            m_oHash.Remove(strKey);
        }
    }
}

namespace Galtarix.RENLETEC.Interop
{
    /// <summary>Releases a COM object at the end of a using block; a managed object or null is left alone.</summary>
    public class ComDisposer : IDisposable
    {
        private object m_oComObject;

        public ComDisposer(object oComObject)
        {
            m_oComObject = oComObject;
        }

        public void Dispose()
        {
            // ReleaseComObject throws for objects that are not COM objects, hence the check.
            if (m_oComObject != null && Marshal.IsComObject(m_oComObject))
                Marshal.ReleaseComObject(m_oComObject);
            // Cleared so that a second Dispose does nothing.
            m_oComObject = null;
        }
    }
}

namespace Galtarix.RENLETEC.Threading
{
    /// <summary>
    /// A background thread that calls DoWork again at once while it returns true, and otherwise
    /// after the interval, from OnStart until OnStop.
    /// </summary>
    public abstract class BackgroundWorker
    {
        private readonly TimeSpan m_oInterval;
        private readonly ThreadPriority m_ePriority;
        /// <summary>
        /// The event is manual-reset, so it stays set after OnStop and ends every later check and
        /// wait at once until OnStart resets it.
        /// </summary>
        private readonly ManualResetEvent m_oStop = new ManualResetEvent(false);
        private Thread m_oThread;

        protected BackgroundWorker(TimeSpan oInterval, ThreadPriority ePriority)
        {
            m_oInterval = oInterval;
            m_ePriority = ePriority;
        }

        protected abstract bool DoWork();

        protected virtual void HandleException(Exception oException)
        {
        }

        protected virtual string GetBackgroundThreadName()
        {
            return GetType().Name;
        }

        protected virtual ApartmentState GetBackgroundApartmentState()
        {
            return ApartmentState.MTA;
        }

        protected bool GetIsStopping()
        {
            // A zero timeout tests the event without blocking.
            return m_oStop.WaitOne(0);
        }

        public virtual void OnStart()
        {
            m_oStop.Reset();
            m_oThread = new Thread(Run);
            m_oThread.Name = GetBackgroundThreadName();
            m_oThread.Priority = m_ePriority;
            // A background thread does not keep the process alive.
            m_oThread.IsBackground = true;
            // The apartment state must be set before Start.
            m_oThread.SetApartmentState(GetBackgroundApartmentState());
            m_oThread.Start();
        }

        public virtual void OnStop()
        {
            m_oStop.Set();
            // Join waits for a running DoWork call to return.
            if (m_oThread != null) m_oThread.Join();
            m_oThread = null;
        }

        private void Run()
        {
            while (!GetIsStopping())
            {
                bool bMore = false;
                try
                {
                    bMore = DoWork();
                }
                catch (Exception oException)
                {
                    // A throwing DoWork counts as no more work, so the next call waits out the
                    // interval.
                    HandleException(oException);
                }
                // Waiting on the stop event instead of sleeping lets OnStop end the wait at once.
                // With a 5-second interval and DoWork returning false, the next call comes after 5
                // seconds, or never if OnStop is called first.
                if (!bMore) m_oStop.WaitOne(m_oInterval);
            }
        }
    }
}

namespace Galtarix.RENLETEC.Remoting
{
    /// <summary>The client formatter of the suite's remoting channels: binary messages.</summary>
    public class CaptureClientFormatterSinkProvider : BinaryClientFormatterSinkProvider
    {
    }
}
