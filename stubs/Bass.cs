// Stand-in for the BASS audio library's .NET wrapper (Un4seen.Bass and its Aac, Ac3, Wma and Tags
// add-ons), which can't be had here. There is no sound device: a stream plays silently on a clock,
// and its length is the real length of its data, measured by Debian's ffprobe. Lengths and
// positions are bytes of 32-bit float stereo at 44100 Hz. Tags are read by TagLibSharp.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Stubs;

namespace Un4seen.Bass
{
    public enum BASSInit { BASS_DEVICE_DEFAULT = 0 }

    [Flags]
    public enum BASSFlag { BASS_DEFAULT = 0, BASS_SAMPLE_FLOAT = 256 }

    public enum BASSActive { BASS_ACTIVE_STOPPED = 0, BASS_ACTIVE_PLAYING = 1 }

    public enum BASSError { BASS_OK = 0, BASS_ERROR_HANDLE = 5, BASS_ERROR_FILEFORM = 41 }

    /// <summary>Declared by the program, never used.</summary>
    public sealed class BASS_FILEPROCS
    {
    }

    public static class BassNet
    {
        /// <summary>Stands in for the wrapper's registration call: it registers nothing.</summary>
        public static void Registration(string email, string registrationKey)
        {
        }
    }

    public static class Bass
    {
        private const double BytesPerSecond = 44100 * 2 * 4;

        private class Channel
        {
            public double Length;
            public double Offset;
            public Stopwatch Clock = new Stopwatch();
            public double Position { get { return Math.Min(Length, Offset + Clock.Elapsed.TotalSeconds); } }
        }

        private static readonly Dictionary<int, Channel> channels = new Dictionary<int, Channel>();
        private static int nextHandle = 1;
        /// <summary>
        /// Only failures set this and nothing resets it, so BASS_ErrorGetCode can report an old
        /// error after a call that succeeded, where BASS reports the outcome of the most recent
        /// call.
        /// </summary>
        private static BASSError lastError = BASSError.BASS_OK;

        /// <summary>
        /// Ignores its arguments and always succeeds, where BASS fails on an unusable device or
        /// when it is already initialised.
        /// </summary>
        public static bool BASS_Init(int device, int freq, BASSInit flags, IntPtr win)
        {
            return true;
        }

        public static bool BASS_Start()
        {
            // Resumes nothing here: clocks halted by BASS_Stop stay halted, whereas BASS carries
            // on with the channels that were playing.
            return true;
        }

        /// <summary>Stops the output, and with it every channel.</summary>
        public static bool BASS_Stop()
        {
            lock (channels)
                foreach (Channel c in channels.Values)
                    c.Clock.Stop();
            return true;
        }

        /// <summary>
        /// The flags are ignored, so the length is always counted as float samples even without
        /// BASS_SAMPLE_FLOAT, where BASS would give 16-bit samples.
        /// </summary>
        public static int BASS_StreamCreateFile(IntPtr memory, long offset, long length, BASSFlag flags)
        {
            string file = Path.GetTempFileName();
            byte[] data = new byte[length];
            Marshal.Copy(new IntPtr(memory.ToInt64() + offset), data, 0, (int)length);
            File.WriteAllBytes(file, data);
            int handle = CreateStream(file);
            File.Delete(file);
            return handle;
        }

        internal static int CreateStream(string file)
        {
            double seconds = FFmpeg.Duration(file);
            if (seconds <= 0)
            {
                lastError = BASSError.BASS_ERROR_FILEFORM;
                return 0;
            }
            lock (channels)
            {
                channels[nextHandle] = new Channel { Length = seconds };
                return nextHandle++;
            }
        }

        private static Channel Get(int handle)
        {
            Channel c;
            lock (channels)
                channels.TryGetValue(handle, out c);
            if (c == null) lastError = BASSError.BASS_ERROR_HANDLE;
            return c;
        }

        public static bool BASS_ChannelPlay(int handle, bool restart)
        {
            Channel c = Get(handle);
            if (c == null) return false;
            if (restart) c.Offset = 0;
            c.Clock.Start();
            return true;
        }

        /// <summary>Playing until the position reaches the length or the channel is stopped.</summary>
        public static BASSActive BASS_ChannelIsActive(int handle)
        {
            Channel c = Get(handle);
            return c != null && c.Clock.IsRunning && c.Position < c.Length ? BASSActive.BASS_ACTIVE_PLAYING : BASSActive.BASS_ACTIVE_STOPPED;
        }

        public static long BASS_ChannelGetLength(int handle)
        {
            Channel c = Get(handle);
            return c == null ? -1 : (long)(c.Length * BytesPerSecond);
        }

        public static long BASS_ChannelGetPosition(int handle)
        {
            Channel c = Get(handle);
            return c == null ? -1 : (long)(c.Position * BytesPerSecond);
        }

        /// <summary>
        /// The handle is not checked and the rate is fixed, where BASS converts with the channel's
        /// own format and gives a negative value for a bad handle.
        /// </summary>
        public static double BASS_ChannelBytes2Seconds(int handle, long pos)
        {
            return pos / BytesPerSecond;
        }

        public static bool BASS_ChannelSetPosition(int handle, double seconds)
        {
            Channel c = Get(handle);
            if (c == null) return false;
            c.Offset = seconds;
            if (c.Clock.IsRunning) c.Clock.Restart(); else c.Clock.Reset();
            return true;
        }

        public static bool BASS_ChannelStop(int handle)
        {
            Channel c = Get(handle);
            if (c == null) return false;
            c.Offset = c.Position;
            c.Clock.Reset();
            return true;
        }

        public static bool BASS_StreamFree(int handle)
        {
            lock (channels)
                return channels.Remove(handle);
        }

        public static BASSError BASS_ErrorGetCode()
        {
            return lastError;
        }
    }

    public static class Utils
    {
        /// <summary>"MMSS" gives 03:07, "MMSSF" 03:07.4 and "HHMMSS" 01:03:07.</summary>
        public static string FixTimespan(double seconds, string format)
        {
            TimeSpan t = TimeSpan.FromSeconds(Math.Max(0, seconds));
            if (format == "HHMMSS")
                return string.Format("{0:00}:{1:00}:{2:00}", (int)t.TotalHours, t.Minutes, t.Seconds);
            string text = string.Format("{0:00}:{1:00}", (int)t.TotalMinutes, t.Seconds);
            return format == "MMSSF" ? text + "." + (t.Milliseconds / 100) : text;
        }
    }
}

namespace Un4seen.Bass.AddOn.Aac
{
    public static class BassAac
    {
        public static int BASS_AAC_StreamCreateFile(IntPtr memory, long offset, long length, BASSFlag flags)
        {
            return Bass.BASS_StreamCreateFile(memory, offset, length, flags);
        }
    }
}

namespace Un4seen.Bass.AddOn.Ac3
{
    public static class BassAc3
    {
        public static int BASS_AC3_StreamCreateFile(IntPtr memory, long offset, long length, BASSFlag flags)
        {
            return Bass.BASS_StreamCreateFile(memory, offset, length, flags);
        }
    }
}

namespace Un4seen.Bass.AddOn.Wma
{
    public static class BassWma
    {
        /// <summary>A length of 0 means up to the end of the file.</summary>
        public static int BASS_WMA_StreamCreateFile(string file, long offset, long length, BASSFlag flags)
        {
            return Bass.CreateStream(file.Replace('\\', '/'));
        }
    }
}

namespace Un4seen.Bass.AddOn.Tags
{
    public class TAG_INFO
    {
        public string title = "";
        public string artist = "";
        public string album = "";
        public string year = "";
        public string comment = "";
        public string genre = "";
        public string track = "";
    }

    public static class BassTags
    {
        /// <summary>The file's own tags, or null when it has none that TagLibSharp can read.</summary>
        public static TAG_INFO BASS_TAG_GetFromFile(string file)
        {
            try
            {
                using (TagLib.File f = TagLib.File.Create(file.Replace('\\', '/')))
                {
                    TagLib.Tag t = f.Tag;
                    return new TAG_INFO
                    {
                        title = t.Title ?? "",
                        artist = t.FirstPerformer ?? "",
                        album = t.Album ?? "",
                        year = t.Year == 0 ? "" : t.Year.ToString(),
                        comment = t.Comment ?? "",
                        genre = t.FirstGenre ?? "",
                        track = t.Track == 0 ? "" : t.Track.ToString()
                    };
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
