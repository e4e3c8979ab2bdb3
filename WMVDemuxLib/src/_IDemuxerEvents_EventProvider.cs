/*
 * Adapts a COM connection-point event source to .NET add and remove accessors for three events:
 * done, scanning and doneEx. The constructor stores the object's connection-point container, and
 * the first subscription looks up the connection point and creates the helper list. Each
 * subscription gets its own sink helper, which is advised on the connection point and keeps the
 * returned cookie and the single delegate it carries. Removal unadvises the first helper holding
 * an equal delegate. When the last helper goes, the connection point is released, so the next add
 * starts over. All six accessors lock on the instance.
 */
namespace WMVDemuxLib
{

    internal sealed partial class _IDemuxerEvents_EventProvider : 
                 _IDemuxerEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Set only by the constructor; Init calls FindConnectionPoint on it.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer 
                                m_ConnectionPointContainer;
        /// <summary>
        /// One sink helper per subscription across all three events; null until the first add and
        /// again after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null doubles as the "not initialised" flag that each add accessor checks before calling
        /// Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    
        /// <summary>
        /// Resolves the connection point for the event interface whose GUID is built below and
        /// starts an empty helper list; it is reached only under the lock while m_ConnectionPoint
        /// is null.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Guid tmp = new System.Guid(new byte[] {0x7f,0x0d,0xe3,0x2a,0x9f,0xd3,0x86,0x44,0xa0,0x2f,0x89,0x82,0x8b,0xe0,0x9f,0xe1});
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out pCP);
            m_ConnectionPoint = pCP;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
    
        public void add_done(_IDemuxerEvents_doneEventHandler handler)
        {
            // Locking on the instance serializes subscription changes, so Init runs once per
            // lifetime of the connection point and the list is never changed concurrently.
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                    Init();
                // A fresh helper per handler gives each subscription its own cookie, so it can be
                // unadvised alone.
                _IDemuxerEvents_SinkHelper helper = new _IDemuxerEvents_SinkHelper();
                int cookie = 0;
    
                m_ConnectionPoint.Advise(helper, out cookie);
                // The cookie from Advise is what Unadvise later needs to detach this exact helper.
                helper.m_dwCookie = cookie;
                helper.m_doneDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    

        public void remove_done(_IDemuxerEvents_doneEventHandler handler)
        {   
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    // Count is captured before removal; the loop breaks right after RemoveAt, so
                    // the stale bound is never used to index the shrunken list.
                    int cEventSinkHelpers = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cEventSinkHelpers; i++)
                    {
                        _IDemuxerEvents_SinkHelper helper = (_IDemuxerEvents_SinkHelper)m_aEventSinkHelpers[i];

                        // Only helpers created by add_done carry this delegate; helpers for the
                        // other events leave it null and are skipped. Only the first equal
                        // delegate is removed, so a handler added twice needs two removes.
                        if (helper.m_doneDelegate != null 
                                    && helper.m_doneDelegate.Equals(handler) == true)
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            // cEventSinkHelpers was read before RemoveAt, so a value of 1 means
                            // the list is now empty. For example, with 2 helpers, removing one
                            // keeps the connection point, and removing the remaining one (count 1)
                            // releases it.
                            if (cEventSinkHelpers <= 1) 
                            {
                                // This drops the runtime's reference to the COM connection point
                                // and resets to the uninitialised state, so the next add calls
                                // Init again.
                                if (System.Runtime.InteropServices.Marshal.IsComObject(m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    	

        /// <summary>
        /// Same pattern as add_done, with the handler stored in the helper's scanning slot.
        /// </summary>
        public void add_scanning(_IDemuxerEvents_scanningEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                    Init();
                _IDemuxerEvents_SinkHelper helper = new _IDemuxerEvents_SinkHelper();
                int cookie = 0;
    
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_scanningDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    

        /// <summary>
        /// Mirrors remove_done but matches on the scanning delegate, so done and doneEx
        /// subscriptions are untouched.
        /// </summary>
        public void remove_scanning(_IDemuxerEvents_scanningEventHandler handler)
        {   
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cEventSinkHelpers = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cEventSinkHelpers; i++)
                    {
                        _IDemuxerEvents_SinkHelper helper = (_IDemuxerEvents_SinkHelper)m_aEventSinkHelpers[i];

                        if (helper.m_scanningDelegate != null 
                                    && helper.m_scanningDelegate.Equals(handler) == true)
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cEventSinkHelpers <= 1) 
                            {
                                if (System.Runtime.InteropServices.Marshal.IsComObject(m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    	

        /// <summary>
        /// Same pattern as add_done, with the handler stored in the helper's doneEx slot.
        /// </summary>
        public void add_doneEx(_IDemuxerEvents_doneExEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                    Init();
                _IDemuxerEvents_SinkHelper helper = new _IDemuxerEvents_SinkHelper();
                int cookie = 0;
    
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_doneExDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    

        /// <summary>
        /// Mirrors remove_done but matches on the doneEx delegate; the teardown rule for the last
        /// helper is shared across all three events.
        /// </summary>
        public void remove_doneEx(_IDemuxerEvents_doneExEventHandler handler)
        {   
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cEventSinkHelpers = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cEventSinkHelpers; i++)
                    {
                        _IDemuxerEvents_SinkHelper helper = (_IDemuxerEvents_SinkHelper)m_aEventSinkHelpers[i];

                        if (helper.m_doneExDelegate != null 
                                    && helper.m_doneExDelegate.Equals(handler) == true)
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

                            if (cEventSinkHelpers <= 1) 
                            {
                                if (System.Runtime.InteropServices.Marshal.IsComObject(m_ConnectionPoint)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    
    	
        /// <summary>
        /// The cast happens here, so an object that doesn't implement IConnectionPointContainer
        /// fails at construction; no connection point is looked up until the first add.
        /// </summary>
        public _IDemuxerEvents_EventProvider (object container)
        {
            m_ConnectionPointContainer = (
                System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }
  
        public void Dispose()
        {
            // This runs the class's Finalize logic directly, then tells the GC not to run the
            // finalizer again for this instance.
            Finalize();   
            System.GC.SuppressFinalize(this);
        }
    }
}
