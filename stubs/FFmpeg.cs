// Part of the stand-ins in stubs/: runs Debian's ffmpeg and ffprobe for them.
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;

namespace Stubs
{
    internal static class FFmpeg
    {
        /// <summary>
        /// Runs ffprobe or ffmpeg and returns what it printed; each line of its standard output
        /// also goes to onLine when given.
        /// </summary>
        public static string Run(string program, string arguments, Action<string> onLine = null, Func<bool> cancelled = null)
        {
            ProcessStartInfo info = new ProcessStartInfo(program, arguments);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            info.CreateNoWindow = true;
            using (Process p = Process.Start(info))
            {
                p.ErrorDataReceived += (s, e) => { };
                p.BeginErrorReadLine();
                System.Text.StringBuilder all = new System.Text.StringBuilder();
                string line;
                while ((line = p.StandardOutput.ReadLine()) != null)
                {
                    all.AppendLine(line);
                    if (onLine != null) onLine(line);
                    if (cancelled != null && cancelled() && !p.HasExited)
                    {
                        // ffmpeg may end between the check and the kill: Kill then throws, and
                        // ffmpeg is stopped all the same.
                        try { p.Kill(); }
                        catch (InvalidOperationException) { }
                        catch (System.ComponentModel.Win32Exception) { }
                    }
                }
                p.WaitForExit();
                return all.ToString();
            }
        }

        public static string Quote(string path)
        {
            return "\"" + path.Replace("\\", "/").Replace("\"", "\\\"") + "\"";
        }

        public static double ParseDouble(string text)
        {
            double value;
            return double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out value) ? value : 0;
        }

        /// <summary>
        /// The duration in seconds of the file's first audio stream, or 0 when ffprobe can't read it.
        /// </summary>
        public static double Duration(string path)
        {
            if (!File.Exists(path)) return 0;
            return ParseDouble(Run("ffprobe", "-v error -show_entries format=duration -of csv=p=0 " + Quote(path)));
        }
    }
}
