using System;
using System.IO;
using System.Linq;
using System.Text;
using AVILibrary;
using Xunit;

namespace CSharpTests
{
    public class AviTests
    {
        static byte[] A(string s) => Encoding.ASCII.GetBytes(s);

        static byte[] Chunk(string id, params byte[][] data)
        {
            var d = data.SelectMany(x => x).ToArray();
            return A(id).Concat(BitConverter.GetBytes(d.Length)).Concat(d).ToArray();
        }

        static byte[] List(string type, params byte[][] data) => Chunk("LIST", new[] { A(type) }.Concat(data).ToArray());

        // A small AVI: hdrl, then an INFO LIST or a JUNK (top level, or as the last chunk of hdrl), movi, idx1.
        static string Avi(byte[] info, bool junkInHdrl = false, int junkSize = 300)
        {
            var junk = Chunk("JUNK", new byte[junkSize]);
            var file = Path.GetTempFileName();
            File.WriteAllBytes(file, Chunk("RIFF", A("AVI "), List("hdrl", Chunk("avih", new byte[56]), junkInHdrl ? junk : new byte[0]),
                info ?? (junkInHdrl ? new byte[0] : junk), List("movi", Chunk("00dc", new byte[4])), Chunk("idx1", new byte[16])));
            return file;
        }

        // Read, write one field, read back: the other tags (cast too) stay.
        [Fact]
        public void WriteOneFieldKeepsTheRest()
        {
            var file = Avi(List("INFO", Chunk("INAM", A("Old\0")), Chunk("ISTR", A("Cast A\0")), Chunk("JUNK", new byte[100])));
            AVILib.AVITags tags;
            // Read while another program holds the file open for reading only.
            using (new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read))
                tags = AVILib.ReadAVITags(file);
            Assert.Equal(new[] { "Old", "Cast A" }, new[] { tags.name, tags.cast });
            Assert.True(AVILib.WriteAVI(file, new AVILib.AVITags { studio = "Studio B", studioToggle = true }));
            tags = AVILib.ReadAVITags(file);
            Assert.Equal(new[] { "Old", "Cast A", "Studio B" }, new[] { tags.name, tags.cast, tags.studio });
            File.Delete(file);
        }

        // Two files with their JUNK in different places, written one after the other in one process.
        [Fact]
        public void TwoFilesWrittenInOneProcess()
        {
            var files = new[] { Avi(null, true), Avi(null) };
            foreach (var f in files)
                AVILib.WriteAVI(f, new AVILib.AVITags { name = f, nameToggle = true });
            foreach (var f in files)
            {
                Assert.Equal(f, AVILib.ReadAVITags(f).name);
                File.Delete(f);
            }
        }

        // Tags too long for the JUNK at the end of hdrl are refused, and hdrl still holds its avih.
        [Fact]
        public void TagsTooLongForTheJunkLeaveTheHeaderListWhole()
        {
            var file = Avi(null, true, 40);
            Assert.Throws<AVILibException>(() => AVILib.WriteAVI(file, new AVILib.AVITags { name = new string('x', 100), nameToggle = true }));
            Assert.True(BitConverter.ToInt32(File.ReadAllBytes(file), 16) >= 4 + 8 + 56);
            File.Delete(file);
        }

        [Fact]
        public void NotAnAviIsRefused()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "not an AVI file at all");
            Assert.Throws<AVILibException>(() => AVILib.ReadAVITags(file));
            File.Delete(file);
        }
    }
}
