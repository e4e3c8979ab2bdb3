// Stand-in for avLib's converter, the encoder behind every save other than a stream copy, which
// can't be had here. It hands the encoding on to Debian's ffmpeg.
using System;
using System.Globalization;
using Stubs;

namespace avLib
{
    public delegate void doneEventHandler(int value);

    public class converter
    {
        /// <summary>Progress of the running conversion, 0 to 100.</summary>
        public event doneEventHandler done;

        private string codec = "";
        private string tags = "";
        private volatile bool cancelled;

        /// <summary>ffmpeg has its own encoders, so there is nothing to load; a cancel given
        /// between the converter's creation and init still holds.</summary>
        public void init(string lamePath, ref long out1, ref long out2)
        {
        }

        public void setMp3Parameters(int bitrate, int channel, bool crc, bool copyright, bool original, bool privateBit,
                                     bool vbr, int method, int maxbitrate, int quality, int vbrquality, int frequency, bool vbrheader)
        {
            codec = "-c:a libmp3lame" + (vbr ? " -q:a " + vbrquality : " -b:a " + bitrate + "k")
                  + " -compression_level " + quality + (channel == 3 ? " -ac 1" : " -ac 2")
                  + (channel == 1 ? " -joint_stereo 1" : " -joint_stereo 0") + Rate(frequency)
                  + (vbrheader ? "" : " -write_xing 0") + " -id3v2_version 0";
        }

        public void setFLACQuality(int quality)
        {
            codec = "-c:a flac -compression_level " + quality;
        }

        public void setWmaParameters(int bitrate, int frequency, int channels)
        {
            codec = "-c:a wmav2 -b:a " + bitrate + " -ac " + channels + Rate(frequency);
        }

        /// <summary>vol set means the quality rate is used; vbr unset holds the bitrate between min and max.</summary>
        public void setOggParameter(int channel, int bitrate, int frequency, int qualityrate, byte vbr, byte vol, int minbitrate, int maxbitrate)
        {
            codec = "-c:a libvorbis -ac " + channel + Rate(frequency)
                  + (vol == 1 ? " -q:a " + qualityrate : " -b:a " + bitrate + "k")
                  + (vbr == 1 ? "" : " -minrate " + minbitrate + "k -maxrate " + maxbitrate + "k");
        }

        public void setTaginfo(string album, string artist, string comment, string genre, string title, string track, string year)
        {
            tags = Tag("album", album) + Tag("artist", artist) + Tag("comment", comment) + Tag("genre", genre)
                 + Tag("title", title) + Tag("track", track) + Tag("date", year);
        }

        public void toWAV(string input, string output)
        {
            Convert(input, output, "-c:a pcm_s16le");
        }

        public void toMP3(string input, string output, int mode)
        {
            Convert(input, output, codec);
        }

        public void toFLAC(string input, string output, int mode)
        {
            Convert(input, output, codec);
        }

        public void toWMA(string input, string output)
        {
            Convert(input, output, codec + " -f asf");
        }

        public void toOgg(string input, string output, int mode)
        {
            Convert(input, output, codec + " -f ogg");
        }

        public void cancel()
        {
            cancelled = true;
        }

        /// <summary>Returns when ffmpeg is done; its progress output drives the done event.</summary>
        private void Convert(string input, string output, string arguments)
        {
            double seconds = FFmpeg.Duration(input);
            string args = "-v error -y -i " + FFmpeg.Quote(input) + " -vn -map 0:a:0 -map_metadata -1 " + arguments + tags
                        + " -progress pipe:1 " + FFmpeg.Quote(output);
            FFmpeg.Run("ffmpeg", args, line =>
            {
                if (line.StartsWith("out_time_us=") && seconds > 0 && done != null)
                    done((int)Math.Min(100, FFmpeg.ParseDouble(line.Substring(12)) / 10000 / seconds));
            }, () => cancelled);
            if (done != null && !cancelled) done(100);
        }

        private static string Rate(int frequency)
        {
            return frequency > 0 ? " -ar " + frequency : "";
        }

        private static string Tag(string name, string value)
        {
            return string.IsNullOrEmpty(value) ? "" : " -metadata " + name + "=\"" + value.Replace("\"", "\\\"") + "\"";
        }
    }
}
