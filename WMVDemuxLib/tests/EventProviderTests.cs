/*
 * Exercises Demuxer end to end on a one-second WMA sine tone that ffmpeg writes to the temp folder
 * once, when the class is first used. The tests check that scanning and doneEx reach subscribed
 * handlers, that handlers are added and removed independently, and that a file that is not ASF is
 * rejected.
 */
using System;
using System.Diagnostics;
using System.IO;
using WMVDemuxLib;
using Xunit;

namespace WMVDemuxLib.Tests
{
    public class EventProviderTests
    {
        private static readonly string Wma = Make();

        private static string Make()
        {
            string path = Path.Combine(Path.GetTempPath(), "wmvdemuxlib-" + Guid.NewGuid() + ".wma");
            // WaitForExit makes sure the file is fully written before any test scans it; the exit
            // code is not checked.
            Process.Start(new ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i sine=duration=1 -c:a wmav2 " + path) { UseShellExecute = false }).WaitForExit();
            return path;
        }

        private static int Scan(Demuxer demuxer)
        {
            int result;
            demuxer.isWMV(Wma, out result);
            return result;
        }

        [Fact]
        public void A_handler_receives_the_servers_events_and_the_file_is_read()
        {
            Demuxer demuxer = new Demuxer();
            int frames = 0;
            // The handler keeps the last frame number, which the server raises as the running
            // packet count, so after the scan it equals sampleCount.
            demuxer.scanning += frame => frames = frame;
            Assert.Equal(1, Scan(demuxer));
            Assert.True(demuxer.hasAudioStream);
            Assert.Equal(demuxer.sampleCount, frames);
            Assert.InRange(demuxer.duration, 0.9, 1.2);
            int last;
            // This is the last packet's start in milliseconds; for a one-second tone it lies just
            // under 1000, hence the range of 800 to 1100.
            demuxer.getPosiTime(demuxer.sampleCount - 1, out last);
            Assert.InRange(last, 800, 1100);
        }

        [Fact]
        public void A_file_that_is_not_ASF_gives_0()
        {
            string text = Path.GetTempFileName();
            File.WriteAllText(text, "not a media file");
            int result;
            new Demuxer().isWMV(text, out result);
            Assert.Equal(0, result);
        }

        [Fact]
        public void Two_handlers_make_two_connections_and_removing_one_leaves_the_other()
        {
            Demuxer demuxer = new Demuxer();
            int first = 0, second = 0;
            _IDemuxerEvents_scanningEventHandler a = frame => first++;
            _IDemuxerEvents_scanningEventHandler b = frame => second++;
            demuxer.scanning += a;
            demuxer.scanning += b;
            Scan(demuxer);
            Assert.True(first > 0);
            Assert.Equal(first, second);
            demuxer.scanning -= a;
            // Both counters are reset, so the next scan shows that only b still receives scanning.
            first = second = 0;
            Scan(demuxer);
            Assert.Equal(0, first);
            Assert.True(second > 0);
        }

        [Fact]
        public void Removing_the_last_handler_disconnects_and_a_later_add_connects_again()
        {
            Demuxer demuxer = new Demuxer();
            int count = 0;
            _IDemuxerEvents_scanningEventHandler a = frame => count++;
            demuxer.scanning += a;
            // Adding and then removing the only handler leaves no sink, so the scan that follows
            // must reach nothing.
            demuxer.scanning -= a;
            Scan(demuxer);
            Assert.Equal(0, count);
            demuxer.scanning += a;
            Scan(demuxer);
            Assert.True(count > 0);
        }

        [Fact]
        public void Removing_a_handler_never_added_changes_nothing()
        {
            Demuxer demuxer = new Demuxer();
            int count = 0;
            // A new lambda is a different delegate from any that was added, so these removals
            // match no handler.
            demuxer.scanning -= frame => { };
            demuxer.scanning += frame => count++;
            demuxer.scanning -= frame => { };
            Scan(demuxer);
            Assert.True(count > 0);
        }

        [Fact]
        public void Export_writes_the_selected_packets_and_reports_progress()
        {
            Demuxer demuxer = new Demuxer();
            int done = 0;
            demuxer.doneEx += value => done = value;
            string output = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".wma");
            // With nothing scanned yet, the server scans the file itself before exporting packets
            // 0 to 10, and it raises doneEx(100) after ffmpeg exits, so done must read 100.
            demuxer.exportWMV(Wma, output, 0, 10);
            Assert.Equal(100, done);
            Assert.True(new FileInfo(output).Length > 0);
        }
    }
}
