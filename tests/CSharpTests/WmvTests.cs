/*
 * Makes one-second WMV files by running ffmpeg, then checks that mainClass reads tags another
 * writer put in, writes title, rating, cover and chapters so they read back, keeps tags whose
 * toggle is off across a later write, and refuses a file that is not ASF. Run serves both for
 * making files and for the ffprobe check.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using WMVLibrary;
using Xunit;

namespace CSharpTests
{
    public class WmvTests
    {
        static string Run(string exe, string args)
        {
            var p = Process.Start(new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardOutput = true });
            // Reads all of the output before WaitForExit, because with output redirected a child
            // that fills the pipe blocks, and waiting first would hang.
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return output;
        }

        // A one-second WMV made by ffmpeg, with the tags of the given ffmpeg options.
        static string Wmv(string options)
        {
            var file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".wmv");
            // The tag options come before the output path because ffmpeg applies such options to
            // the output that follows them.
            Run("ffmpeg", "-v error -f lavfi -i color=c=black:s=64x64:d=1 " + options + " -c:v wmv2 " + file);
            return file;
        }

        // Another writer's tags read; written tags read back (ffprobe reads the file and its markers too); a second write changes what it names and keeps the rest; no chapters clear the markers.
        [Fact]
        public void ReadWriteAndReadBack()
        {
            // ffmpeg writes the title and genre, so this first read checks another writer's tags;
            // the one-second duration comes from d=1 in the lavfi source.
            var file = Wmv("-metadata title=\"Read Me\" -metadata genre=Drama");
            var tags = mainClass.ReadWMVTags(file);
            Assert.Equal(new[] { "Read Me", "Drama" }, new[] { tags.title, tags.genre });
            Assert.Equal(TimeSpan.FromSeconds(1), tags.duration);
            var jpeg = new byte[] { 0xFF, 0xD8, 1, 2, 3, 0xFF, 0xD9 };
            mainClass.WriteWMVTags(file, new mainClass.WMVTags
            {
                title = "New Title", titleToggle = true, starRating = 75, starRatingToggle = true,
                coverArt = new mainClass.coverData { mimeType = "image/jpeg", data = jpeg }, coverArtToggle = true,
                chapters = new[] { new mainClass.chapData { title = "Start" }, new mainClass.chapData { title = "End", duration = TimeSpan.FromSeconds(0.5) } },
                chaptersToggle = true
            });
            tags = mainClass.ReadWMVTags(file);
            Assert.Equal(new[] { "New Title", "Drama", "image/jpeg" }, new[] { tags.title, tags.genre, tags.coverArt.mimeType });
            Assert.Equal(75, tags.starRating);
            Assert.Equal(jpeg, tags.coverArt.data);
            // TimeSpan prints zero as "00:00:00" and 0.5 s as "00:00:00.5000000", so each string
            // pairs a chapter title with its duration.
            Assert.Equal(new[] { "Start 00:00:00", "End 00:00:00.5000000" }, tags.chapters.Select(c => c.title + " " + c.duration));
            // ffprobe, a separate reader, must find a chapter start at 0.5 s and a format duration
            // still at 1 s.
            var probe = Run("ffprobe", "-v quiet -show_format -show_chapters " + file);
            Assert.Contains("start_time=0.500000", probe);
            Assert.Contains("duration=1.000000", probe);

            // An empty genre with its toggle set reads back as null, while the title and cover,
            // toggled off here, stay.
            mainClass.WriteWMVTags(file, new mainClass.WMVTags { genre = "", genreToggle = true, chapters = new[] { new mainClass.chapData { title = "Only" } }, chaptersToggle = true });
            tags = mainClass.ReadWMVTags(file);
            Assert.Equal(new[] { "New Title", null }, new[] { tags.title, tags.genre });
            Assert.Equal(jpeg, tags.coverArt.data);
            Assert.Equal("Only", tags.chapters.Single().title);

            // The chapter toggle with no chapters clears the markers; the read may return null
            // chapters, hence the empty-array fallback.
            mainClass.WriteWMVTags(file, new mainClass.WMVTags { chaptersToggle = true });
            Assert.Empty(mainClass.ReadWMVTags(file).chapters ?? new mainClass.chapData[0]);
            File.Delete(file);
        }

        [Fact]
        public void NotAnAsfFileIsRefused()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "not an ASF file at all");
            Assert.Throws<WMVLibException>(() => mainClass.ReadWMVTags(file));
            File.Delete(file);
        }
    }
}
