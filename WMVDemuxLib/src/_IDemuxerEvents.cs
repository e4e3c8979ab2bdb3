using System.Runtime.InteropServices;

namespace WMVDemuxLib
{
    public delegate void _IDemuxerEvents_doneEventHandler(int value);
    public delegate void _IDemuxerEvents_scanningEventHandler(int frame);
    public delegate void _IDemuxerEvents_doneExEventHandler(int value);

    /// <summary>
    /// The outgoing event interface of the demux server; its IID is the one that the provider's
    /// Init passes to FindConnectionPoint.
    /// </summary>
    [Guid("2ae30d7f-d39f-4486-a02f-89828be09fe1")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IDemuxerEvents
    {
        void done(int value);
        void scanning(int frame);
        void doneEx(int value);
    }

    public interface _IDemuxerEvents_Event
    {
        event _IDemuxerEvents_doneEventHandler done;
        event _IDemuxerEvents_scanningEventHandler scanning;
        event _IDemuxerEvents_doneExEventHandler doneEx;
    }

    /// <summary>
    /// One sink per subscribed handler: the server calls it and it forwards to its delegate.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IDemuxerEvents_SinkHelper : _IDemuxerEvents
    {
        public int m_dwCookie;
        public _IDemuxerEvents_doneEventHandler m_doneDelegate;
        public _IDemuxerEvents_scanningEventHandler m_scanningDelegate;
        public _IDemuxerEvents_doneExEventHandler m_doneExDelegate;

        internal _IDemuxerEvents_SinkHelper()
        {
        }

        public void done(int value)
        {
            if (m_doneDelegate != null)
                m_doneDelegate(value);
        }

        public void scanning(int frame)
        {
            if (m_scanningDelegate != null)
                m_scanningDelegate(frame);
        }

        public void doneEx(int value)
        {
            if (m_doneExDelegate != null)
                m_doneExDelegate(value);
        }
    }

    /// <summary>
    /// The methods of the demux server that the program calls.
    /// </summary>
    public interface IDemuxer
    {
        void setIsVideo(int value);
        void isWMV(string input, out int result);
        bool hasAudioStream { get; }
        double duration { get; }
        int bitrate { get; }
        string format { get; }
        int sampleCount { get; }
        void getGain(int index, out int gain);
        void getDurationSample(int index, out int duration);
        void getPosiTime(int index, out int time);
        void exportWMV(string input, string output, int startSample, int endSample);
        void safeUnload();
    }
}
