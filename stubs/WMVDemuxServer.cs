// Stand-in for the native WMV demux server behind WMVDemuxLib, which can't be had here. It serves
// the called methods and the connection points of its events, and hands the work on to Debian's
// ffprobe and ffmpeg.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices.ComTypes;
using Stubs;
using WMVDemuxLib;

namespace WMVDemuxServer
{
    public class DemuxServer : IDemuxer, IConnectionPointContainer, IConnectionPoint
    {
        private readonly Dictionary<int, _IDemuxerEvents> sinks = new Dictionary<int, _IDemuxerEvents>();
        private int nextCookie = 1;
        private readonly List<double> times = new List<double>();
        private readonly List<double> durations = new List<double>();
        private readonly List<int> gains = new List<int>();
        private double start;

        public bool hasAudioStream { get; private set; }
        public double duration { get; private set; }
        public int bitrate { get; private set; }
        public string format { get; private set; }
        public int sampleCount { get { return times.Count; } }

        /// <summary>
        /// ffprobe and ffmpeg take the first audio stream whether the file holds video or not, so
        /// the flag changes nothing here.
        /// </summary>
        public void setIsVideo(int value)
        {
        }

        /// <summary>
        /// result 1 for an ASF file, 0 for anything else; reads the first audio stream's packets
        /// and their levels, raising scanning for each.
        /// </summary>
        public void isWMV(string input, out int result)
        {
            result = 0;
            safeUnload();
            string name = FFmpeg.Run("ffprobe", "-v error -show_entries format=format_name,duration -of csv=p=0 " + FFmpeg.Quote(input));
            if (!name.StartsWith("asf")) return;
            result = 1;
            string[] stream = FFmpeg.Run("ffprobe", "-v error -select_streams a:0 -show_entries stream=codec_long_name,bit_rate,start_time -of csv=p=0 " + FFmpeg.Quote(input)).Trim().Split(',');
            hasAudioStream = stream.Length >= 3;
            duration = FFmpeg.ParseDouble(name.Split(',')[1]);
            if (!hasAudioStream) return;
            format = stream[0];
            start = FFmpeg.ParseDouble(stream[1]);
            bitrate = (int)FFmpeg.ParseDouble(stream[2]);
            FFmpeg.Run("ffprobe", "-v error -select_streams a:0 -show_entries packet=pts_time,duration_time -of csv=p=0 " + FFmpeg.Quote(input), line =>
            {
                string[] f = line.Split(',');
                if (f.Length < 2) return;
                times.Add(FFmpeg.ParseDouble(f[0]) - start);
                durations.Add(FFmpeg.ParseDouble(f[1]));
                Raise(s => s.scanning(times.Count));
            });
            ReadGains(input);
        }

        /// <summary>
        /// Decodes the audio to 8 kHz mono and takes each packet's peak as a 0-255 level.
        /// </summary>
        private void ReadGains(string input)
        {
            string pcm = Path.GetTempFileName();
            FFmpeg.Run("ffmpeg", "-v error -y -i " + FFmpeg.Quote(input) + " -map 0:a:0 -ac 1 -ar 8000 -f s16le " + FFmpeg.Quote(pcm));
            byte[] data = File.ReadAllBytes(pcm);
            File.Delete(pcm);
            for (int i = 0; i < times.Count; i++)
            {
                int from = (int)(times[i] * 8000) * 2, to = (int)((times[i] + durations[i]) * 8000) * 2, peak = 0;
                for (int j = Math.Max(from, 0); j + 1 < data.Length && j < to; j += 2)
                    peak = Math.Max(peak, Math.Abs((int)BitConverter.ToInt16(data, j)));
                gains.Add(Math.Min(255, peak / 128));
            }
        }

        public void getGain(int index, out int gain) { gain = gains[index]; }
        public void getDurationSample(int index, out int duration) { duration = (int)(durations[index] * 1000); }
        public void getPosiTime(int index, out int time) { time = (int)(times[index] * 1000); }

        /// <summary>
        /// Copies the audio of packets startSample to endSample into a WMA file, raising doneEx
        /// with the progress; returns when the file is complete.
        /// </summary>
        public void exportWMV(string input, string output, int startSample, int endSample)
        {
            if (times.Count == 0)
            {
                int recognised;
                isWMV(input, out recognised);
            }
            double from = times[startSample], to = times[endSample] + durations[endSample];
            string args = "-v error -y -i " + FFmpeg.Quote(input) + " -ss " + from.ToString(System.Globalization.CultureInfo.InvariantCulture)
                + " -t " + (to - from).ToString(System.Globalization.CultureInfo.InvariantCulture)
                + " -map 0:a:0 -c copy -f asf -progress pipe:1 " + FFmpeg.Quote(output);
            FFmpeg.Run("ffmpeg", args, line =>
            {
                if (line.StartsWith("out_time_us="))
                    Raise(s => s.doneEx((int)Math.Min(100, FFmpeg.ParseDouble(line.Substring(12)) / 10000 / (to - from))));
            });
            Raise(s => s.doneEx(100));
        }

        public void safeUnload()
        {
            times.Clear();
            durations.Clear();
            gains.Clear();
        }

        private void Raise(Action<_IDemuxerEvents> call)
        {
            foreach (_IDemuxerEvents sink in new List<_IDemuxerEvents>(sinks.Values))
                call(sink);
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotImplementedException();
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            ppCP = riid == typeof(_IDemuxerEvents).GUID ? this : null;
        }

        public void GetConnectionInterface(out Guid pIID)
        {
            pIID = typeof(_IDemuxerEvents).GUID;
        }

        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
        {
            ppCPC = this;
        }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            pdwCookie = nextCookie++;
            sinks.Add(pdwCookie, (_IDemuxerEvents)pUnkSink);
        }

        public void Unadvise(int dwCookie)
        {
            sinks.Remove(dwCookie);
        }

        public void EnumConnections(out IEnumConnections ppEnum)
        {
            throw new NotImplementedException();
        }
    }
}
