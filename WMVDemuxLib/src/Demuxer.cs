using System;

namespace WMVDemuxLib
{
    /// <summary>
    /// The demux server's class: the methods go to the server object and the events through a
    /// connection point provider made on it, as a COM wrapper's do. There is no COM here, so the
    /// server is created where COM would activate it.
    /// </summary>
    public class Demuxer : IDemuxer, _IDemuxerEvents_Event
    {
        private const string ServerType = "WMVDemuxServer.DemuxServer, Stubs";
        private readonly IDemuxer m_server;
        private readonly _IDemuxerEvents_EventProvider m_provider;

        public Demuxer()
        {
            m_server = (IDemuxer)Activator.CreateInstance(Type.GetType(ServerType, true));
            m_provider = new _IDemuxerEvents_EventProvider(m_server);
        }

        public event _IDemuxerEvents_doneEventHandler done
        {
            add { m_provider.add_done(value); }
            remove { m_provider.remove_done(value); }
        }

        public event _IDemuxerEvents_scanningEventHandler scanning
        {
            add { m_provider.add_scanning(value); }
            remove { m_provider.remove_scanning(value); }
        }

        public event _IDemuxerEvents_doneExEventHandler doneEx
        {
            add { m_provider.add_doneEx(value); }
            remove { m_provider.remove_doneEx(value); }
        }

        public void setIsVideo(int value) { m_server.setIsVideo(value); }
        public void isWMV(string input, out int result) { m_server.isWMV(input, out result); }
        public bool hasAudioStream { get { return m_server.hasAudioStream; } }
        public double duration { get { return m_server.duration; } }
        public int bitrate { get { return m_server.bitrate; } }
        public string format { get { return m_server.format; } }
        public int sampleCount { get { return m_server.sampleCount; } }
        public void getGain(int index, out int gain) { m_server.getGain(index, out gain); }
        public void getDurationSample(int index, out int duration) { m_server.getDurationSample(index, out duration); }
        public void getPosiTime(int index, out int time) { m_server.getPosiTime(index, out time); }
        public void exportWMV(string input, string output, int startSample, int endSample) { m_server.exportWMV(input, output, startSample, endSample); }
        public void safeUnload() { m_server.safeUnload(); }
    }
}
