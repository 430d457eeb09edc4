using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using MKVLibrary;
using Xunit;

namespace CSharpTests
{
    public class MkvTests
    {
        static byte[] B(params int[] b) => b.Select(x => (byte)x).ToArray();
        static byte[] S(string s) => Encoding.UTF8.GetBytes(s);
        static byte[] Id(uint id) => Enumerable.Reverse(BitConverter.GetBytes(id)).SkipWhile(b => b == 0).ToArray();

        // An EBML element; the Segment gets an 8-byte size, the others the shortest one.
        static byte[] E(uint id, params byte[][] kids)
        {
            var d = kids.SelectMany(k => k).ToArray();
            var size = id == 0x18538067 ? B(1, 0, 0, 0, 0, 0, d.Length >> 8, d.Length)
                : d.Length < 0x7F ? B(0x80 | d.Length) : B(0x40 | d.Length >> 8, d.Length);
            return Id(id).Concat(size).Concat(d).ToArray();
        }

        static byte[] Seek(uint id, int pos) => E(0x4DBB, E(0x53AB, Id(id)), E(0x53AC, B(pos >> 8, pos)));

        // A small MKV: SeekHead, Void, Info (Title; with full: Duration 1000 ms and a SegmentUID), Tracks, Tags (ARTIST, IMDB), Cluster.
        static string Mkv(bool full = true)
        {
            var info = E(0x1549A966, E(0x2AD7B1, B(0x0F, 0x42, 0x40)), E(0x7BA9, S("Old Title Info")),
                full ? E(0x4489, B(0x44, 0x7A, 0, 0)).Concat(E(0x73A4, new byte[16].Select((_, i) => (byte)(i + 1)).ToArray())).ToArray() : new byte[0],
                E(0x4D80, S("hand")), E(0x5741, S("hand")));
            var tracks = E(0x1654AE6B, E(0xAE, E(0xD7, B(1)), E(0x73C5, B(1)), E(0x83, B(1)), E(0x86, S("V_UNCOMPRESSED"))));
            var tags = E(0x1254C367, E(0x7373, E(0x63C0, E(0x68CA, B(50))), E(0x67C8, E(0x45A3, S("ARTIST")), E(0x4487, S("Old Artist"))), E(0x67C8, E(0x45A3, S("IMDB")), E(0x4487, S("tt0001")))));
            var start = E(0x114D9B74, Seek(0x1549A966, 0), Seek(0x1654AE6B, 0), Seek(0x1254C367, 0)).Length + 200;
            var file = Path.GetTempFileName();
            File.WriteAllBytes(file, E(0x1A45DFA3, E(0x4282, S("matroska"))).Concat(E(0x18538067,
                E(0x114D9B74, Seek(0x1549A966, start), Seek(0x1654AE6B, start + info.Length), Seek(0x1254C367, start + info.Length + tracks.Length)),
                E(0xEC, new byte[197]), info, tracks, tags, E(0x1F43B675, E(0xE7, B(0)), E(0xA3, B(0x81, 0, 0, 0x80, 0))))).ToArray());
            return file;
        }

        static readonly long[] Masters = { 0x18538067, 0x114D9B74, 0x4DBB, 0x1549A966, 0x1654AE6B, 0xAE, 0x1254C367, 0x7373, 0x63C0, 0x67C8, 0x1043A770, 0x45B9, 0xB6, 0x80, 0x1941A469, 0x61A7, 0x1F43B675 };

        static long Num(byte[] f, ref long p, bool id)
        {
            Assert.NotEqual(0, f[p]);
            int n = 1;
            while ((f[p] & (0x100 >> n)) == 0) n++;
            long v = id ? f[p] : f[p] & (0xFF >> n);
            for (int i = 1; i < n; i++) v = v << 8 | f[p + i];
            p += n;
            return v;
        }

        // Every element ends inside its parent; the master elements are walked down.
        static void Valid(byte[] f, long p, long end)
        {
            while (p < end)
            {
                long id = Num(f, ref p, true), len = Num(f, ref p, false);
                Assert.True(p + len <= end, $"{id:X} at {p} overruns");
                if (Masters.Contains(id)) Valid(f, p, p + len);
                p += len;
            }
        }

        static void Valid(string file) => Valid(File.ReadAllBytes(file), 0, new FileInfo(file).Length);

        // A one-second MKV made by ffmpeg with the given options: no segment Title, no CRC elements (a rewritten Info drops them).
        static string Ffmpeg(string options = "")
        {
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".mkv");
            Process.Start(new ProcessStartInfo("ffmpeg", "-v error -f lavfi -i color=c=black:s=64x64:d=1 -c:v mpeg4 -write_crc32 0 " + options + " " + file) { UseShellExecute = false }).WaitForExit();
            return file;
        }

        // Read; write title, chapters and cover; read back (the artist and IMDB read at first stay).
        [Fact]
        public void ReadWriteChaptersAndCover()
        {
            var file = Mkv();
            var tags = MKVLib.ReadMKVTags(file);
            Assert.Equal(new[] { "Old Artist", "Old Title Info" }, new[] { tags.artist, tags.title });
            Assert.Equal(1000, tags.duration);
            var two = "Two, a title long enough that its chapter's size field takes two bytes " + new string('.', 26);
            var chapters = new[] { new MKVLib.chapData { title = "One", endTime = 400 }, new MKVLib.chapData { title = two, startTime = 400, endTime = 1000 } };
            var cover = new MKVLib.coverData { filename = "cover.jpg", mimeType = "image/jpeg", data = B(0xFF, 0xD8, 1, 2, 3, 0xFF, 0xD9) };
            MKVLib.WriteMKV(file, new MKVLib.MKVTags { name = "New", nameToggle = true, chapters = chapters, chaptersToggle = true, coverArt = cover, coverArtToggle = true });
            Valid(file);
            tags = MKVLib.ReadMKVTags(file);
            Assert.Equal(new[] { "New", "Old Artist", "tt0001" }, new[] { tags.name, tags.artist, tags.IMDB });
            Assert.Equal(new[] { "One 0-400", two + " 400-1000" }, tags.chapters.Select(c => $"{c.title} {c.startTime}-{c.endTime}"));
            Assert.Equal(cover.data, tags.coverArt.data);

            // An NFO written alone keeps the cover.
            var nfo = new MKVLib.coverData { filename = "kodi-metadata", mimeType = "text/xml", data = S("<movie/>") };
            MKVLib.WriteMKV(file, new MKVLib.MKVTags { KodiNFO = nfo, KodiNFOToggle = true });
            tags = MKVLib.ReadMKVTags(file);
            Assert.Equal(nfo.data, tags.KodiNFO.data);
            Assert.Equal(cover.data, tags.coverArt.data);
            File.Delete(file);
        }

        // File B (no Duration, no SegmentUID) written after file A takes none of A's.
        [Fact]
        public void TwoFilesWrittenInOneProcess()
        {
            var files = new[] { Mkv(), Mkv(false) };
            foreach (var f in files)
                MKVLib.WriteMKV(f, new MKVLib.MKVTags { name = "A much longer title than before", nameToggle = true });
            Assert.Equal(0, MKVLib.ReadMKVTags(files[1]).duration);
            Assert.Null(MKVLib.SegmentUID);
            Assert.Equal(1000, MKVLib.ReadMKVTags(files[0]).duration);
            foreach (var f in files)
            {
                Valid(f);
                File.Delete(f);
            }
        }

        // A title with as many characters as the old one but more UTF-8 bytes stays inside Info.
        [Fact]
        public void NonAsciiTitle()
        {
            var file = Mkv();
            MKVLib.WriteMKV(file, new MKVLib.MKVTags { name = "Ölđ Títlé Ínfo", nameToggle = true });
            Valid(file);
            Assert.Equal("Ölđ Títlé Ínfo", MKVLib.ReadMKVTags(file).name);
            File.Delete(file);
        }

        // A title as long as the old one, whose size field is wider than it needs, is rewritten in place.
        [Fact]
        public void TitleWithAWideSizeField()
        {
            var file = Mkv();
            var f = File.ReadAllBytes(file);
            int at = Enumerable.Range(0, f.Length).First(i => f[i] == 0x7B && f[i + 1] == 0xA9) + 2;
            B(1, 0, 0, 0, 0, 0, 0, 7).Concat(S("Old Tit")).ToArray().CopyTo(f, at);
            File.WriteAllBytes(file, f);
            MKVLib.WriteMKV(file, new MKVLib.MKVTags { name = "New Tit", nameToggle = true });
            Valid(file);
            Assert.Equal("New Tit", MKVLib.ReadMKVTags(file).name);
            File.Delete(file);
        }

        // A title of any length written into a file without one leaves every element inside its parent, and reads back.
        [Fact]
        public void TitleIntoFileWithoutOne()
        {
            var made = Ffmpeg();
            for (int n = 1; n <= 40; n++)
            {
                var file = Path.GetTempFileName();
                File.Copy(made, file, true);
                MKVLib.WriteMKV(file, new MKVLib.MKVTags { name = new string('t', n), nameToggle = true });
                Valid(file);
                Assert.Equal(new string('t', n), MKVLib.ReadMKVTags(file).name);
                File.Delete(file);
            }
            // Title writes in a row: the first is too long for the Void and puts the Info after the clusters; each reads back with the Duration.
            foreach (var t in new[] { "A First Title Too Long For The Void", "A Second Title Longer Than The First", "Third" })
            {
                MKVLib.WriteMKV(made, new MKVLib.MKVTags { name = t, nameToggle = true });
                Valid(made);
                var tags = MKVLib.ReadMKVTags(made);
                Assert.Equal(new object[] { t, t, 1000L }, new object[] { tags.name, tags.title, tags.duration });
            }
            File.Delete(made);
        }

        // A text file attached to a file read before does not go into another file given a cover.
        [Fact]
        public void AttachmentsStayInTheirFile()
        {
            var note = Path.GetTempFileName();
            File.WriteAllText(note, "note of file A");
            var a = Ffmpeg("-attach " + note + " -metadata:s:t mimetype=text/plain");
            var b = Mkv();
            Assert.Contains("note of file A", File.ReadAllText(a));
            MKVLib.ReadMKVTags(a);
            MKVLib.WriteMKV(b, new MKVLib.MKVTags { coverArt = new MKVLib.coverData { filename = "cover.jpg", mimeType = "image/jpeg", data = B(0xFF, 0xD8, 0xFF, 0xD9) }, coverArtToggle = true });
            Assert.DoesNotContain("note of file A", File.ReadAllText(b));
            foreach (var f in new[] { note, a, b })
                File.Delete(f);
        }

        [Fact]
        public void NotAnMkvIsRefused()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "not an MKV file at all");
            Assert.Throws<MKVLibException>(() => MKVLib.ReadMKVTags(file));
            File.Delete(file);
        }
    }
}
