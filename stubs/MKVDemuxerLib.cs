// Stand-in for MKVDemuxerLib, a native Matroska demuxer that can't be had here. It reads the EBML
// structure itself: the Segment's Info and audio Tracks, and the frames of the chosen track in
// the Clusters, each with its file offset and size.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace MKVDemuxerLib
{
    public class demuxer
    {
        private class Track
        {
            public int Number, Channels = 1, SamplingRate = 8000;
            public string CodecId = "", Language = "";
        }

        private class Frame
        {
            public long Offset, Size, Time;
        }

        private const uint Segment = 0x18538067, Info = 0x1549A966, Tracks = 0x1654AE6B, Cluster = 0x1F43B675;
        private const uint TrackEntry = 0xAE, TrackNumber = 0xD7, TrackType = 0x83, CodecID = 0x86, Language = 0x22B59C;
        private const uint Audio = 0xE1, SamplingFrequency = 0xB5, Channels = 0x9F, TimecodeScale = 0x2AD7B1, Duration = 0x4489;
        private const uint ClusterTimecode = 0xE7, SimpleBlock = 0xA3, BlockGroup = 0xA0, Block = 0xA1;

        private readonly List<Track> tracks = new List<Track>();
        private readonly List<Frame> frames = new List<Frame>();
        private string path;
        private int selected;
        private double scale = 1000000, duration;

        public void isMKV(string path, out int success)
        {
            success = 0;
            using (BinaryReader r = Open(path))
                if (r.BaseStream.Length >= 4 && ReadId(r) == 0x1A45DFA3)
                    success = 1;
        }

        public void readInfo(string path)
        {
            this.path = path;
            tracks.Clear();
            using (BinaryReader r = Open(path))
                Walk(r, r.BaseStream.Length, (id, size) =>
                {
                    if (id == Info) ReadInfo(r, r.BaseStream.Position + size);
                    else if (id == Tracks) ReadTracks(r, r.BaseStream.Position + size);
                    else return id == Segment;
                    return false;
                });
        }

        public void getTrackCount(out int count) { count = tracks.Count; }
        public void setSelectedTrack(int index) { selected = index; }

        public void getInfoTrack(out int channels, out int samplingRate, out int trackNumber, out string codecId, out string language)
        {
            Track t = tracks[selected];
            channels = t.Channels;
            samplingRate = t.SamplingRate;
            trackNumber = t.Number;
            codecId = t.CodecId;
            language = t.Language;
        }

        /// <summary>Collects the frames of one track from the SimpleBlocks and BlockGroups of every Cluster.</summary>
        public void readSamplesFromTrack(int trackNumber)
        {
            frames.Clear();
            long clusterTime = 0;
            using (BinaryReader r = Open(path))
                Walk(r, r.BaseStream.Length, (id, size) =>
                {
                    if (id == ClusterTimecode) clusterTime = (long)ReadUInt(r, size);
                    else if (id == SimpleBlock || id == Block) ReadBlock(r, size, trackNumber, clusterTime);
                    else return id == Segment || id == Cluster || id == BlockGroup;
                    return false;
                });
        }

        public void getDuration(out long seconds) { seconds = (long)(duration * scale / 1e9); }
        public void getSampleCount(out long count) { count = frames.Count; }

        public void getSampleInfo(int index, out long sampleSize, out long sampleDelta, out long dataSize, out long fileOffset)
        {
            Frame f = frames[index];
            sampleSize = f.Size;
            sampleDelta = index > 0 ? f.Time - frames[index - 1].Time : 0;
            dataSize = f.Size;
            fileOffset = f.Offset;
        }

        private void ReadInfo(BinaryReader r, long end)
        {
            Walk(r, end, (id, size) =>
            {
                if (id == TimecodeScale) scale = ReadUInt(r, size);
                else if (id == Duration) duration = ReadFloat(r, size);
                return false;
            });
        }

        private void ReadTracks(BinaryReader r, long end)
        {
            Walk(r, end, (id, size) =>
            {
                if (id != TrackEntry) return false;
                Track t = new Track();
                ulong type = 0;
                Walk(r, r.BaseStream.Position + size, (eid, esize) =>
                {
                    if (eid == TrackNumber) t.Number = (int)ReadUInt(r, esize);
                    else if (eid == TrackType) type = ReadUInt(r, esize);
                    else if (eid == CodecID) t.CodecId = ReadString(r, esize);
                    else if (eid == Language) t.Language = ReadString(r, esize);
                    else if (eid == SamplingFrequency) t.SamplingRate = (int)ReadFloat(r, esize);
                    else if (eid == Channels) t.Channels = (int)ReadUInt(r, esize);
                    else return eid == Audio;
                    return false;
                });
                if (type == 2) tracks.Add(t);
                return false;
            });
        }

        private void ReadBlock(BinaryReader r, long size, int trackNumber, long clusterTime)
        {
            long start = r.BaseStream.Position;
            long number = (long)ReadVint(r, false);
            short time = (short)((r.ReadByte() << 8) | r.ReadByte());
            r.ReadByte();
            long header = r.BaseStream.Position - start;
            if (number == trackNumber)
                frames.Add(new Frame { Offset = start + header, Size = size - header, Time = (long)((clusterTime + time) * scale / 1e6) });
            r.BaseStream.Position = start + size;
        }

        /// <summary>
        /// Reads the elements up to end; visit gets each id and size with the stream at the
        /// element's data, and returns True to go down into it, otherwise the data is skipped.
        /// </summary>
        private static void Walk(BinaryReader r, long end, Func<uint, long, bool> visit)
        {
            Stream s = r.BaseStream;
            end = Math.Min(end, s.Length);
            while (s.Position < end - 1)
            {
                uint id = ReadId(r);
                ulong raw = ReadVint(r, true);
                long data = s.Position;
                long size = raw == ulong.MaxValue ? end - data : (long)Math.Min(raw, (ulong)(end - data));
                if (visit(id, size))
                    Walk(r, data + size, visit);
                s.Position = data + size;
            }
        }

        private static BinaryReader Open(string path)
        {
            return new BinaryReader(new FileStream(path.Replace('\\', '/'), FileMode.Open, FileAccess.Read, FileShare.Read));
        }

        private static uint ReadId(BinaryReader r)
        {
            byte first = r.ReadByte();
            int length = 1;
            while (length < 4 && (first & (0x80 >> (length - 1))) == 0) length++;
            uint id = first;
            for (int i = 1; i < length; i++) id = (id << 8) | r.ReadByte();
            return id;
        }

        /// <summary>A size with every value bit set is unknown and comes back as ulong.MaxValue.</summary>
        private static ulong ReadVint(BinaryReader r, bool size)
        {
            byte first = r.ReadByte();
            int length = 1;
            while (length < 8 && (first & (0x80 >> (length - 1))) == 0) length++;
            ulong value = (ulong)(first & (0xFF >> length));
            bool unknown = value == (ulong)(0xFF >> length);
            for (int i = 1; i < length; i++)
            {
                byte b = r.ReadByte();
                unknown &= b == 0xFF;
                value = (value << 8) | b;
            }
            return size && unknown ? ulong.MaxValue : value;
        }

        private static ulong ReadUInt(BinaryReader r, long size)
        {
            ulong value = 0;
            for (long i = 0; i < size; i++) value = (value << 8) | r.ReadByte();
            return value;
        }

        private static double ReadFloat(BinaryReader r, long size)
        {
            byte[] b = r.ReadBytes((int)size);
            Array.Reverse(b);
            return size == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
        }

        private static string ReadString(BinaryReader r, long size)
        {
            return Encoding.UTF8.GetString(r.ReadBytes((int)size)).TrimEnd('\0');
        }
    }
}
