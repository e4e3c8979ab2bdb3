/*
 * Routes the three events of _IDemuxerEvents_Event to the provider's add_ and remove_ methods, and
 * on Finalize detaches every sink still registered with the server's connection point before
 * letting the connection point go.
 */
namespace WMVDemuxLib
{
    internal sealed partial class _IDemuxerEvents_EventProvider
    {
        event _IDemuxerEvents_doneEventHandler _IDemuxerEvents_Event.done
        {
            add { add_done(value); }
            remove { remove_done(value); }
        }

        event _IDemuxerEvents_scanningEventHandler _IDemuxerEvents_Event.scanning
        {
            add { add_scanning(value); }
            remove { remove_scanning(value); }
        }

        event _IDemuxerEvents_doneExEventHandler _IDemuxerEvents_Event.doneEx
        {
            add { add_doneEx(value); }
            remove { remove_doneEx(value); }
        }

        /// <summary>
        /// Unadvises every sink still connected and releases the connection point.
        /// </summary>
#pragma warning disable 465
        public void Finalize()
#pragma warning restore 465
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint != null)
                {
                    // Each sink helper holds the cookie returned when it was advised, so the
                    // server drops exactly that connection.
                    foreach (_IDemuxerEvents_SinkHelper helper in m_aEventSinkHelpers)
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    if (System.Runtime.InteropServices.Marshal.IsComObject(m_ConnectionPoint))
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                    // Clearing both fields makes a repeated call skip the block, since the null
                    // check above then fails.
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
    }
}
