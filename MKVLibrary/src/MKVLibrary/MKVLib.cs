/*
 * Reads and rewrites the metadata of a Matroska (EBML) file in place. OpenFile scans the top-level
 * elements and dispatches each ID through the Elements table to a processor, which records
 * offsets, Info fields and SeekHead entries until the first Cluster. It then follows a secondary
 * SeekHead, and FillTags decodes the Tags, Attachments and Chapters blocks into an MKVTags value.
 * Writing merges untoggled fields from the file and builds new Info, Tags, Attachments and
 * Chapters blocks as byte arrays. Each block goes over its old space padded by Voids or is
 * appended at the end, then the Segment size and SeekHead are rewritten. All state is static and
 * reset by OpenFile, so calls must not overlap.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Collections;
using System.Linq;

namespace MKVLibrary
{
    public class MKVLib
    {
        /// <summary>
        /// Indexes ProcessorFunctions; Max is only the array length, so a new processor needs its
        /// own value placed before Max and a delegate assigned in the static constructor.
        /// </summary>
        private enum EPIndex
        {
            ProcessSubElements, SkipElement, Void, Segment, SeekHead, Seek,
            SeekID, SeekPosition, Cluster, Info, TimecodeScale, Duration,
            MuxApp, WriteApp, Date, Title, SegUID, Max
        }

        /// <summary>
        /// Version string handed out by MKVGetVersion.
        /// </summary>
        const string Version = "1.0.15.0";

        /// <summary>
        /// Signature of every element processor: it is called with the reader at the first data
        /// byte and len set to the data size, and must leave the reader at the end of that data or
        /// set readComplete, because the calling loops decide when to stop purely from the stream
        /// position.
        /// </summary>
        private delegate void ElementProcessor(long len);

        /// <summary>
        /// Debug log target and its switch; every debug write is guarded by debugging, so debugFile
        /// is only touched when a dump file was opened for the current call.
        /// </summary>
        static StreamWriter debugFile;
        static bool debugging;

        /// <summary>
        /// Numeric ID taken from the latest SeekID; Seek clears it and SeekPosition reads it to
        /// choose which offset field gets the position, so a SeekID has to come before its
        /// SeekPosition inside each Seek.
        /// </summary>
        static long lastSeekID;
        /// <summary>
        /// The offset fields hold absolute file positions of an element's first ID byte, with -1
        /// meaning not found; OpenFile resets them before every scan, and ReplaceBlock treats -1 as
        /// the signal to append a new block at the file end.
        /// </summary>
        static long segmentOffset  = -1;
        static long segmentLength;
        /// <summary>
        /// Position just after the Segment's ID and size field; SeekPosition adds it to the
        /// relative positions stored in the file and CreateSeek subtracts it again when writing.
        /// </summary>
        static long segmentDataOffset = -1;
        static long seekHeadOffset = -1;
        static long secondarySeekHeadOffset = -1;
        static long chaptersOffset = -1;
        static long clustersOffset = -1;
        static long segmentInfoOffset = -1;
        /// <summary>
        /// Position of the Title's size field, two bytes after the element start, so WriteString
        /// can replace the size and text of an equal-length title in place.
        /// </summary>
        static long titleOffset = -1;
        static long tracksOffset = -1;
        static long attachmentsOffset = -1;
        /// <summary>
        /// Bytes taken by the ID and size field of the element GetID read last; processors subtract
        /// it from the current position to find their element's start, so they must use it before
        /// any nested GetID overwrites it.
        /// </summary>
        static long IDPlusLen;
        static long tagsOffset = -1;
        static long cuesOffset = -1;
        /// <summary>
        /// Void elements seen while reading (start offset and full length) and those made while
        /// writing; WriteData searches it from the end for room to move the Info block into.
        /// </summary>
        static List<voidSegment> voids = new List<voidSegment>();
        /// <summary>
        /// OpenFile sets it to 1,000,000 before each scan, so FillTags returns the duration
        /// unchanged for a file without a TimecodeScale element.
        /// </summary>
        static long timecodeScale;
        /// <summary>
        /// Nesting depth written at the start of each debug line.
        /// </summary>
        static int dumpLevel = 0;
        static string writingApp;
        static string muxingApp;
        static string title;

        /// <summary>
        /// Set by CreatePrimarySeekHead when all block entries fit in the primary SeekHead, which
        /// tells RewriteSeekHead to build no secondary one.
        /// </summary>
        static bool NoSecondarySeekNeeded;
        /// <summary>
        /// Each flag records whether the primary SeekHead holds an entry for its block or the block
        /// is absent; CreateSecondarySeekHead writes entries only for blocks whose flag is still
        /// false.
        /// </summary>
        static bool tagsWritten = false;
        static bool chaptersWritten = false;
        static bool clustersWritten = false;
        static bool segmentInfoWritten = false;
        static bool tracksWritten = false;
        static bool attachmentsWritten = false;
        static bool cuesWritten = false;
        /// <summary>
        /// Set by Cluster; every scan loop, including the nested ProcessSubElements loops, tests it
        /// so the whole descent unwinds at the first Cluster.
        /// </summary>
        static bool readComplete = false;
        /// <summary>
        /// True once the scan met an Info element directly; otherwise OpenFile reads Info through
        /// the offset a Seek gave.
        /// </summary>
        static bool infoRead = false;

        /// <summary>
        /// Elements currently being processed, pushed before each processor runs and popped after
        /// it returns, so Segment and SeekHead can read their own start offset and length from
        /// Last.
        /// </summary>
        static LinkedList<stackElement> backTrace = new LinkedList<stackElement>();

        /// <summary>
        /// Separate reader and writer streams on the same file; several methods move both to one
        /// position, reading a field through br and writing its new value through bw.
        /// </summary>
        static BinaryReader br;
        static BinaryWriter bw;

        /// <summary>
        /// Source of the value written in each attached file's 46AE element.
        /// </summary>
        static Random rand = new Random(Environment.TickCount);
        /// <summary>
        /// Shared UTF-8 encoding for titles, tag names and values, attachment names and chapter
        /// strings.
        /// </summary>
        static UTF8Encoding encoding = new UTF8Encoding();

        /// <summary>
        /// Created on first use by GenerateRandomLong for edition and chapter UIDs.
        /// </summary>
        static Random r;

        /// <summary>
        /// Raw bytes of whole Tag elements whose Targets carry a track UID; they are not decoded,
        /// and CreateTags appends them unchanged.
        /// </summary>
        static List<byte[]> listOfTags;
        /// <summary>
        /// Simple tags whose full name DecodeTag did not map to a field; CreateSimpleTags writes
        /// them back so they survive a rewrite.
        /// </summary>
        static List<tagData> listOfUnknownTags;
        /// <summary>
        /// One coverData per AttachedFile read by GetAttachments; CreateAttachments carries over
        /// the ones the caller did not replace.
        /// </summary>
        static ArrayList attachments = new ArrayList();

        /// <summary>
        /// Duration as stored in Info, in TimecodeScale units; durationLength keeps its byte width
        /// (4 or 8, 0 when absent) so WriteInfo writes it back at that width.
        /// </summary>
        public static double duration = 0;
        public static int durationLength = 0;
        /// <summary>
        /// Info date read as a raw unsigned number; WriteInfo does not write it back.
        /// </summary>
        public static long date;

        /// <summary>
        /// Edition UID used by CreateChapters; GetChapters clears it and takes the file's value,
        /// and CreateChapters draws a random one while it is 0.
        /// </summary>
        public static ulong ChapterEditionUID = 0;
        /// <summary>
        /// Read only when the element holds exactly 16 bytes; WriteInfo writes it back whenever it
        /// is not null.
        /// </summary>
        public static byte[] SegmentUID;
        
        /// <summary>
        /// Maps the hex ID text that GetID builds to a processor; only these IDs are handled, so
        /// every other element, such as Tracks, Tags, Chapters or Attachments, is passed over by
        /// SkipElement during the scan and found later through the SeekHead offsets.
        /// </summary>
        private static Dictionary<string, MKElement> Elements = new Dictionary<string, MKElement>()
        {
            {"1A45DFA3", new MKElement("1A45DFA3","EBML", EPIndex.SkipElement)},
            {"EC", new MKElement("EC","Void", EPIndex.Void)},
            {"1549A966", new MKElement("1549A966","Info", EPIndex.Info)},
            {"4489", new MKElement("4489","Duration", EPIndex.Duration)},
            {"2AD7B1", new MKElement("2AD7B1","TimecodeScale",EPIndex.TimecodeScale)},
            {"4D80", new MKElement("4D800","Muxing App",EPIndex.MuxApp)},
            {"5741", new MKElement("5741","WritingApp",EPIndex.WriteApp)},
            {"4461", new MKElement("4461","Date",EPIndex.Date)},
            {"7BA9", new MKElement("7BA9","Title",EPIndex.Title)},
            {"73A4", new MKElement("73A4","SegmentUID",EPIndex.SegUID)},
            {"18538067", new MKElement("18538067","Segment",EPIndex.Segment)},
            {"4DBB", new MKElement("4DBB","Seek",EPIndex.Seek)},
            {"114D9B74", new MKElement("114D9B74","SeekHead",EPIndex.SeekHead)},
            {"53AB", new MKElement("53AB","SeekID",EPIndex.SeekID)},
            {"53AC", new MKElement("53AC","SeekPosition",EPIndex.SeekPosition)},
            {"1F43B675", new MKElement("1F43B675","Cluster",EPIndex.Cluster)}
        };

        /// <summary>
        /// Table entry: ID text, label for debug output, and which processor handles the element.
        /// </summary>
        private struct MKElement
        {
            public string ID;
            public string FriendlyName;
            public EPIndex processor;

            public MKElement(string i, string fn, EPIndex ep)
            {
                ID = i;
                FriendlyName = fn;
                processor = ep;
            }
        }

        /// <summary>
        /// Result of GetID: ID text, file offset of the first ID byte, data length, and the byte
        /// widths of ID and size field, so a whole element spans IDLen + dsLen + len bytes from
        /// offset.
        /// </summary>
        private struct MKID
        {
            public string ID;
            public long offset;
            public long len;
            public int IDLen;
            public int dsLen;

            public MKID(string i, long o, long l, int idl, int d)
            {
                ID = i;
                offset = o;
                len = l;
                IDLen = idl;
                dsLen = d;
            }
        }

        /// <summary>
        /// Filled by the static constructor and indexed by EPIndex.
        /// </summary>
        private static ElementProcessor[] ProcessorFunctions =
            new ElementProcessor[(int)EPIndex.Max];

        /// <summary>
        /// Entry of backTrace holding an element's ID, data length and start offset.
        /// </summary>
        private struct stackElement
        {
            public string ID;
            public long len;
            public long offset;
            public bool HasChecksum;

            public stackElement(string i, long l, long o, bool b)
            {
                ID = i;
                len = l;
                offset = o;
                HasChecksum = b;
            }
        }

        /// <summary>
        /// In CreatePrimarySeekHead, a data length at which the SeekHead bytes can be cut, paired
        /// with the ID of the block whose Seek entry ends at that length (0 for the cut before any
        /// block entry).
        /// </summary>
        private struct elemWrittenStackElement
        {
            public int len;
            public long elemID;

            public elemWrittenStackElement(int i, long l)
            {
                len = i;
                elemID = l;
            }
        }

        /// <summary>
        /// Wires each EPIndex to its method; an EPIndex left unassigned stays null and would throw
        /// if an Elements entry pointed at it.
        /// </summary>
        static MKVLib()
        {
            Array.Resize(ref ProcessorFunctions, (int)EPIndex.Max);

            ProcessorFunctions[(int)EPIndex.ProcessSubElements]
                = new ElementProcessor(ProcessSubElements);
            ProcessorFunctions[(int)EPIndex.SkipElement]
                = new ElementProcessor(SkipElement);
            ProcessorFunctions[(int)EPIndex.Void]
                = new ElementProcessor(Void);

            ProcessorFunctions[(int)EPIndex.Segment]
                = new ElementProcessor(Segment);
            ProcessorFunctions[(int)EPIndex.Info]
                = new ElementProcessor(Info);
            ProcessorFunctions[(int)EPIndex.TimecodeScale]
                = new ElementProcessor(TimecodeScale);
            ProcessorFunctions[(int)EPIndex.Duration]
                = new ElementProcessor(Duration);
            ProcessorFunctions[(int)EPIndex.MuxApp]
                = new ElementProcessor(MuxApp);
            ProcessorFunctions[(int)EPIndex.WriteApp]
                = new ElementProcessor(WriteApp);
            ProcessorFunctions[(int)EPIndex.Date]
                = new ElementProcessor(Date);
            ProcessorFunctions[(int)EPIndex.Title]
                = new ElementProcessor(Title);
            ProcessorFunctions[(int)EPIndex.SegUID]
                = new ElementProcessor(SegUID);

            ProcessorFunctions[(int)EPIndex.SeekHead]
                = new ElementProcessor(SeekHead);
            ProcessorFunctions[(int)EPIndex.Seek]
                = new ElementProcessor(Seek);
            ProcessorFunctions[(int)EPIndex.SeekID]
                = new ElementProcessor(SeekID);
            ProcessorFunctions[(int)EPIndex.SeekPosition]
                = new ElementProcessor(SeekPosition);

            ProcessorFunctions[(int)EPIndex.Cluster]
                = new ElementProcessor(Cluster);
        }


        /// <summary>
        /// Parses a file without writing and returns its tags; dfn names an optional debug dump.
        /// The reader is closed in a finally block even when parsing throws, and a writer left open
        /// by an earlier WriteMKV is closed as well.
        /// </summary>
        public static MKVTags ReadMKVTags(string filename, string dfn = "")
        {
            MKVTags mkvTags = new MKVTags();

            // RaiseCustomException always throws, so a debug file that cannot be opened ends the
            // call with an MKVLibException.
            if (dfn != "")
            {
                try
                {
                    debugFile = new StreamWriter(dfn);
                    debugging = true;
                }
                catch (Exception e)
                {
                    RaiseCustomException("Could not open " + dfn
                        + " as a debug file: " + e.Message + ", debugging disabled.");
                }
            }
            else
                debugging = false;

            // Fresh collections so results from a previously read file do not leak into this one.
            attachments = new ArrayList();
            listOfTags = new List<byte[]>();
            listOfUnknownTags = new List<tagData>();

            try
            {
                // Cleared so the finally block only closes a reader that this call's OpenFile
                // created.
                br = null;
                mkvTags = OpenFile(filename, true);
            }

            finally
            {
                if (br != null)
                    br.Close();
            }

            if (bw != null)
                bw.Close();
            if (debugging)
                debugFile.Close();

            return mkvTags;
        }


        /// <summary>
        /// Rewrites tags, title, attachments and chapters in place: OpenFile reads the current
        /// state and opens a writer, MergeTags fills every untoggled field from that state, and
        /// WriteData writes the blocks and then the SeekHead. Returns true; failures surface as
        /// exceptions.
        /// </summary>
        public static bool WriteMKV(string filename, MKVTags tags, string dfn = "")
        {
            MKVTags oldTags;

            if (dfn != "")
            {
                try
                {
                    debugFile = new StreamWriter(dfn);
                    debugging = true;
                }
                catch (Exception e)
                {
                    RaiseCustomException("Could not open " + dfn
                        + " as a debug file: " + e.Message + ", debugging disabled.");
                }
            }
            else
                debugging = false;

            // Must run before WriteData, which relies on the offsets, voids, unknown tags and kept
            // track tags this read fills in.
            oldTags = OpenFile(filename, false);

            // After merging, every value the file already had is toggled, so CreateTags writes it
            // again instead of dropping it.
            MergeTags(ref tags, oldTags);

            WriteData(tags);

            br.Close();
            bw.Close();

            if (debugging)
                debugFile.Close();

            return true;
        }


        public static string MKVGetVersion()
        {
            return Version;
        }


        /// <summary>
        /// Passes over the data of an element the scan does not need.
        /// </summary>
        static void SkipElement(long len)
        {
            br.BaseStream.Seek(len, SeekOrigin.Current);
        }


        /// <summary>
        /// Records the Void (offset of its ID, total length including header) before skipping its
        /// data so WriteData can reuse the space. Example: with IDPlusLen 2, len 30 and the reader
        /// at 502, the Void is recorded at 500 with length 32.
        /// </summary>
        static void Void(long len)
        {
            voidSegment void1;

            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString() + "\tVoid\t"
                    + DecAndHex(br.BaseStream.Position - IDPlusLen) + "\t"
                    + DecAndHex(len + IDPlusLen));
            }

            void1.offset = br.BaseStream.Position - IDPlusLen;
            void1.len = len + IDPlusLen;
            voids.Add(void1);

            br.BaseStream.Seek(len, SeekOrigin.Current);
        }


        /// <summary>
        /// Walks the children of a container: the end bound is fixed from the parent's length
        /// before any child is read, and each child is pushed on backTrace, dispatched through
        /// Elements or skipped, then popped. The loop also stops when a Cluster sets readComplete.
        /// </summary>
        static void ProcessSubElements(long len)
        {
            long endOfSubElements = br.BaseStream.Position + len;
            MKID mkid;
            stackElement mkst;
            MKElement mke;
            ElementProcessor ep;

            dumpLevel++;

            // Termination depends on each processor consuming exactly its element's data.
            while (br.BaseStream.Position < endOfSubElements && !readComplete)
            {
                mkid = GetID();
                mkst = new stackElement(mkid.ID, mkid.len, mkid.offset, false);
                backTrace.AddLast(mkst);

                if (Elements.TryGetValue(mkid.ID, out mke))
                {
                    ep = ProcessorFunctions[(int)mke.processor];
                }
                else
                {
                    if (debugging)
                    {
                        debugFile.WriteLine(dumpLevel.ToString()
                            + "\t" + IDToString(mkid.ID) + "\t" + DecAndHex(mkid.offset) + "\t"
                            + DecAndHex(mkid.len + IDPlusLen));
                    }

                    ep = ProcessorFunctions[(int)EPIndex.SkipElement];
                }

                ep(mkid.len);
                backTrace.RemoveLast();
            }

            dumpLevel--;
        }


        /// <summary>
        /// Only the first Segment records its offsets and length; any later Segment is only walked
        /// for its children.
        /// </summary>
        static void Segment(long len)
        {
            stackElement mkst;

            if (segmentDataOffset == -1)
            {
                segmentDataOffset = br.BaseStream.Position;

                mkst = backTrace.Last.Value;
                segmentOffset = mkst.offset;

                // A declared size larger than the file is cut to the bytes left after the header,
                // e.g. a 10,000-byte file whose Segment data starts at 52 gets len 9,948.
                if (len > br.BaseStream.Length)
                {
                    if (debugging)
                    {
                        debugFile.WriteLine(dumpLevel.ToString() + "\tSegment\t"
                            + DecAndHex(segmentOffset) + "\t" + DecAndHex(mkst.len + IDPlusLen)
                            + "Error: the segment length is greater than the file length");
                    }
                    len = br.BaseStream.Length - br.BaseStream.Position;
                }

                segmentLength = len;

                if (debugging)
                {
                    debugFile.WriteLine(dumpLevel.ToString() + "\tSegment\t"
                        + DecAndHex(segmentOffset) + "\t"
                        + DecAndHex(mkst.len + IDPlusLen));
                }
            }

            ProcessSubElements(len);
        }


        /// <summary>
        /// Records where Info starts and marks it read, then walks its children, which fill
        /// timecodeScale, duration, the app names, date, title and SegmentUID.
        /// </summary>
        static void Info(long len)
        {
            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString()
                    + "\tInfo\t" + DecAndHex(br.BaseStream.Position - IDPlusLen) + "\t"
                    + DecAndHex(len + IDPlusLen));
            }

            // Taken before ProcessSubElements, whose GetID calls overwrite IDPlusLen.
            segmentInfoOffset = br.BaseStream.Position - IDPlusLen;
            infoRead = true;

            ProcessSubElements(len);
        }


        /// <summary>
        /// TimecodeScale as a big-endian unsigned number, e.g. 0F 42 40 gives 1,000,000.
        /// </summary>
        static void TimecodeScale(long len)
        {
            timecodeScale = ReadNumber(len);
        }


        /// <summary>
        /// Reads the big-endian float Duration: a 4-byte value is read as a float and every other
        /// length as an 8-byte double, with the bytes reversed into the order BitConverter uses on
        /// little-endian hosts.
        /// </summary>
        static void Duration(long len)
        {
            byte[] db;
            byte[] da;

            // Kept so WriteDuration can write the same width back.
            durationLength = (int)len;

            if (len == 4)
            {
                db = new byte[4];
                da = new byte[4];

                db = br.ReadBytes(4);
                da[0] = db[3];
                da[1] = db[2];
                da[2] = db[1];
                da[3] = db[0];
                duration = BitConverter.ToSingle(da, 0);
            }
            else
            {
                db = new byte[8];
                da = new byte[8];

                db = br.ReadBytes(8);
                da[0] = db[7];
                da[1] = db[6];
                da[2] = db[5];
                da[3] = db[4];
                da[4] = db[3];
                da[5] = db[2];
                da[6] = db[1];
                da[7] = db[0];
                duration = BitConverter.ToDouble(da, 0);
            }
        }


        static void MuxApp(long len)
        {
            muxingApp = ReadString(len);
        }


        static void WriteApp(long len)
        {
            writingApp = ReadString(len);
        }


        static void Date(long len)
        {
            date = ReadNumber(len);
        }


        /// <summary>
        /// Position minus IDPlusLen is the element start; the 2 added bytes are the Title ID.
        /// </summary>
        static void Title(long len)
        {
            titleOffset = br.BaseStream.Position - IDPlusLen + 2;
            title = ReadString(len);
        }


        /// <summary>
        /// Keeps the UID only when it is exactly 16 bytes, the size WriteInfo writes back.
        /// </summary>
        static void SegUID(long len)
        {
            if (len == 16)
                SegmentUID = br.ReadBytes(16);
        }


        /// <summary>
        /// The first SeekHead met is taken as the primary one, whose space RewriteSeekHead reuses;
        /// the Seek children of this and any later SeekHead are still processed and fill the offset
        /// fields.
        /// </summary>
        static void SeekHead(long len)
        {
            stackElement mkst;

            if (seekHeadOffset == -1)
            {
                mkst = backTrace.Last.Value;
                seekHeadOffset = mkst.offset;

                if (debugging)
                {
                    debugFile.WriteLine(dumpLevel.ToString()
                        + "\tSeekHead\t" + DecAndHex(mkst.offset) + "\t"
                        + DecAndHex(mkst.len + IDPlusLen));
                }
            }

            ProcessSubElements(len);
        }


        /// <summary>
        /// Clears lastSeekID so a Seek without a SeekID sets no offset.
        /// </summary>
        static void Seek(long len)
        {
            lastSeekID = 0;
            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString()
                    + "\tSeek\t" + DecAndHex(br.BaseStream.Position - 3) + "\t"
                    + DecAndHex(len + IDPlusLen));
            }

            ProcessSubElements(len);
        }


        /// <summary>
        /// Stores the ID as a number: bytes 15 49 A9 66 give 0x1549A966, which SeekPosition maps to
        /// the Info offset.
        /// </summary>
        static void SeekID(long len)
        {
            long pos = br.BaseStream.Position;
            lastSeekID = ReadNumber(len);

            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString()
                    + "\tSeekID\t" + DecAndHex(pos - 3) + "\t"
                    + DecAndHex(len + IDPlusLen) + "\tID: " + SeekIDToString(lastSeekID));
            }
        }


        /// <summary>
        /// Label for an ID in debug output; the text inside the parentheses is also what IDToString
        /// returns.
        /// </summary>
        static string SeekIDToString(long seekID)
        {
            switch (seekID)
            {
                case 0x114D9B74:
                    return "0X" + seekID.ToString("X") + " (Seek)";
                case 0x1549A966:
                    return "0X" + seekID.ToString("X") + " (Info)";
                case 0x1654AE6B:
                    return "0X" + seekID.ToString("X") + " (Tracks)";
                case 0x1941A469:
                    return "0X" + seekID.ToString("X") + " (Attachments)";
                case 0x1254C367:
                    return "0X" + seekID.ToString("X") + " (Tags)";
                case 0x1C53BB6B:
                    return "0X" + seekID.ToString("X") + " (Cues)";
                case 0x1043A770:
                    return "0X" + seekID.ToString("X") + " (Chapters)";
                case 0x1F43B675:
                    return "0X" + seekID.ToString("X") + " (Clusters)";
                case 0x4D80:
                    return "0X" + seekID.ToString("X") + " (Muxing App)";
                case 0x5741:
                    return "0X" + seekID.ToString("X") + " (Writing App)";
                case 0x4461:
                    return "0X" + seekID.ToString("X") + " (Date UTC)";
                case 0x7BA9:
                    return "0X" + seekID.ToString("X") + " (Title)";
                case 0x73A4:
                    return "0X" + seekID.ToString("X") + " (Segment UID)";
            }

            return "0X" + seekID.ToString("X") + " (Unknown)";
        }


        /// <summary>
        /// Parses the hex ID text and returns the label between the parentheses of SeekIDToString's
        /// result, e.g. "1654AE6B" gives "Tracks"; text that is not hex gives "Invalid ID: "
        /// followed by the text.
        /// </summary>
        static string IDToString(string ID)
        {
            long l = 0;

            if (long.TryParse(ID, System.Globalization.NumberStyles.AllowHexSpecifier, 
                System.Globalization.CultureInfo.CurrentCulture, out l))
            {

                string ss = SeekIDToString(l);
                int pos = ss.IndexOf("(");

                if (pos != -1)
                    return ss.Substring(pos + 1, ss.Length - pos - 2);

                return "Invalid ID: " + ID;
            }

            return "Invalid ID: " + ID;
        }


        /// <summary>
        /// Turns the stored relative position into an absolute offset and files it under the block
        /// named by lastSeekID; a Seek met before the Segment header throws because the base offset
        /// is not yet known.
        /// </summary>
        static void SeekPosition(long len)
        {
            long pos;
            long value;

            if (segmentDataOffset == -1)
            {
                RaiseCustomException("Seek found before Segment Element");
            }

            pos = br.BaseStream.Position - 3;

            value = ReadNumber(len);

            // Positions past the Segment's data are ignored and leave the offset unchanged.
            if (value > segmentLength)
                return;

            // Relative to the Segment data: a stored 4,000 with segmentDataOffset 52 becomes
            // 4,052.
            value = value + segmentDataOffset;

            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString() + "\tSeek Position\t" + DecAndHex(pos) + "\t"
                    + DecAndHex(len + IDPlusLen) + "\t" + DecAndHex(value));
            }

            // Any ID not listed here sets no offset.
            switch (lastSeekID)
            {
                case 0x114D9B74:
                    secondarySeekHeadOffset = value;
                    break;
                case 0x1549A966:
                    segmentInfoOffset = value;
                    break;
                case 0x1654AE6B:
                    tracksOffset = value;
                    break;
                case 0x1941A469:
                    attachmentsOffset = value;
                    break;
                case 0x1254C367:
                    tagsOffset = value;
                    break;
                case 0x1C53BB6B:
                    cuesOffset = value;
                    break;
                case 0x1043A770:
                    chaptersOffset = value;
                    break;
                case 0x1F43B675:
                    clustersOffset = value;
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// Ends the scan at the first Cluster without reading its data; blocks after the clusters
        /// are only reachable through SeekHead entries, so a Cluster before any SeekHead is an
        /// error.
        /// </summary>
        static void Cluster(long len)
        {
            if (seekHeadOffset == -1)
            {
                RaiseCustomException("No SeekHead before first cluster");
            }
            readComplete = true;
        }


        /// <summary>
        /// Number in decimal and in at least four hex digits for debug lines, e.g. 300 gives
        /// "300(0X012C)".
        /// </summary>
        static string DecAndHex(int num)
        {
            return num.ToString() + "(0X" + num.ToString("X4") + ")";
        }


        static string DecAndHex(long num)
        {
            return num.ToString() + "(0X" + num.ToString("X4") + ")";
        }
        

        /// <summary>
        /// Resets all static state, opens the file (with a writer too unless readOnly) and scans
        /// top-level elements up to the first Cluster. It then follows a secondary SeekHead and
        /// reads an Info reached only by Seek. It checks that a Segment exists and that the primary
        /// SeekHead has room for at least the Seek to a secondary one, then decodes the tags.
        /// </summary>
        static MKVTags OpenFile(string filename, bool readOnly)
        {
            clustersOffset = -1;
            segmentDataOffset = -1;
            segmentOffset = -1;
            secondarySeekHeadOffset = -1;
            seekHeadOffset = -1;
            titleOffset = -1;
            cuesOffset = -1;
            tagsOffset = -1;
            attachmentsOffset = -1;
            tracksOffset = -1;
            segmentInfoOffset = -1;
            chaptersOffset = -1;

            clustersWritten = false;
            chaptersWritten = false;
            tagsWritten = false;

            long endofFile;

            MKID mkid;
            MKElement mkelem;

            stackElement mkst;
            ElementProcessor ep;

            NoSecondarySeekNeeded = false;
            cuesWritten = false;
            attachmentsWritten = false;
            tracksWritten = false;
            segmentInfoWritten = false;

            segmentDataOffset = -1;

            // Default scale used when the file has no TimecodeScale.
            timecodeScale = 1000000;
            readComplete = false;
            infoRead = false;

            backTrace = new LinkedList<stackElement>();

            voids = new List<voidSegment>();
            listOfTags = new List<byte[]>();
            listOfUnknownTags = new List<tagData>();

            title = muxingApp = writingApp = "";
            duration = durationLength = 0;
            SegmentUID = null;

            // FileShare.ReadWrite lets the reader and the writer below hold the same file at once.
            br = new BinaryReader(File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite));
            if (!readOnly)
            {
                bw = new BinaryWriter(File.Open(filename, FileMode.Open, FileAccess.Write, FileShare.ReadWrite));
            }

            endofFile = br.BaseStream.Length;

            // Same dispatch as ProcessSubElements, bounded by the end of the file instead of a
            // parent element.
            while (br.BaseStream.Position < endofFile && !readComplete)
            {
                mkid = GetID();
                mkst = new stackElement(mkid.ID, mkid.len, mkid.offset, false);
                backTrace.AddLast(mkst);

                if (Elements.TryGetValue(mkid.ID, out mkelem))
                {
                    ep = ProcessorFunctions[(int)mkelem.processor];
                }
                else
                {
                    if (debugging)
                    {
                        debugFile.WriteLine(dumpLevel.ToString() + "\t"
                            + mkelem.FriendlyName + "\t" + DecAndHex(mkid.offset) + "\t" + DecAndHex(mkid.len));
                    }

                    ep = ProcessorFunctions[(int)EPIndex.SkipElement];
                }

                ep(mkid.len);
                backTrace.RemoveLast();
            }

            // A secondary SeekHead is only scanned when it lies past where the first scan stopped;
            // the scan from there also stops at a Cluster.
            if (secondarySeekHeadOffset > br.BaseStream.Position)
            {
                br.BaseStream.Seek(secondarySeekHeadOffset, SeekOrigin.Begin);

                // Cleared because the first scan ended with readComplete set.
                readComplete = false;
                while (br.BaseStream.Position < endofFile && !readComplete)
                {
                    mkid = GetID();
                    mkst = new stackElement(mkid.ID, mkid.len, mkid.offset, false);
                    backTrace.AddLast(mkst);

                    if (Elements.TryGetValue(mkid.ID, out mkelem))
                    {
                        ep = ProcessorFunctions[(int)mkelem.processor];
                    }
                    else
                    {
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\t"
                                + mkelem.FriendlyName + "\t" + DecAndHex(mkid.offset) + "\t" + DecAndHex(mkid.len));
                        }

                        ep = ProcessorFunctions[(int)EPIndex.SkipElement];
                    }

                    ep(mkid.len);
                    backTrace.RemoveLast();
                }
            }

            //an Info written after the clusters is found only through the SeekHead: read it there
            if (!infoRead && segmentInfoOffset != -1)
            {
                // GetID reads the Info header first so IDPlusLen and len describe it when Info
                // runs.
                br.BaseStream.Seek(segmentInfoOffset, SeekOrigin.Begin);
                mkid = GetID();
                readComplete = false;
                Info(mkid.len);
            }

            if (segmentOffset == -1)
            {
                RaiseCustomException("No Segment Element in file.");
            }

            // Measures the primary SeekHead plus the Voids directly after it; with writing false,
            // CreatePrimarySeekHead changes no bytes in the file and returns null when even the
            // Seek to a secondary SeekHead would not fit.
            long collapsedLen = GetCollapsedBlockSize(seekHeadOffset);
            byte[] seekHead = CreatePrimarySeekHead(secondarySeekHeadOffset, collapsedLen, false);

            if (seekHead == null)
                RaiseCustomException("SeekHead not large enough for Seek to secondary SeekHead");

            // Decodes Tags, Attachments and Chapters from the offsets just gathered.
            return FillTags(readOnly);
        }


        /// <summary>
        /// Single throw point for library errors.
        /// </summary>
        static void RaiseCustomException(string message)
        {
            throw new MKVLibException(message);
        }


        /// <summary>
        /// Writes a size field and the UTF-8 text at pos. With newBlock false, PutDataSize keeps
        /// the width of the size field already at pos, so the element keeps its length when the
        /// text byte count is unchanged.
        /// </summary>
        static void WriteString(long pos, string s, bool newBlock = true)
        {
            byte[] da;
            UTF8Encoding ue = new UTF8Encoding();

            bw.BaseStream.Position = pos;

            da = ue.GetBytes(s.ToCharArray());

            PutDataSize(da.Length, newBlock);
            bw.Write(da);
        }


        /// <summary>
        /// Writes the Duration size field and value at the writer's position using the width read
        /// from the file, reversing BitConverter's bytes into big-endian order; nothing is written
        /// when durationLength is neither 4 nor 8.
        /// </summary>
        static void WriteDuration()
        {
            byte[] ba;

            if (durationLength == 4)
            {
                ba = BitConverter.GetBytes((float)duration);
            }
            else if (durationLength == 8)
            {
                ba = BitConverter.GetBytes(duration);
            }
            else
                return;

            byte[] newBa = new byte[ba.Length];
            int j = ba.Length - 1;

            for (int i = 0; i < ba.Length; i++)
            {
                newBa[j--] = ba[i];
            }

            PutDataSize(durationLength, true);
            bw.Write(newBa);
        }


        /// <summary>
        /// A null value writes neither ID nor data; an empty string still writes the ID with a zero
        /// size field (0x80).
        /// </summary>
        static void SafeWriteString(byte[] ID, string s)
        {
            if (s == null)
                return;

            bw.Write(ID);
            WriteString(bw.BaseStream.Position, s);
        }


        /// <summary>
        /// Writes a complete Info element at offset, with -1 meaning the end of the file.
        /// Overwriting the current Info keeps its size field width; any other place gets a fresh
        /// header with a three-byte size field. Children follow in the order TimecodeScale,
        /// MuxingApp, WritingApp, Duration, Title and SegmentUID; then the size field is filled in
        /// and, when the old bytes are reused, what is left of them becomes a Void.
        /// </summary>
        static void WriteInfo(string newTitle, long offset)
        {
            long leftoverLength, sizeFieldLength, infoDataSize;
            byte[] ba;
            MKID mki = new MKID();
            int origdslen = 0;
            bool appendNewInfo = false;

            // Appending: the new Info starts at the current file length.
            if (offset == -1)
            {
                appendNewInfo = true;
                offset = bw.BaseStream.Length;
            }
            else
            {
                // Reads the header already at offset, which is either the old Info or a Void
                // chosen to hold the new one; its total length bounds what may be written there.
                br.BaseStream.Position = offset;
                mki = GetID();
                origdslen = mki.dsLen;
            }

            if (offset != segmentInfoOffset)
            {
                // Info ID followed by a three-byte size field holding zero, filled in at the end
                // once the data length is known.
                ba = new byte[] { 0x15, 0x49, 0xA9, 0x66, 32, 0, 0 };
                bw.BaseStream.Position = offset;
                bw.Write(ba);
                sizeFieldLength = 3;
            }
            else
            {
                // In place, the old size field is reused, so data starts after the four ID bytes
                // and that field.
                sizeFieldLength = origdslen;
                bw.BaseStream.Position = offset + 4 + sizeFieldLength;
            }

            ba = new byte[] { 0x2A, 0xD7, 0xB1 };
            bw.Write(ba);
            // TimecodeScale with the fewest bytes: 1,000,000 needs 3, giving 2A D7 B1 83 0F 42 40.
            int count = GetDataSizeLength(timecodeScale);
            PutDataSize(count, true);
            bw.Write(NumberToByteArray(timecodeScale, count));

            SafeWriteString(new byte[] { 0x4D, 0x80 }, muxingApp);
            SafeWriteString(new byte[] { 0x57, 0x41 }, writingApp);

            // The Duration ID is written only when the file had a Duration; WriteDuration then
            // writes its size and value.
            ba = new byte[] { 0x44, 0x89 };
            if (durationLength != 0)
                bw.Write(ba);
            WriteDuration();

            //write new title

            SafeWriteString(new byte[] { 0x7B, 0xA9 }, newTitle);

            //write segment uid.  Technically, this shouldn't be here, but other than the
            //seekhead, there is nowhere prescribed for it to go.
            if (SegmentUID != null)
            {
                // SegmentUID ID, size 16 and the 16 bytes kept from the read.
                ba = new byte[] { 0x73, 0xA4 };
                bw.Write(ba);
                PutDataSize(16, true);
                bw.Write(SegmentUID);
            }
            //Compute the difference between the size of the original block and our new block

            long newEnd = bw.BaseStream.Position;

            if (!appendNewInfo)
            {
                // Leftover is the old element's total length minus what the new one used: an old
                // 200-byte element and a new one ending 150 bytes past offset leave a 50-byte Void
                // at newEnd.
                infoDataSize = bw.BaseStream.Position - offset - 4 - sizeFieldLength;
                leftoverLength = (mki.len + mki.IDLen + mki.dsLen) - bw.BaseStream.Position + offset;

                CreateVoid(newEnd, leftoverLength, true);
            }
            else
                infoDataSize = bw.BaseStream.Position - offset - 7;

            // Back to the size field; PutDataSize with newBlock false keeps that field's width. An
            // appended Info's data size is what follows its 4 ID bytes and 3-byte size field,
            // hence the 7 subtracted above.
            bw.BaseStream.Position = offset + 4;
            PutDataSize(infoDataSize, false);

            // Leaves the writer at the end of the new Info.
            bw.BaseStream.Position = newEnd;

            // The SeekHead rewrite picks up this offset.
            segmentInfoOffset = offset;
        }


        /// <summary>
        /// Applies the merged tags in a fixed order: title (moving Info if needed), Tags,
        /// Attachments, then Chapters. Each replaced block either fits its old space or is
        /// appended, and appended bytes are summed into segmentLengthGrowth. The Segment size is
        /// then grown once, and the SeekHead is rebuilt last because it must point at the final
        /// offsets.
        /// </summary>
        static void WriteData(MKVTags tags)
        {
            byte[] blockData;
            long len;
            long extraLength;
            int fieldLen;
            MKID mki = new MKID();
            bool foundVoid = false;
            voidSegment insertedVoid = new voidSegment();

            clustersWritten = false;
            chaptersWritten = false;
            tagsWritten = false;
            NoSecondarySeekNeeded = false;
            cuesWritten = false;
            attachmentsWritten = false;
            tracksWritten = false;
            segmentInfoWritten = false;

            long segmentLengthGrowth = 0;
            extraLength = 0;

            //Check for title
            if (tags.name != null)
            {
                // Byte counts decide the path: an equal count rewrites only the Title in place; a
                // count at least 3 shorter rewrites Info in place with a Void after it; anything
                // else, or no title yet, moves Info.
                int nameLen = encoding.GetByteCount(tags.name), titleLen = encoding.GetByteCount(title ?? "");
                if (titleOffset != -1 && nameLen == titleLen)
                    WriteString(titleOffset, tags.name, false);
                else if (titleOffset != -1 && nameLen + 3 <= titleLen)
                {
                    WriteInfo(tags.name, segmentInfoOffset);
                }
                else
                {
                    //title is not the same — write a new Info
                    br.BaseStream.Position = segmentInfoOffset;
                    // The old Info is voided whole, and len becomes its estimated new size: the
                    // old size plus the change in title bytes, or plus a new Title's ID, size
                    // field and text. Example: a 120-byte Info whose 10-byte title becomes 25
                    // bytes needs about 135.
                    mki = GetID();
                    len = mki.len + mki.dsLen + mki.IDLen;
                    bw.BaseStream.Position = segmentInfoOffset;

                    CreateVoid(segmentInfoOffset, len, true);

                    if (titleOffset == -1)
                        len += (nameLen + 2 + GetDataSizeLength(nameLen));
                    else
                        len += nameLen - titleLen;

                    insertedVoid.offset = 0;

                    // Newest Voids first; the first one at least 4 bytes longer than the estimate
                    // is used.
                    for (int i = voids.Count - 1; i >= 0; i--)
                    {
                        voidSegment void1 = voids[i];

                        //the new Info's size field may take 2 bytes more, and the Void left after it at least 2
                        if (void1.len >= len + 4)
                        {
                            foundVoid = true;
                            insertedVoid = void1;

                            break;
                        }
                    }

                    // No Void is big enough, so Info is appended, and all bytes from its new
                    // offset to the file end count as Segment growth.
                    if (!foundVoid)
                    {
                        bw.BaseStream.Seek(0, SeekOrigin.End);
                        WriteInfo(tags.name, -1);
                        extraLength = (bw.BaseStream.Length - segmentInfoOffset);
                        segmentLengthGrowth += extraLength;
                    }
                    else
                    {
                        // Removed so a later search cannot pick the same space; WriteInfo writes a
                        // fresh header there and turns the rest of the Void into a new one.
                        voids.Remove(insertedVoid);
                        WriteInfo(tags.name, insertedVoid.offset);
                    }
                }
            }

            // A Tags block under 16 bytes holds only the fixed Targets and no value: the empty
            // simple Tag is 10 bytes and the Tags header adds 5, giving 15, so any existing Tags
            // element becomes a Void and leaves the SeekHead.
            blockData = CreateTags(tags);
            if (blockData == null || blockData.Length < 16)
            {
                if (tagsOffset != -1)
                {
                    br.BaseStream.Position = tagsOffset;
                    mki = GetID();
                    CreateVoid(tagsOffset, mki.dsLen + mki.IDLen + mki.len, false);
                    tagsOffset = -1;
                }
            }
            else
            {
                // Adds the bytes appended at the file end, which is 0 when the new block fit in
                // place.
                segmentLengthGrowth += ReplaceBlock(ref tagsOffset, blockData);

                if (debugging)
                    debugFile.WriteLine("tags increase segment by " + DecAndHex(segmentLengthGrowth));
            }

            // Attachments are touched only when cover art or the Kodi NFO is toggled. When the
            // file has an Attachments element and neither the caller's cover art nor NFO has data,
            // the whole element, other attached files included, becomes a Void.
            if (tags.coverArtToggle || tags.KodiNFOToggle)
            {
                if (attachmentsOffset != -1)
                {
                    if (tags.coverArt.data != null || tags.KodiNFO.data != null)
                    {
                        blockData = CreateAttachments(tags);

                        if (debugging)
                            debugFile.WriteLine("Writing attachments at " + DecAndHex(attachmentsOffset)
                                + " with length " + DecAndHex(blockData.Length));

                        extraLength = ReplaceBlock(ref attachmentsOffset, blockData);
                        segmentLengthGrowth += extraLength;

                        if (debugging)
                            debugFile.WriteLine("attachments increase segment by " + DecAndHex(extraLength));
                    }
                    else
                    {
                        if (debugging)
                            debugFile.WriteLine("Deleting attachments at " + DecAndHex(attachmentsOffset));

                        // Skips the four ID bytes to read the size; the total is ID plus size
                        // field plus data.
                        br.BaseStream.Seek(attachmentsOffset + 4, SeekOrigin.Begin);
                        len = GetDataSize(out fieldLen);
                        len = len + 4 + fieldLen;

                        CreateVoid(attachmentsOffset, len, false);
                        attachmentsOffset = -1;
                    }
                }
                else if (tags.coverArt.data != null || tags.KodiNFO.data != null)
                {
                    if (debugging)
                        debugFile.WriteLine("Creating a new attachment at " + DecAndHex(attachmentsOffset));

                    // No Attachments yet: attachmentsOffset is -1, so ReplaceBlock appends the
                    // block at the end and sets the offset.
                    blockData = CreateAttachments(tags);
                    extraLength = ReplaceBlock(ref attachmentsOffset, blockData);
                    segmentLengthGrowth += extraLength;

                    if (debugging)
                        debugFile.WriteLine("attachments increase segment by " + DecAndHex(extraLength));
                }
            }

            // Chapters follow the same rules: toggled with no chapters deletes an existing block;
            // otherwise the block is rebuilt or created.
            if (tags.chaptersToggle)
            {
                if (chaptersOffset != -1)
                {
                    if (tags.chapters == null || tags.chapters.Length == 0)
                    {
                        if (debugging)
                            debugFile.WriteLine("Deleting chapters at " + DecAndHex(chaptersOffset));

                        br.BaseStream.Seek(chaptersOffset + 4, SeekOrigin.Begin);
                        len = GetDataSize(out fieldLen);
                        len = len + 4 + fieldLen;

                        CreateVoid(chaptersOffset, len, false);
                        chaptersOffset = -1;
                    }
                    else
                    {
                        if (debugging)
                            debugFile.WriteLine("Replacing chapters at " + DecAndHex(chaptersOffset));

                        blockData = CreateChapters(tags.chapters);

                        extraLength = ReplaceBlock(ref chaptersOffset, blockData);
                        segmentLengthGrowth += extraLength;

                        if (debugging)
                            debugFile.WriteLine("chapters increase segment by " + DecAndHex(extraLength));
                    }
                }
                else if (tags.chapters != null && tags.chapters.Length != 0)
                {
                    if (debugging)
                        debugFile.WriteLine("Creating new chapters at " + DecAndHex(chaptersOffset));

                    blockData = CreateChapters(tags.chapters);
                    extraLength = ReplaceBlock(ref chaptersOffset, blockData);
                    segmentLengthGrowth += extraLength;

                    if (debugging)
                        debugFile.WriteLine("chapters increase segment by " + DecAndHex(extraLength));
                }
            }

            // One size update for all appended bytes; IncreaseSegmentSize returns at once when
            // nothing grew.
            IncreaseSegmentSize(segmentLengthGrowth);

            RewriteSeekHead();
        }


        /// <summary>
        /// Rebuilds the primary SeekHead in the space of the old one plus the Voids right after it,
        /// and writes a Void over any leftover bytes. When not every entry fitted, it appends a
        /// secondary SeekHead and grows the Segment by that block's size. A file with no SeekHead
        /// throws.
        /// </summary>
        static void RewriteSeekHead()
        {
            byte[] ba = new byte[8];
            long diff, origsize;
            long offsetAdjustment = 0;

            if (seekHeadOffset != -1)
            {
                if (debugging)
                    debugFile.WriteLine("Trying to expand seekhead");

                while (ExpandBlock(seekHeadOffset));

                // ExpandBlock has turned the old SeekHead and its trailing Voids into one Void;
                // that Void's total size is the space the new primary may fill.
                origsize = GetCollapsedBlockSize(seekHeadOffset);

                if (debugging)
                {
                    debugFile.WriteLine("Primary seekhead size: " + DecAndHex(origsize));
                }

                // With writing true, this also voids an old secondary SeekHead and sets the
                // Written flags that decide which entries go to the secondary.
                byte[] primarySeekHead = CreatePrimarySeekHead(secondarySeekHeadOffset, origsize, true);
                if (primarySeekHead == null)
                {
                    if (debugging)
                    {
                        debugFile.WriteLine("Shouldn't be here, no room in the primary for even a secondary");
                    }
                }
                else
                {
                    if (debugging)
                        debugFile.WriteLine("Writing out primary seekhead at " + DecAndHex(seekHeadOffset));

                    bw.BaseStream.Seek(seekHeadOffset, SeekOrigin.Begin);

                    // Fills the two placeholder size bytes; CreateDataSizeField returns the low
                    // byte first, so index 1 goes first. Example: 58 data bytes give 0x403A,
                    // written as 40 3A.
                    ba = CreateDataSizeField(primarySeekHead.Length - 6, 2);
                    primarySeekHead[4] = ba[1];
                    primarySeekHead[5] = ba[0];
                    bw.Write(primarySeekHead);

                    // CreatePrimarySeekHead leaves either no spare bytes or at least 3, enough for
                    // a Void header.
                    origsize -= primarySeekHead.Length;

                    if (origsize > 0)
                    {
                        if (debugging)
                            debugFile.WriteLine("Creating a void at " + DecAndHex(bw.BaseStream.Position)
                                + " for len " + DecAndHex(origsize));

                        CreateVoid(bw.BaseStream.Position, origsize, true);
                    }

                    // Entries flagged false go into the secondary; since the primary build set
                    // secondarySeekHeadOffset to -1, ReplaceBlock appends the block at the file
                    // end, the position the primary's Seek was computed from.
                    if (!NoSecondarySeekNeeded)
                    {
                        primarySeekHead = CreateSecondarySeekHead(offsetAdjustment);

                        diff = primarySeekHead.Length - 6;

                        ba = CreateDataSizeField(diff, 2);
                        primarySeekHead[4] = ba[1];
                        primarySeekHead[5] = ba[0];

                        //If the secondary exists and has changed in size, write it out as a void and write
                        //it again at a new location
                        if (debugging)
                            debugFile.WriteLine("Creating a secondary seekhead at " + DecAndHex(secondarySeekHeadOffset));

                        //The logic here is the same as the logic for tags, attachments, etc.               
                        diff = ReplaceBlock(ref secondarySeekHeadOffset, primarySeekHead);

                        // The appended secondary lies inside the Segment, so its length is added
                        // to the Segment size.
                        if (segmentOffset != -1)
                        {
                            if (debugging)
                                debugFile.WriteLine("Increase the size of the parent by " + DecAndHex(diff));
                            IncreaseSegmentSize(diff);
                        }
                    }
                }
            }
            else
            {
                RaiseCustomException("No SeekHead Element");
            }

            bw.Flush();
        }


        /// <summary>
        /// Called after each Seek entry is added. An exact fit marks the entry written and stops.
        /// Leaving fewer than 3 spare bytes cuts data back to len, the length before this entry,
        /// marks it unwritten and stops. Otherwise len moves past the entry and adding continues;
        /// e.g. with maxSize 100, adding stops once data passes 97 bytes.
        /// </summary>
        static bool CheckSeekLength(ref bool written, ref List<byte> data, long maxSize,
            ref int len)
        {
            if (data.Count == maxSize)
            {
                written = true;
                if (debugging)
                    debugFile.WriteLine("data is exactly the correct length: " + DecAndHex(data.Count));

                return true;
            }
            if (data.Count > maxSize - 3)
            {
                data.RemoveRange(len, data.Count - len);
                if (debugging)
                    debugFile.WriteLine("data was too large: " + DecAndHex(data.Count));

                written = false;

                return true;
            }

            len = data.Count;
            written = true;

            return false;
        }


        static byte[] CreatePrimarySeekHead(long secondaryOffset,long maxSize, bool writing)
        {
            List<byte> data = new List<byte>();
            int len, oldLen;
            Stack<elemWrittenStackElement> stack = new Stack<elemWrittenStackElement>();
            var se = new elemWrittenStackElement(0, 0);

            // No primary space is treated as unlimited room.
            if (maxSize == 0)
            {
                NoSecondarySeekNeeded = true;

                if (debugging)
                    debugFile.WriteLine("There wasn't a PrimarySeekHead");

                maxSize = long.MaxValue;
            }

            NoSecondarySeekNeeded = false;

            while (true)
            {
                // SeekHead ID, then two zero bytes holding the place of a fixed two-byte size
                // field.
                data.Add(0x11);
                data.Add(0x4D);
                data.Add(0x9B);
                data.Add(0x74);
                data.Add(0x00);    //Pad these two bytes for now, we'll
                data.Add(0x00);    //write an accurate length at the end

                if (!NoSecondarySeekNeeded)
                {
                    len = 0;

                    //if there was an old secondary seekhead void it
                    if (secondarySeekHeadOffset != -1)
                    {
                        // On a real write the old secondary SeekHead becomes a Void and is
                        // forgotten, since a new one will be appended.
                        if (writing)
                        {
                            if (debugging)
                                debugFile.WriteLine("There was already a secondary seek at " + DecAndHex(secondarySeekHeadOffset)
                                    + " so I'm going to get rid of it");

                            CreateVoid(secondarySeekHeadOffset, GetCollapsedBlockSize(secondaryOffset), false);
                            secondarySeekHeadOffset = -1;
                        }
                    }

                    // The new secondary will be appended, so its position is the current file
                    // length; CreateSeek stores it relative to the Segment data.
                    secondaryOffset = br.BaseStream.Length;
                    CreateSeek(ref data, 0x114D9B74, secondaryOffset);

                    oldLen = data.Count - len;

                    maxSize += oldLen;
                }
                else
                {
                    if (debugging)
                        debugFile.WriteLine("Everything fits in the Primary seekhead");

                    secondaryOffset = -1;
                    oldLen = 0;
                }

                if (data.Count == maxSize)
                {
                    return data.ToArray();
                }

                if (data.Count > maxSize - 3)
                {
                    if (debugging)
                        debugFile.WriteLine("Couldn't even fit the seek to the secondary in the primary");

                    return null;
                }

                // Absent blocks count as written, so no entry for them reaches the secondary
                // SeekHead.
                if (tagsOffset == -1)
                    tagsWritten = true;

                if (attachmentsOffset == -1)
                    attachmentsWritten = true;

                if (chaptersOffset == -1)
                    chaptersWritten = true;

                if (segmentInfoOffset == -1)
                    segmentInfoWritten = true;

                if (tracksOffset == -1)
                    tracksWritten = true;

                if (cuesOffset == -1)
                    cuesWritten = true;

                if (clustersOffset == -1)
                    clustersWritten = true;

                // First cut point: the SeekHead with no block entries.
                len = data.Count;

                stack.Push(new elemWrittenStackElement(len, 0));

                if (tagsOffset != -1)
                {
                    CreateSeek(ref data, 0x1254C367, tagsOffset);
                }

                if (CheckSeekLength(ref tagsWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                stack.Push(new elemWrittenStackElement(len, 0x1254C367));

                if (attachmentsOffset != -1)
                {
                    CreateSeek(ref data, 0x1941A469, attachmentsOffset);
                }

                if (CheckSeekLength(ref attachmentsWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                stack.Push(new elemWrittenStackElement(len, 0x1941A469));

                if (chaptersOffset != -1)
                {
                    CreateSeek(ref data, 0x1043A770, chaptersOffset);
                }

                if (CheckSeekLength(ref chaptersWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                stack.Push(new elemWrittenStackElement(len, 0x1043A770));

                if (segmentInfoOffset != -1)
                {
                    CreateSeek(ref data, 0x1549A966, segmentInfoOffset);
                }

                if (CheckSeekLength(ref segmentInfoWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                stack.Push(new elemWrittenStackElement(len, 0x1549A966));

                if (tracksOffset != -1)
                {
                    CreateSeek(ref data, 0x1654AE6B, tracksOffset);
                }

                if (CheckSeekLength(ref tracksWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                stack.Push(new elemWrittenStackElement(len, 0x1654AE6B));

                if (cuesOffset != -1)
                {
                    CreateSeek(ref data, 0x1C53BB6B, cuesOffset);
                }

                if (CheckSeekLength(ref cuesWritten, ref data, maxSize, ref len))
                {
                    break;
                }

                // Reached only in the second pass, when every entry fitted without a Seek to a
                // secondary SeekHead.
                if (NoSecondarySeekNeeded)
                {
                    return data.ToArray();
                }

                maxSize -= oldLen;
                NoSecondarySeekNeeded = true;
                data = new List<byte>();
            }

            if (debugging)
                debugFile.WriteLine("Everything didn't fit in the primary, start trimming until it does");

            // Removes the allowance for the secondary entry before cut points are compared.
            maxSize -= oldLen;

            // Pops cut points from the longest down; each one that overflows or leaves only 1 or 2
            // spare bytes drops the entry ending there and clears its Written flag, so the
            // secondary takes that entry.
            while (stack.Count > 0)
            {
                se = stack.Pop();

                if (se.len == maxSize
                    || se.len < maxSize - 3)
                    break;

                switch (se.elemID)
                {
                    case 0x1043A770:
                        chaptersWritten = false;
                        break;
                    case 0x1254C367:
                        tagsWritten = false;
                        break;
                    case 0x1549A966:
                        segmentInfoWritten = false;
                        break;
                    case 0x1654AE6B:
                        tracksWritten = false;
                        break;
                    case 0x1941A469:
                        attachmentsWritten = false;
                        break;
                    case 0x1C53BB6B:
                        cuesWritten = false;
                        break;
                    default:
                        break;
                }
            }

            // Nothing built at all is an error.
            if (data.Count == 0)
            {
                RaiseCustomException("Couldn't fit data into Primary SeekHead");
            }

            // Cuts the bytes back to the chosen cut point.
            data.RemoveRange(se.len, data.Count - se.len);
            return data.ToArray();
        }


        /// <summary>
        /// Builds the secondary SeekHead from every present block whose Written flag is false,
        /// including Clusters, which the primary never lists; a positive adjust is subtracted from
        /// those offsets first. Its two size bytes are left zero for the caller to fill.
        /// </summary>
        static byte[] CreateSecondarySeekHead(long adjust)
        {
            List<byte> data = new List<byte>();

            data.Add(0x11);
            data.Add(0x4D);
            data.Add(0x9B);
            data.Add(0x74);
            data.Add(0x00);    //Pad these two bytes for now, we'll
            data.Add(0x00);    //write an accurate length at the end

            if (tagsOffset != -1 && !tagsWritten)
            {
                if (adjust > 0)
                    tagsOffset -= adjust;
                CreateSeek(ref data, 0x1254C367, tagsOffset);
            }

            if (segmentInfoOffset != -1 && !segmentInfoWritten)
            {
                if (adjust > 0)
                    segmentInfoOffset -= adjust;
                CreateSeek(ref data, 0x1549A966, segmentInfoOffset);
            }

            if (tracksOffset != -1 && tracksWritten == false)
            {
                if (adjust > 0)
                    tracksOffset -= adjust;
                CreateSeek(ref data, 0x1654AE6B, tracksOffset);
            }

            if (cuesOffset != -1 && !cuesWritten)
            {
                if (adjust > 0)
                    cuesOffset -= adjust;
                CreateSeek(ref data, 0x1C53BB6B, cuesOffset);
            }

            if (attachmentsOffset != -1 && !attachmentsWritten)
            {
                if (adjust > 0)
                    attachmentsOffset -= adjust;
                CreateSeek(ref data, 0x1941A469, attachmentsOffset);
            }

            if (clustersOffset != -1 && !clustersWritten)
            {
                if (adjust > 0)
                    clustersOffset -= adjust;
                CreateSeek(ref data, 0x1F43B675, clustersOffset);
            }

            if (chaptersOffset != -1 && !chaptersWritten)
            {
                if (adjust > 0)
                    chaptersOffset -= adjust;
                CreateSeek(ref data, 0x1043A770, chaptersOffset);
            }

            return data.ToArray();
        }


        /// <summary>
        /// Appends one fixed 21-byte Seek: ID 4DBB with size 0x92 (18), a SeekID holding the 4-byte
        /// block ID, and a SeekPosition holding an 8-byte position relative to the Segment data.
        /// Example: a block at 5,000 with segmentDataOffset 52 is stored as 4,948.
        /// </summary>
        static void CreateSeek(ref List<byte> data, int ID, long position)
        {
            data.Add(0x4D);
            data.Add(0xBB);
            //Seek Block Size
            data.Add(0x92);
            //ID
            data.Add(0x53);
            data.Add(0xAB);
            //ID Data Size
            data.Add(0x84);

            //Add the ID (4 bytes)
            AddIntToList(ref data, ID);

            data.Add(0x53);
            data.Add(0xAC);
            //Position Data Size
            data.Add(0x88);

            AddLongToList(ref data, position - segmentDataOffset);
        }


        /// <summary>
        /// Builds the whole Attachments element: the caller's cover art, then the Kodi NFO, then
        /// each attachment read from the file unless it has no data or is replaced (any image when
        /// cover art is toggled, the file named kodi-metadata when the NFO is toggled). Returns
        /// null only when nothing is toggled and the file had no attachments.
        /// </summary>
        static byte[] CreateAttachments(MKVTags tags)
        {
            if (tags.coverArtToggle == false && tags.KodiNFOToggle == false && attachments.Count == 0)
                return null;

            int pos;
            byte[] lenField;
            byte[] attachmentData = new byte[0];
            byte[] returnData;
            byte[] tmpAttach;
            int oldLen;
            coverData cd;

            if (tags.coverArtToggle)
            {
                cd = GetCoverArt(tags, false);

                tmpAttach = AddAttachment(cd);

                attachmentData = (byte[])tmpAttach.Clone();
            }

            if (tags.KodiNFOToggle)
            {
                cd = GetKodiNFO(tags);

                tmpAttach = AddAttachment(cd);

                if (cd.data != null)
                {
                    oldLen = attachmentData.Length;
                    Array.Resize(ref attachmentData, tmpAttach.Length + attachmentData.Length);
                    Array.Copy(tmpAttach, 0, attachmentData, oldLen, tmpAttach.Length);
                }
            }

            foreach (coverData cData in attachments)
            {
                if (cData.data == null
                       || (tags.coverArtToggle && cData.mimeType.StartsWith("image"))
                       || (tags.KodiNFOToggle && cData.filename == "kodi-metadata"))
                    continue;

                tmpAttach = AddAttachment(cData);

                oldLen = attachmentData.Length;
                Array.Resize(ref attachmentData, tmpAttach.Length + attachmentData.Length);
                Array.Copy(tmpAttach, 0, attachmentData, oldLen, tmpAttach.Length);
            }

            // Content size, written big-endian after the four ID bytes since CreateDataSizeField
            // returns the low byte first.
            lenField = CreateDataSizeField(attachmentData.Length);

            returnData = new byte[attachmentData.Length + 4 + lenField.Length];
            returnData[0] = 0x19;
            returnData[1] = 0x41;
            returnData[2] = 0xA4;
            returnData[3] = 0x69;
            pos = 4;

            for (int i = lenField.Length - 1; i >= 0; i--)
            {
                returnData[pos++] = lenField[i];
            }

            Array.Copy(attachmentData, 0, returnData, pos, attachmentData.Length);

            if (debugging)
                debugFile.WriteLine("Created attachments with len " + DecAndHex(attachmentData.Length));

            return returnData;
        }


        /// <summary>
        /// Encodes one AttachedFile (61A7) holding the file name (466E), MIME type (4660), data
        /// (465C) and a random 46AE value, each as ID, size field and bytes. An entry missing its
        /// name, type or data yields an empty array, which callers append as nothing.
        /// </summary>
        static byte[] AddAttachment(coverData cd)
        {
            byte[] returnVal;
            byte[] fniBytes, mstBytes, dataBytes, randomBytes, fileDescBytes, intBytes;

            byte[] nameBytes;
            int len, pos;
            int rand1;

            returnVal = new byte[0];

            if (cd.filename == null || cd.mimeType == null || cd.data == null)
                return returnVal;

            nameBytes = encoding.GetBytes(cd.filename);

            fniBytes = CreateDataSizeField(nameBytes.Length);
            mstBytes = CreateDataSizeField(cd.mimeType.Length);
            dataBytes = CreateDataSizeField(cd.data.Length);

            // rand1 is below 512 * 256 * 256 = 33,554,432.
            rand1 = rand.Next(512 * 256 * 256);
            intBytes = BitConverter.GetBytes(rand1);

            randomBytes = CreateDataSizeField(intBytes.Length);

            // Content length: the four values, their four size fields and 8 bytes for four 2-byte
            // IDs; the 2-byte 61A7 ID and its own size field are added afterwards.
            len = nameBytes.Length;
            len += cd.mimeType.Length;
            len += cd.data.Length;
            len += intBytes.Length;
            len += fniBytes.Length;
            len += mstBytes.Length;
            len += dataBytes.Length;
            len += randomBytes.Length;
            len += 0x08;

            fileDescBytes = CreateDataSizeField(len);

            len += 2 + fileDescBytes.Length;

            returnVal = new byte[len];
            pos = 0;
            returnVal[pos++] = 0x61;
            returnVal[pos++] = 0xA7;
            for (int i = fileDescBytes.Length - 1; i >= 0; i--) returnVal[pos++] = fileDescBytes[i];

            returnVal[pos++] = 0x46;
            returnVal[pos++] = 0x6E;

            for (int i = fniBytes.Length - 1; i >= 0; i--) returnVal[pos++] = fniBytes[i];

            nameBytes = encoding.GetBytes(cd.filename);
            for (int i = 0; i < nameBytes.Length; i++) returnVal[pos++] = nameBytes[i];

            returnVal[pos++] = 0x46;
            returnVal[pos++] = 0x60;
            for (int i = mstBytes.Length - 1; i >= 0; i--) returnVal[pos++] = mstBytes[i];

            nameBytes = encoding.GetBytes(cd.mimeType);
            for (int i = 0; i < nameBytes.Length; i++) returnVal[pos++] = nameBytes[i];

            returnVal[pos++] = 0x46;
            returnVal[pos++] = 0x5C;

            for (int i = dataBytes.Length - 1; i >= 0; i--) returnVal[pos++] = dataBytes[i];
            for (int i = 0; i < cd.data.Length; i++) returnVal[pos++] = cd.data[i];

            returnVal[pos++] = 0x46;
            returnVal[pos++] = 0xAE;

            for (int i = randomBytes.Length - 1; i >= 0; i--) returnVal[pos++] = randomBytes[i];

            len = GetDataSizeLength(rand1);

            for (int i = len - 1; i >= 0; i--) returnVal[pos++] = intBytes[i];

            return returnVal;
        }


        /// <summary>
        /// Reads the Attachments element at attachmentsOffset into the attachments list, adding one
        /// entry per AttachedFile child with its file name, MIME type and data and skipping other
        /// children. Does nothing when there is no Attachments element.
        /// </summary>
        static void GetAttachments()
        {
            MKID mki;
            long newlen, endOfAttachments;
            int fieldLen;
            coverData cd;

            cd = new coverData();

            attachments = new ArrayList();

            if (attachmentsOffset == -1)
                return;

            // +4 skips the Attachments ID.
            br.BaseStream.Seek(attachmentsOffset + 4, SeekOrigin.Begin);
            newlen = GetDataSize(out fieldLen);

            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString()
                    + "\tAttachments\t" + DecAndHex(attachmentsOffset) + "\t"
                    + DecAndHex(newlen + 4 + fieldLen));
            }

            endOfAttachments = br.BaseStream.Position + newlen;
            dumpLevel++;

            while (br.BaseStream.Position < endOfAttachments)
            {
                mki = GetID();

                switch (mki.ID)
                {
                    case "61A7":
                        // End of this AttachedFile's data, bounding the inner loop.
                        long attLen = br.BaseStream.Position + mki.len;
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString()
                                + "\tAttached File\t" + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        while (br.BaseStream.Position < attLen)
                        {
                            mki = GetID();

                            switch (mki.ID)
                            {
                                case "466E":
                                    cd.filename = ReadString(mki.len);
                                    if (debugging)
                                    {
                                        debugFile.WriteLine(dumpLevel.ToString()
                                            + "\tFilename\t" + DecAndHex(mki.offset) + "\t"
                                            + DecAndHex(mki.len + mki.IDLen + mki.dsLen) + "\t"
                                            + cd.filename);
                                    }

                                    break;
                                case "4660":
                                    cd.mimeType = ReadString(mki.len);
                                    if (debugging)
                                    {
                                        debugFile.WriteLine(dumpLevel.ToString()
                                            + "\tMime Type\t" + DecAndHex(mki.offset) + "\t"
                                            + DecAndHex(mki.len + mki.IDLen + mki.dsLen) + "\t"
                                            + cd.mimeType);
                                    }

                                    break;
                                case "465C":
                                    cd.data = ReadElementData(mki.len);
                                    if (debugging)
                                    {
                                        debugFile.WriteLine(dumpLevel.ToString()
                                            + "\tData\t" + DecAndHex(mki.offset) + "\t"
                                            + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                                    }

                                    break;
                                default:
                                    br.BaseStream.Seek(mki.len, SeekOrigin.Current);

                                    if (debugging)
                                        debugFile.WriteLine(dumpLevel
                                            + "\tSkipping " + mki.ID + "\t"
                                            + DecAndHex(mki.offset) + "\t"
                                            + DecAndHex(mki.len + mki.IDLen + mki.dsLen));

                                    break;
                            }
                        }

                        attachments.Add(cd); break;
                    default:
                        br.BaseStream.Seek(mki.len, SeekOrigin.Current);

                        if (debugging)
                            debugFile.WriteLine(dumpLevel + "\tSkipping " + mki.ID + "\t"
                                    + DecAndHex(mki.offset) + "\t"
                                    + DecAndHex(mki.len + mki.IDLen + mki.dsLen));

                        break;
                }
            }

            dumpLevel--;
        }


        /// <summary>
        /// Fields of a Targets element as read by ReadTargets; ReadTag uses only TagTrackUID and
        /// TargetType.
        /// </summary>
        private struct targetData
        {
            public uint TargetTypeValue;
            public string TargetType;
            public uint TagTrackUID;
            public uint TagEditionUID;
            public uint TagChapterUID;
            public uint TagAttachmentUID;
        }


        /// <summary>
        /// Public tag set. Each value has a Toggle: on write only toggled values are encoded, and
        /// MergeTags toggles the ones the file already had. FillTags sets TVSeason, TVEpisode and
        /// trackNumber to -1 when absent, and CreateNameValue skips "-1". duration is the Info
        /// duration times TimecodeScale over 1,000,000; title is the Info Title as read, while name
        /// is what WriteData stores as the new title.
        /// </summary>
        public struct MKVTags
        {
            public string name;
            public string artist;
            public string director;
            public string producer;
            public string album;
            public string albumArtist;
            public string grouping;
            public string TVShowName;
            public int TVSeason;
            public int TVEpisode;
            public string TVEpisodeTitle;
            public string screenWriter;
            public string studio;
            public string comment;
            public string genre;
            public string releaseDate;
            public string kind;
            public string description;
            public string longDescription;
            public string contentRating;
            public string sortName;
            public string copyright;
            public string encodingTool;
            public string encodedBy;
            public string IMDB;
            public string keywords;
            public int trackNumber;
            public long duration;
            public chapData[] chapters;
            public coverData coverArt;
            public coverData KodiNFO;
            public string MuxApp, WriteApp;
            public string title;

            public bool nameToggle;
            public bool artistToggle;
            public bool directorToggle;
            public bool producerToggle;
            public bool screenwriterToggle;
            public bool studioToggle;
            public bool commentToggle;
            public bool genreToggle;
            public bool releaseDateToggle;
            public bool kindToggle;
            public bool descriptionToggle;
            public bool longDescriptionToggle;
            public bool contentRatingToggle;
            public bool sortNameToggle;
            public bool copyrightToggle;
            public bool encodingToolToggle;
            public bool encodedByToggle;
            public bool IMDBToggle;
            public bool keywordsToggle;
            public bool chaptersToggle;
            public bool coverArtToggle;
            public bool albumToggle;
            public bool albumArtistToggle;
            public bool groupingToggle;
            public bool TVShowNameToggle;
            public bool TVSeasonToggle;
            public bool TVEpisodeToggle;
            public bool TVEpisodeTitleToggle;
            public bool KodiNFOToggle;
            public bool trackNumberToggle;
        }


        /// <summary>
        /// A chapter whose start and end are in milliseconds; they are stored in the file as
        /// nanoseconds, times 1,000,000.
        /// </summary>
        public struct chapData
        {
            public string title;
            public uint startTime;
            public uint endTime;
            public ulong UID; // used for sub chapters, set to 0 if you don't use them
        }


        /// <summary>
        /// An attachment: file name, MIME type and raw bytes, with null data meaning none.
        /// </summary>
        public struct coverData
        {
            public string filename;
            public string mimeType;
            public byte[] data;
        }


        /// <summary>
        /// Caller-supplied cover art wins. Otherwise, only when reading, it is the first attachment
        /// whose MIME type starts with "image"; when writing an empty value comes back, so toggling
        /// cover art without data drops existing images.
        /// </summary>
        static coverData GetCoverArt(MKVTags tags, bool readOnly)
        {
            coverData returnCD = new coverData();

            if (tags.coverArt.data != null)
                return tags.coverArt;

            if (readOnly)
            {
                foreach (coverData cd in attachments)
                {
                    if (cd.mimeType.StartsWith("image"))
                    {
                        returnCD = cd;
                        break;
                    }
                }
            }

            return returnCD;
        }


        /// <summary>
        /// Caller-supplied NFO wins; otherwise the attachment named "kodi-metadata", or an empty
        /// value.
        /// </summary>
        static coverData GetKodiNFO(MKVTags tags)
        {
            coverData returnCD = new coverData();

            if (tags.KodiNFO.data != null)
                return tags.KodiNFO;

            foreach (coverData cd in attachments)
            {
                if (cd.filename == "kodi-metadata")
                {
                    returnCD = cd;
                    break;
                }
            }

            return returnCD;
        }


        /// <summary>
        /// Two random 32-bit values, the first shifted left 31 bits and added to the second; used
        /// for edition and chapter UIDs left at 0.
        /// </summary>
        static ulong GenerateRandomLong()
        {
            uint UIDHigh;
            uint UIDLow;

            if (r == null)
                r = new Random();

            UIDHigh = (uint)r.Next(int.MinValue, int.MaxValue);
            UIDLow = (uint)r.Next(int.MinValue, int.MaxValue);

            ulong longUIDHigh = UIDHigh;
            ulong longUIDLow = UIDLow;

            longUIDHigh = longUIDHigh << 31;
            longUIDHigh = longUIDHigh + longUIDLow;

            return longUIDHigh;
        }


        /// <summary>
        /// Encodes the Chapters element in two passes over the same arithmetic, one summing sizes
        /// and one writing bytes, so a change to one pass must be made in both. One EditionEntry
        /// holds flags hidden 0 and default 1, its UID, and one ChapterAtom per titled chapter.
        /// Each atom has UID, start, flags hidden 0 and enabled 1, end, and a ChapterDisplay with
        /// title and language "eng". Untitled chapters are skipped.
        /// </summary>
        static byte[] CreateChapters(chapData[] chapters)
        {
            int i, j;
            // Fixed EditionEntry children: 45BD 81 00 and 45DB 81 01 (4 bytes each) plus 45BC 88
            // and 8 UID bytes (11) make 19.
            int chaptersLen = 0x13;
            int len;
            int pos;
            byte[] nameBytes;
            byte[] fieldLenChapBytes, fieldLenTitleBytes;
            byte[] startTimeSizeField, titleLengthBytes, endTimeSizeField;
            byte[] chapData;
            long startTime, endTime;
            byte[] longBytes;
            byte[] fieldLength;
            int numberLength;

            for (i = 0; i < chapters.Length; i++)
            {
                if (chapters[i].title == null)
                    continue;

                // Milliseconds to nanoseconds: 90,000 becomes 90,000,000,000, which
                // GetDataSizeLength sizes at 6 bytes.
                startTime = chapters[i].startTime * 1000000L;
                endTime = chapters[i].endTime * 1000000L;
                nameBytes = encoding.GetBytes(chapters[i].title);
                titleLengthBytes = CreateDataSizeField(nameBytes.Length);
                fieldLenTitleBytes = CreateDataSizeField(nameBytes.Length + titleLengthBytes.Length + 1 + 6);
                startTimeSizeField = CreateDataSizeField(GetDataSizeLength(startTime));
                endTimeSizeField = CreateDataSizeField(GetDataSizeLength(endTime));

                // Atom content: 28 fixed bytes (UID 11, start and end IDs 1 each, the two flags 3
                // and 4, display ID 1, string ID 1, language 6) plus the variable size fields,
                // times and title bytes.
                len = (4 + titleLengthBytes.Length + fieldLenTitleBytes.Length
                    + startTimeSizeField.Length + GetDataSizeLength(startTime)
                    + endTimeSizeField.Length + GetDataSizeLength(endTime)
                    + nameBytes.Length + 11 + 7 + 6);

                fieldLenChapBytes = CreateDataSizeField(len);

                // Each atom adds its B6 ID byte, its size field and its content.
                chaptersLen += 1 + len + fieldLenChapBytes.Length;
            }

            // fieldLength sizes the EditionEntry content; fieldLength2 sizes the Chapters content,
            // which is the whole EditionEntry (2 ID bytes, its size field and content). The 6
            // extra bytes are the 4-byte Chapters ID and the 2-byte EditionEntry ID.
            fieldLength = CreateDataSizeField(chaptersLen);
            byte[] fieldLength2 = CreateDataSizeField(chaptersLen + fieldLength.Length + 2);
            chapData = new byte[chaptersLen + fieldLength.Length + fieldLength2.Length + 6];

            chapData[0] = 0x10;
            chapData[1] = 0x43;
            chapData[2] = 0xA7;
            chapData[3] = 0x70;

            pos = 4;

            for (i = fieldLength2.Length - 1; i >= 0; i--)
                chapData[pos++] = fieldLength2[i];

            chapData[pos++] = 0x45;
            chapData[pos++] = 0xB9;

            for (i = fieldLength.Length - 1; i >= 0; i--)
                chapData[pos++] = fieldLength[i];

            chapData[pos++] = 0x45;
            chapData[pos++] = 0xBD;
            chapData[pos++] = 0x81;
            chapData[pos++] = 0x00;
            chapData[pos++] = 0x45;
            chapData[pos++] = 0xDB;
            chapData[pos++] = 0x81;
            chapData[pos++] = 0x01;
            chapData[pos++] = 0x45;
            chapData[pos++] = 0xBC;
            chapData[pos++] = 0x88;

            // Keeps the UID read from the file, if there was one.
            if (ChapterEditionUID == 0L)
                ChapterEditionUID = GenerateRandomLong();

            longBytes = BitConverter.GetBytes(ChapterEditionUID);

            for (i = 7; i >= 0; i--)
                chapData[pos++] = longBytes[i];

            for (j = 0; j < chapters.Length; j++)
            {
                if (chapters[j].title == null)
                    continue;

                startTime = chapters[j].startTime * 1000000L;
                endTime = chapters[j].endTime * 1000000L;
                nameBytes = encoding.GetBytes(chapters[j].title);
                titleLengthBytes = CreateDataSizeField(nameBytes.Length);
                fieldLenTitleBytes = CreateDataSizeField(nameBytes.Length + titleLengthBytes.Length + 1 + 6);
                startTimeSizeField = CreateDataSizeField(GetDataSizeLength(startTime));
                endTimeSizeField = CreateDataSizeField(GetDataSizeLength(endTime));

                len = (4 + titleLengthBytes.Length + fieldLenTitleBytes.Length
                    + startTimeSizeField.Length + GetDataSizeLength(startTime)
                    + endTimeSizeField.Length + GetDataSizeLength(endTime)
                    + nameBytes.Length + 11 + 7 + 6);
                fieldLenChapBytes = CreateDataSizeField(len);

                //Start of chapter
                chapData[pos++] = 0xB6;
                for (i = fieldLenChapBytes.Length - 1; i >= 0; i--)
                    chapData[pos++] = fieldLenChapBytes[i];

                // A UID of 0 is replaced, and the new value is also left in the caller's array.
                if (chapters[j].UID == 0L)
                    chapters[j].UID = GenerateRandomLong();

                chapData[pos++] = 0x73;
                chapData[pos++] = 0xC4;
                chapData[pos++] = 0x88;
                longBytes = BitConverter.GetBytes(chapters[j].UID);
                for (i = 7; i >= 0; i--)
                    chapData[pos++] = longBytes[i];

                chapData[pos++] = 0x91;
                for (i = startTimeSizeField.Length - 1; i >= 0; i--)
                    chapData[pos++] = startTimeSizeField[i];
                // The lowest numberLength bytes of the time, high byte first.
                longBytes = BitConverter.GetBytes(startTime);
                numberLength = GetDataSizeLength(startTime);
                for (i = numberLength - 1; i >= 0; i--)
                    chapData[pos++] = longBytes[i];

                // Chapter flags 98 = 0 and 4598 = 1, the 3 and 4 bytes counted in len.
                chapData[pos++] = 0x98;
                chapData[pos++] = 0x81;
                chapData[pos++] = 0x00;

                chapData[pos++] = 0x45;
                chapData[pos++] = 0x98;
                chapData[pos++] = 0x81;
                chapData[pos++] = 0x01;

                chapData[pos++] = 0x92;
                for (i = endTimeSizeField.Length - 1; i >= 0; i--)
                    chapData[pos++] = endTimeSizeField[i];

                longBytes = BitConverter.GetBytes(endTime);
                numberLength = GetDataSizeLength(endTime);
                for (i = numberLength - 1; i >= 0; i--)
                    chapData[pos++] = longBytes[i];

                chapData[pos++] = 0x80;
                for (i = fieldLenTitleBytes.Length - 1; i >= 0; i--)
                    chapData[pos++] = fieldLenTitleBytes[i];

                chapData[pos++] = 0x85;
                for (i = titleLengthBytes.Length - 1; i >= 0; i--)
                    chapData[pos++] = titleLengthBytes[i];

                for (int s = 0; s < nameBytes.Length; s++)
                    chapData[pos++] = nameBytes[s];

                // Language element 437C with size 3, followed by the three letters.
                chapData[pos++] = 0x43;
                chapData[pos++] = 0x7C;
                chapData[pos++] = 0x83;
                chapData[pos++] = 0x65;  //e
                chapData[pos++] = 0x6E;  //n
                chapData[pos++] = 0x67;  //g
            }

            if (debugging)
                debugFile.WriteLine("Created chapters of length " + DecAndHex(chapData.Length));

            return chapData;
        }


        /// <summary>
        /// Reads the first edition's chapters into a flat array in file order. EditionEntry,
        /// ChapterAtom and ChapterDisplay are entered rather than skipped, each ChapterAtom starts
        /// a new entry, and entries with an empty title are dropped. Returns null when there is no
        /// Chapters block or no titled chapter.
        /// </summary>
        static chapData[] GetChapters()
        {
            List<chapData> listOfChapters = new List<chapData>();
            chapData entry = new chapData();
            MKID mki;
            entry.title = "";

            if (chaptersOffset == -1)
            {
                return null;
            }
            else
            {
                ChapterEditionUID = 0;
            }

            // +4 skips the Chapters ID.
            br.BaseStream.Seek(chaptersOffset + 4, SeekOrigin.Begin);

            int fieldLen;
            long newlen = GetDataSize(out fieldLen);
            long endOfChapters;
            if (debugging)
            {
                debugFile.WriteLine(dumpLevel.ToString()
                    + "\tChapters\t" + DecAndHex(chaptersOffset) + "\t" + DecAndHex(newlen));
            }

            endOfChapters = br.BaseStream.Position + newlen;

            dumpLevel = dumpLevel + 2;

            while (br.BaseStream.Position < endOfChapters)
            {
                mki = GetID();

                switch (mki.ID)
                {
                    // Narrows the end to this EditionEntry, so any later edition is not read.
                    case "45B9":
                        endOfChapters = br.BaseStream.Position + mki.len;
                        break;
                    case "45BC":
                        ChapterEditionUID = (ulong)ReadNumber(mki.len);
                        break;
                    case "73C4":
                        entry.UID = (ulong)ReadNumber(mki.len);
                        break;
                    // A new atom closes the previous entry, which is kept only if it got a title.
                    case "B6":

                        if (entry.title != "")
                        {
                            listOfChapters.Add(entry);
                        }
                        entry = new chapData();
                        entry.title = "";

                        if (debugging)
                        {
                            debugFile.WriteLine((dumpLevel - 1).ToString() + "\tAtom\t"
                                + DecAndHex(mki.offset) + "\t" + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        break;
                    case "91":
                        // Nanoseconds to milliseconds: 90,000,000,000 gives 90,000.
                        entry.startTime = (uint)(ReadNumber(mki.len) / 1000000);

                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tStart Time\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        break;
                    case "92":
                        entry.endTime = (uint)(ReadNumber(mki.len) / 1000000);

                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tEnd Time\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        break;
                    case "85":
                        entry.title = ReadString(mki.len);

                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tTitle\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen) + "\t"
                                + entry.title);
                        }

                        break;
                    // ChapterDisplay is entered so that its ChapString is read by the "85" case.
                    case "80":
                        break;
                    default:

                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString()
                                + "\t" + mki.ID + "\t" + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        br.BaseStream.Seek(mki.len, SeekOrigin.Current);
                        break;
                }
            }
            // The last atom has no following B6 to close it.
            if (entry.title != "")
                listOfChapters.Add(entry);

            dumpLevel = dumpLevel - 2;

            if (listOfChapters.Count != 0)
            {
                if (debugging)
                    debugFile.WriteLine("Found " + listOfChapters.Count + " chapters");

                return listOfChapters.ToArray();
            }
            if (debugging)
                debugFile.WriteLine("Didn't find any chapters");

            return null;
        }


        /// <summary>
        /// Builds the Tag elements for grouped values, each with its own Targets: COLLECTION 70
        /// (show name, grouping), ALBUM 50 (title, artist), TRACK 30 (track number), EPISODE 50
        /// (number, title) and SEASON 60 (number). ReadTag prefixes names with the TargetType, so
        /// these read back as e.g. "COLLECTION.TITLE". A group with nothing to write contributes no
        /// bytes.
        /// </summary>
        static byte[] CreateComplexTags(MKVTags tags)
        {
            //Create a complex subtag for type
            //Create a complex subtag for album
            //Create a complex subtag for track (or part number)

            List<byte> returnVal = new List<byte>();

            complexTag[] typeTags;
            complexTag[] albumTags;
            complexTag[] trackTags;
            complexTag[] episodeTags;
            complexTag[] seasonTags;

            byte[] typeData, albumData, trackData, episodeData, seasonData;

            typeTags = new complexTag[]{new complexTag("TITLE", tags.TVShowName, tags.TVShowNameToggle),
            new complexTag("COMMENT", tags.grouping, tags.groupingToggle)};

            albumTags = new complexTag[]{new complexTag("TITLE", tags.album, tags.albumToggle),
            new complexTag("ARTIST", tags.albumArtist, tags.albumArtistToggle)};

            trackTags = new complexTag[]{new complexTag("PART_NUMBER", tags.trackNumber.ToString()
                , tags.trackNumberToggle)};

            episodeTags = new complexTag[]{new complexTag("PART_NUMBER", tags.TVEpisode.ToString()
                , tags.TVEpisodeToggle), new complexTag("TITLE",
            tags.TVEpisodeTitle, tags.TVEpisodeTitleToggle)};

            seasonTags = new complexTag[]{new complexTag("PART_NUMBER", tags.TVSeason.ToString()
                , tags.TVSeasonToggle)};

            typeData = CreateComplexTag("COLLECTION", 70, typeTags);
            albumData = CreateComplexTag("ALBUM", 50, albumTags);
            trackData = CreateComplexTag("TRACK", 30, trackTags);
            episodeData = CreateComplexTag("EPISODE", 50, episodeTags);
            seasonData = CreateComplexTag("SEASON", 60, seasonTags);

            foreach (byte thisByte in typeData)
            {
                returnVal.Add(thisByte);
            }

            foreach (byte thisByte in albumData)
            {
                returnVal.Add(thisByte);
            }

            foreach (byte thisByte in trackData)
            {
                returnVal.Add(thisByte);
            }

            foreach (byte thisByte in episodeData)
            {
                returnVal.Add(thisByte);
            }

            foreach (byte thisByte in seasonData)
            {
                returnVal.Add(thisByte);
            }

            return returnVal.ToArray();
        }


        /// <summary>
        /// Builds one Tag: a Targets with a one-byte TargetTypeValue and the TargetType text,
        /// followed by a SimpleTag for each toggled value. Returns an empty array unless some
        /// toggled value has content other than "" or "-1".
        /// </summary>
        static byte[] CreateComplexTag(string groupName, byte groupNumber, complexTag[] cTags)
        {
            int len, pos, i;
            byte[] nameBytes;
            byte[] targetsSizeField, tag63CABytes;
            byte[] tagFinalLen;
            List<byte> targetsBytes = new List<byte>();
            List<byte> subTagBytes = new List<byte>();
            bool allNull = true;

            foreach (complexTag ct in cTags)
            {
                if (ct.toggle && ct.tagValue != "" && ct.tagValue != null && ct.tagValue != "-1")
                    allNull = false;
            }

            if (allNull)
                return (new byte[0]);

            nameBytes = encoding.GetBytes(groupName);
            len = nameBytes.Length;
            tag63CABytes = CreateDataSizeField(nameBytes.Length);
            // Targets content: 4 bytes of 68 CA 81 value, 2 bytes of the 63CA ID, its size field
            // and the name. "ALBUM" gives 5 + 6 + 1 = 12, written as 63 C0 8C.
            len = len + 6 + tag63CABytes.Length;

            targetsSizeField = CreateDataSizeField(len);

            targetsBytes.Add(0x63);
            targetsBytes.Add(0xC0);

            for (i = targetsSizeField.Length - 1; i >= 0; i--)
                targetsBytes.Add(targetsSizeField[i]);

            targetsBytes.Add(0x68);
            targetsBytes.Add(0xCA);
            targetsBytes.Add(0x81);
            targetsBytes.Add(groupNumber);

            targetsBytes.Add(0x63);
            targetsBytes.Add(0xCA);

            for (i = tag63CABytes.Length - 1; i >= 0; i--)
                targetsBytes.Add(tag63CABytes[i]);

            foreach (byte b in nameBytes)
            {
                targetsBytes.Add(b);
            }

            foreach (complexTag cTag in cTags)
            {
                if (cTag.toggle)
                    CreateNameValue(ref subTagBytes, cTag.tagName, cTag.tagValue);
            }

            // Tag content is Targets plus SimpleTags; the 2-byte 7373 ID and its size field are
            // added around it.
            len = subTagBytes.Count + targetsBytes.Count;

            tagFinalLen = CreateDataSizeField(len);

            len = len + 2 + tagFinalLen.Length;

            nameBytes = new byte[len];

            pos = 0;

            nameBytes[pos++] = 0x73;
            nameBytes[pos++] = 0x73;

            for (i = tagFinalLen.Length - 1; i >= 0; i--)
            {
                nameBytes[pos++] = tagFinalLen[i];
            }

            foreach (byte b in targetsBytes)
            {
                nameBytes[pos++] = b;
            }

            foreach (byte b in subTagBytes)
            {
                nameBytes[pos++] = b;
            }

            return nameBytes;
        }


        /// <summary>
        /// Builds the Tag holding all single values under a fixed Targets (63 C0 84, then 68 CA 81
        /// 32, TargetTypeValue 50). Several fields go out under more than one name, e.g. the
        /// release date as DATE_RELEASED, DATE_RELEASE and DATE_RECORDED, all of which DecodeTag
        /// reads back into one field. With nothing to write the result is 10 bytes.
        /// </summary>
        static byte[] CreateSimpleTags(MKVTags tags)
        {
            byte[] lenField;
            byte[] returnOut;
            int count, outPos;
            List<byte> byteList = new List<byte>();

            byteList.Add(0x63);
            byteList.Add(0xC0);
            byteList.Add(0x84);
            byteList.Add(0x68);
            byteList.Add(0xCA);
            byteList.Add(0x81);
            byteList.Add(0x32);

            if (tags.nameToggle)
                CreateNameValue(ref byteList, "TITLE", tags.name);
            if (tags.artistToggle)
                CreateNameValue(ref byteList, "ARTIST", tags.artist);
            if (tags.artistToggle)
                CreateNameValue(ref byteList, "ACTOR", tags.artist);
            if (tags.directorToggle)
                CreateNameValue(ref byteList, "DIRECTOR", tags.director);
            if (tags.producerToggle)
                CreateNameValue(ref byteList, "PRODUCER", tags.producer);
            if (tags.screenwriterToggle)
                CreateNameValue(ref byteList, "SCREENPLAY_BY", tags.screenWriter);
            if (tags.screenwriterToggle)
                CreateNameValue(ref byteList, "WRITTEN_BY", tags.screenWriter);
            if (tags.studioToggle)
                CreateNameValue(ref byteList, "PRODUCTION_STUDIO", tags.studio);
            if (tags.commentToggle)
                CreateNameValue(ref byteList, "COMMENT", tags.comment);
            if (tags.genreToggle)
                CreateNameValue(ref byteList, "GENRE", tags.genre);
            if (tags.releaseDateToggle)
                CreateNameValue(ref byteList, "DATE_RELEASED", tags.releaseDate);
            if (tags.releaseDateToggle)
                CreateNameValue(ref byteList, "DATE_RELEASE", tags.releaseDate);
            if (tags.releaseDateToggle)
                CreateNameValue(ref byteList, "DATE_RECORDED", tags.releaseDate);
            if (tags.kindToggle)
                CreateNameValue(ref byteList, "CONTENT_TYPE", tags.kind);
            if (tags.TVEpisodeToggle)
                CreateNameValue(ref byteList, "EPISODE.PART_NUM", tags.TVEpisode.ToString());
            if (tags.TVSeasonToggle)
                CreateNameValue(ref byteList, "SEASON.PART_NUM", tags.TVSeason.ToString());
            if (tags.descriptionToggle)
                CreateNameValue(ref byteList, "DESCRIPTION", tags.description);
            if (tags.descriptionToggle)
                CreateNameValue(ref byteList, "SUMMARY", tags.description);
            if (tags.longDescriptionToggle)
                CreateNameValue(ref byteList, "SYNOPSIS", tags.longDescription);
            if (tags.contentRatingToggle)
                CreateNameValue(ref byteList, "LAW_RATING", tags.contentRating);
            if (tags.contentRatingToggle)
                CreateNameValue(ref byteList, "RATING", tags.contentRating);
            if (tags.sortNameToggle)
                CreateNameValue(ref byteList, "SORT_WITH", tags.sortName);
            if (tags.copyrightToggle)
                CreateNameValue(ref byteList, "COPYRIGHT", tags.copyright);
            if (tags.IMDBToggle)
                CreateNameValue(ref byteList, "IMDB", tags.IMDB);
            if (tags.encodingToolToggle)
                CreateNameValue(ref byteList, "ENCODER", tags.encodingTool);
            if (tags.encodedByToggle)
                CreateNameValue(ref byteList, "ENCODED_BY", tags.encodedBy);
            if (tags.keywordsToggle)
                CreateNameValue(ref byteList, "KEYWORDS", tags.keywords);
            // Unknown tags from the read are written back whenever the file had them, with no
            // toggle.
            foreach (tagData td in listOfUnknownTags)
            {
                CreateNameValue(ref byteList, td.tagName, td.tagString);
            }

            lenField = CreateDataSizeField(byteList.Count);

            returnOut = new byte[byteList.Count + lenField.Length + 2];

            count = 0;
            returnOut[count++] = 0x73;
            returnOut[count++] = 0x73;

            for (outPos = lenField.Length - 1; outPos >= 0; outPos--)
            {
                returnOut[count++] = lenField[outPos];
            }

            foreach (byte b in byteList)
            {
                returnOut[count++] = b;
            }

            if (debugging)
                debugFile.WriteLine("Created simple tags of length " + DecAndHex(returnOut.Length));

            return returnOut;
        }


        private struct tagData
        {
            public string tagName;
            public string tagString;

            public tagData(string n, string s)
            {
                tagName = n;
                tagString = s;
            }
        }


        private struct complexTag
        {
            public string tagName;
            public string tagValue;
            public bool toggle;

            public complexTag(string n, string v, bool t)
            {
                tagName = n;
                tagValue = v;
                toggle = t;
            }
        }


        /// <summary>
        /// Appends one SimpleTag: 67C8 and its size, then TagName 45A3 with the name and TagString
        /// 4487 with the UTF-8 value. Null, empty and "-1" values add nothing. Example: GENRE and
        /// Drama give 8 + 8 = 16 content bytes, so the size byte is 0x90.
        /// </summary>
        static void CreateNameValue(ref List<byte> byteArray, string name, string value)
        {
            if (value == null || value == "" || value == "-1")
                return;

            byte[] lenField2, lenField3, tagField;
            byte[] nameBytes = encoding.GetBytes(value);

            byteArray.Add(0x67);
            byteArray.Add(0xC8);

            lenField2 = CreateDataSizeField(name.Length);
            lenField3 = CreateDataSizeField(nameBytes.Length);

            long finalLen = name.Length + lenField2.Length + 2;
            finalLen += nameBytes.Length + lenField3.Length + 2;

            tagField = CreateDataSizeField(finalLen);

            for (int i = tagField.Length - 1; i >= 0; i--)
                byteArray.Add(tagField[i]);

            byteArray.Add(0x45);
            byteArray.Add(0xA3);

            for (int i = lenField2.Length - 1; i >= 0; i--)
                byteArray.Add(lenField2[i]);

            nameBytes = encoding.GetBytes(name);

            for (int i = 0; i < nameBytes.Length; i++)
                byteArray.Add(nameBytes[i]);

            byteArray.Add(0x44);
            byteArray.Add(0x87);

            for (int i = lenField3.Length - 1; i >= 0; i--)
                byteArray.Add(lenField3[i]);

            nameBytes = encoding.GetBytes(value);

            for (int i = 0; i < nameBytes.Length; i++)
                byteArray.Add(nameBytes[i]);
        }


        /// <summary>
        /// Wraps simple tags, complex tags and the kept track-targeted Tags in one Tags element,
        /// with 4 ID bytes and a size field sized to their sum.
        /// </summary>
        static byte[] CreateTags(MKVTags tags)
        {
            byte[] data = CreateSimpleTags(tags);
            byte[] complexTags = CreateComplexTags(tags);

            if (data.Length == 0 &&
                listOfTags.Count == 0
                && complexTags.Length == 0)
                return null;

            int count, len;
            byte[] keptTrackTags, sizeField;
            int pos;

            int oldLen = 0;

            foreach (byte[] ba in listOfTags)
                oldLen += ba.Length;

            keptTrackTags = new byte[oldLen];

            count = 0;

            foreach (byte[] ba in listOfTags)
            {
                ba.CopyTo(keptTrackTags, count);
                count += ba.Length;
            }

            len = data.Length + complexTags.Length + keptTrackTags.Length;
            sizeField = CreateDataSizeField(len);

            len += sizeField.Length + 4;

            byte[] returnArray = new byte[len];
            pos = 0;

            returnArray[pos++] = 0x12;  //ID 0x1254C367 Tags
            returnArray[pos++] = 0x54;
            returnArray[pos++] = 0xC3;
            returnArray[pos++] = 0x67;

            for (count = sizeField.Length - 1; count >= 0; count--) returnArray[pos++] = sizeField[count];
            foreach (byte b in data) returnArray[pos++] = b;
            foreach (byte b in complexTags) returnArray[pos++] = b;
            foreach (byte b in keptTrackTags) returnArray[pos++] = b;

            if (debugging)
                debugFile.WriteLine("Created tags of length " + DecAndHex(returnArray.Length));

            return returnArray;
        }


        /// <summary>
        /// Copies every value the caller left untoggled from the file's tags and toggles it, so one
        /// write keeps what it does not change. Strings count as present when not null and the
        /// numbers when not -1. Chapters, cover art and the NFO are not merged here; WriteData
        /// handles them through their own toggles.
        /// </summary>
        static void MergeTags(ref MKVTags tag1, MKVTags tag2)
        {
            if (tag1.albumToggle == false && tag2.album != null)
            {
                tag1.album = tag2.album;
                tag1.albumToggle = true;
            }

            if (tag1.albumArtistToggle == false && tag2.albumArtist != null)
            {
                tag1.albumArtist = tag2.albumArtist;
                tag1.albumArtistToggle = true;
            }

            if (tag1.groupingToggle == false && tag2.grouping != null)
            {
                tag1.grouping = tag2.grouping;
                tag1.groupingToggle = true;
            }

            if (tag1.TVShowNameToggle == false && tag2.TVShowName != null)
            {
                tag1.TVShowName = tag2.TVShowName;
                tag1.TVShowNameToggle = true;
            }

            if (tag1.TVSeasonToggle == false && tag2.TVSeason != -1)
            {
                tag1.TVSeason = tag2.TVSeason;
                tag1.TVSeasonToggle = true;
            }

            if (tag1.TVEpisodeToggle == false && tag2.TVEpisode != -1)
            {
                tag1.TVEpisode = tag2.TVEpisode;
                tag1.TVEpisodeToggle = true;
            }

            if (tag1.TVEpisodeTitleToggle == false && tag2.TVEpisodeTitle != null)
            {
                tag1.TVEpisodeTitle = tag2.TVEpisodeTitle;
                tag1.TVEpisodeTitleToggle = true;
            }

            if (tag1.trackNumberToggle == false && tag2.trackNumber != -1)
            {
                tag1.trackNumber = tag2.trackNumber;
                tag1.trackNumberToggle = true;
            }

            if (tag1.nameToggle == false && tag2.name != null)
            {
                tag1.name = tag2.name;
                tag1.nameToggle = true;
            }

            if (tag1.artistToggle == false && tag2.artist != null)
            {
                tag1.artist = tag2.artist;
                tag1.artistToggle = true;
            }

            if (tag1.directorToggle == false && tag2.director != null)
            {
                tag1.director = tag2.director;
                tag1.directorToggle = true;
            }

            if (tag1.producerToggle == false && tag2.producer != null)
            {
                tag1.producer = tag2.producer;
                tag1.producerToggle = true;
            }

            if (tag1.screenwriterToggle == false && tag2.screenWriter != null)
            {
                tag1.screenWriter = tag2.screenWriter;
                tag1.screenwriterToggle = true;
            }

            if (tag1.studioToggle == false && tag2.studio != null)
            {
                tag1.studio = tag2.studio;
                tag1.studioToggle = true;
            }

            if (tag1.commentToggle == false && tag2.comment != null)
            {
                tag1.comment = tag2.comment;
                tag1.commentToggle = true;
            }

            if (tag1.genreToggle == false && tag2.genre != null)
            {
                tag1.genre = tag2.genre;
                tag1.genreToggle = true;
            }

            if (tag1.releaseDateToggle == false && tag2.releaseDate != null)
            {
                tag1.releaseDate = tag2.releaseDate;
                tag1.releaseDateToggle = true;
            }

            if (tag1.kindToggle == false && tag2.kind != null)
            {
                tag1.kind = tag2.kind;
                tag1.kindToggle = true;
            }

            if (tag1.descriptionToggle == false && tag2.description != null)
            {
                tag1.description = tag2.description;
                tag1.descriptionToggle = true;
            }

            if (tag1.longDescriptionToggle == false && tag2.longDescription != null)
            {
                tag1.longDescription = tag2.longDescription;
                tag1.longDescriptionToggle = true;
            }

            if (tag1.contentRatingToggle == false && tag2.contentRating != null)
            {
                tag1.contentRating = tag2.contentRating;
                tag1.contentRatingToggle = true;
            }

            if (tag1.sortNameToggle == false && tag2.sortName != null)
            {
                tag1.sortName = tag2.sortName;
                tag1.sortNameToggle = true;
            }

            if (tag1.copyrightToggle == false && tag2.copyright != null)
            {
                tag1.copyright = tag2.copyright;
                tag1.copyrightToggle = true;
            }

            if (tag1.encodingToolToggle == false && tag2.encodingTool != null)
            {
                tag1.encodingTool = tag2.encodingTool;
                tag1.encodingToolToggle = true;
            }

            if (tag1.encodedByToggle == false && tag2.encodedBy != null)
            {
                tag1.encodedBy = tag2.encodedBy;
                tag1.encodedByToggle = true;
            }

            if (tag1.keywordsToggle == false && tag2.keywords != null)
            {
                tag1.keywords = tag2.keywords;
                tag1.keywordsToggle = true;
            }

            if (tag1.IMDBToggle == false && tag2.IMDB != null)
            {
                tag1.IMDB = tag2.IMDB;
                tag1.IMDBToggle = true;
            }
        }


        /// <summary>
        /// Decodes every Tag of the Tags element, then loads attachments, cover art, NFO and
        /// chapters and converts duration: a Duration of 5,000 with TimecodeScale 1,000,000 gives
        /// 5,000, and with 1,000 it gives 5.
        /// </summary>
        static MKVTags FillTags(bool readOnly)
        {
            long len;
            long tagsDataStart;
            int fieldLen;
            MKID mki;

            MKVTags tags = new MKVTags();

            tags.TVEpisode = -1;
            tags.TVSeason = -1;
            tags.trackNumber = -1;

            if (tagsOffset != -1)
            {
                dumpLevel++;
                // +4 skips the Tags ID.
                br.BaseStream.Seek(tagsOffset + 4, SeekOrigin.Begin);
                len = GetDataSize(out fieldLen);

                if (debugging)
                {
                    debugFile.WriteLine(dumpLevel.ToString()
                        + "\tTags\t" + DecAndHex(tagsOffset) + "\t" + DecAndHex(len + fieldLen + 4));
                }

                dumpLevel++;
                tagsDataStart = br.BaseStream.Position;

                // Children other than Tag are skipped.
                while (br.BaseStream.Position < tagsDataStart + len)
                {
                    mki = GetID();

                    switch (mki.ID)
                    {
                        case "7373":
                            if (debugging)
                            {
                                debugFile.WriteLine(dumpLevel.ToString()
                                    + "\tTag\t" + DecAndHex(mki.offset) + "\t"
                                    + DecAndHex(mki.len + mki.IDLen
                                    + mki.dsLen));
                            }
                            dumpLevel++;
                            ReadTag(mki.len, ref tags);
                            dumpLevel--;
                            break;
                        default:
                            br.BaseStream.Seek(mki.len, SeekOrigin.Current);
                            break;
                    }
                }

                dumpLevel--;
            }

            GetAttachments();
            tags.coverArt = GetCoverArt(tags, readOnly);
            tags.KodiNFO = GetKodiNFO(tags);
            tags.chapters = GetChapters();
            tags.duration = (long)(duration * timecodeScale / 1000000);
            tags.title = title;
            dumpLevel--;

            return tags;
        }


        /// <summary>
        /// Maps a full tag name to its field and returns false for names it does not know, so
        /// ReadTag can keep them. Several names fill one field, and the last one read wins. Numbers
        /// are parsed with int.TryParse, which leaves 0 when the text is not a number.
        /// </summary>
        static bool DecodeTag(ref MKVTags tags, string tagName, string tagValue)
        {
            switch (tagName)
            {
                case "NAME":
                    tags.name = tagValue;
                    break;
                case "TITLE":
                    tags.name = tagValue;
                    break;
                case "ARTIST":
                    tags.artist = tagValue;
                    break;
                case "ACTOR":
                    tags.artist = tagValue;
                    break;
                case "DIRECTOR":
                    tags.director = tagValue;
                    break;
                case "PRODUCER":
                    tags.producer = tagValue;
                    break;
                case "WRITTEN_BY":
                    tags.screenWriter = tagValue;
                    break;
                case "SEASON.PART_NUMBER":
                    if (!int.TryParse(tagValue, out tags.TVSeason))
                    {
                        break;
                    }
                    break;
                case "SEASON.PART_NUM":
                    if (!int.TryParse(tagValue, out tags.TVSeason))
                    {
                        break;
                    }
                    break;
                case "EPISODE.PART_NUM":
                    if (!int.TryParse(tagValue, out tags.TVEpisode))
                    {
                        break;
                    }
                    break;
                case "EPISODE.PART_NUMBER":
                    if (!int.TryParse(tagValue, out tags.TVEpisode))
                    {
                        break;
                    }
                    break;
                case "EPISODE.TITLE":
                    tags.TVEpisodeTitle = tagValue;
                    break;
                case "TRACK.PART_NUMBER":
                    if (!int.TryParse(tagValue, out tags.trackNumber))
                    {
                        break;
                    }
                    break;
                case "COLLECTION.TITLE":
                    tags.TVShowName = tagValue;
                    break;
                case "COLLECTION.COMMENT":
                    tags.grouping = tagValue;
                    break;
                case "ALBUM.TITLE":
                    tags.album = tagValue;
                    break;
                case "ALBUM.ARTIST":
                    tags.albumArtist = tagValue;
                    break;
                case "SCREENPLAY_BY":
                    tags.screenWriter = tagValue;
                    break;
                case "PRODUCTION_STUDIO":
                    tags.studio = tagValue;
                    break;
                case "COMMENT":
                    tags.comment = tagValue;
                    break;
                case "GENRE":
                    tags.genre = tagValue;
                    break;
                case "DATE_RELEASED":
                    tags.releaseDate = tagValue;
                    break;
                case "DATE_RECORDED":
                    tags.releaseDate = tagValue;
                    break;
                case "DATE_RELEASE":
                    tags.releaseDate = tagValue;
                    break;
                case "CONTENT_TYPE":
                    tags.kind = tagValue;
                    break;
                case "SUMMARY":
                    tags.description = tagValue;
                    break;
                case "DESCRIPTION":
                    tags.description = tagValue;
                    break;
                case "SYNOPSIS":
                    tags.longDescription = tagValue;
                    break;
                case "LAW_RATING":
                    tags.contentRating = tagValue;
                    break;
                case "RATING":
                    tags.contentRating = tagValue;
                    break;
                case "SORT_WITH":
                    tags.sortName = tagValue;
                    break;
                case "COPYRIGHT":
                    tags.copyright = tagValue;
                    break;
                case "IMDB":
                    tags.IMDB = tagValue;
                    break;
                case "ENCODER":
                    tags.encodingTool = tagValue;
                    break;
                case "ENCODED_BY":
                    tags.encodedBy = tagValue;
                    break;
                case "KEYWORDS":
                    tags.keywords = tagValue;
                    break;
                default: return false;
            }

            return true;
        }


        /// <summary>
        /// Reads a Targets element's TargetTypeValue, TargetType and UID children up to its end;
        /// the cast keeps only the low 32 bits of each UID.
        /// </summary>
        static targetData ReadTargets(long len)
        {
            MKID mki;
            long endOfTargets;
            targetData td = new targetData();

            endOfTargets = br.BaseStream.Position + len;

            dumpLevel++;

            while (br.BaseStream.Position < endOfTargets)
            {
                mki = GetID();
                switch (mki.ID)
                {
                    case "68CA":
                        td.TargetTypeValue = (uint)ReadNumber(mki.len);
                        break;
                    case "63CA":
                        td.TargetType = ReadString(mki.len);
                        break;
                    case "63C5":
                        td.TagTrackUID = (uint)ReadNumber(mki.len);
                        break;
                    case "63C9":
                        td.TagEditionUID = (uint)ReadNumber(mki.len);
                        break;
                    case "63C4":
                        td.TagChapterUID = (uint)ReadNumber(mki.len);
                        break;
                    case "63C6":
                        td.TagAttachmentUID = (uint)ReadNumber(mki.len);
                        break;
                }
            }

            dumpLevel--;
            return td;
        }


        /// <summary>
        /// Reads the TagName and TagString of one SimpleTag, skipping other children; either stays
        /// null when missing.
        /// </summary>
        static tagData ReadSimpleTag(MKID mki)
        {
            string tagName, tagStr;
            long endOfTag;

            tagName = null;
            tagStr = null;

            endOfTag = br.BaseStream.Position + mki.len;

            while (br.BaseStream.Position < endOfTag)
            {
                mki = GetID();
                switch (mki.ID)
                {
                    case "45A3":
                        tagName = ReadString(mki.len);
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tTag Name\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen) + "\t" + tagName);
                        }
                        break;
                    case "4487":
                        tagStr = ReadString(mki.len);
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tTag Value\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen) + "\t" + tagStr);
                        }
                        break;
                    default:
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString()
                                + "\t" + mki.ID + "\t" + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }
                        br.BaseStream.Seek(mki.len, SeekOrigin.Current);
                        break;
                }
            }
            return new tagData(tagName, tagStr);
        }


        /// <summary>
        /// Reads one Tag. If its Targets name a track, the reader goes back to the Tag's start and
        /// the whole element is kept raw in listOfTags. Otherwise each SimpleTag name gets the
        /// TargetType as a prefix, e.g. ALBUM and TITLE become "ALBUM.TITLE", and is decoded or
        /// kept in listOfUnknownTags. Names are built after the loop, so the Targets may come after
        /// its SimpleTags.
        /// </summary>
        static void ReadTag(long len, ref MKVTags tags)
        {
            string fullTagName;
            MKID mki;
            long endOfTag;
            long start;
            long origlen;
            targetData td;
            List<tagData> listOfSimpleTags = new List<tagData>();

            endOfTag = br.BaseStream.Position + len;
            // Start and full length are taken before any child GetID overwrites IDPlusLen.
            start = br.BaseStream.Position - IDPlusLen;
            origlen = len + IDPlusLen;

            fullTagName = "";

            dumpLevel += 2;
            string thisTargetType = "";

            while (br.BaseStream.Position < endOfTag)
            {
                mki = GetID();
                switch (mki.ID)
                {
                    case "63C0":
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\tTarget\t" + DecAndHex(mki.offset)
                                + "\t" + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        td = new targetData();
                        td = ReadTargets(mki.len);
                        thisTargetType = "";

                        if (td.TagTrackUID != 0)
                        {
                            br.BaseStream.Position = start;
                            listOfTags.Add(ReadElementData(origlen));
                            return;
                        }
                        else
                            thisTargetType = td.TargetType;

                        break;
                    case "67C8":
                        listOfSimpleTags.Add(ReadSimpleTag(mki));

                        if (debugging)
                        {
                            debugFile.WriteLine((dumpLevel - 1).ToString() + "\tSimple Tag\t"
                                + DecAndHex(mki.offset) + "\t"
                                + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }

                        break;
                    default:
                        if (debugging)
                        {
                            debugFile.WriteLine(dumpLevel.ToString() + "\t" + mki.ID
                                + "\t" + DecAndHex(mki.offset) + "\t" + DecAndHex(mki.len + mki.IDLen + mki.dsLen));
                        }
                        br.BaseStream.Seek(mki.len, SeekOrigin.Current);
                        break;
                }
            }

            foreach (tagData oldData in listOfSimpleTags)
            {
                // A SimpleTag with an empty name is skipped.
                if (oldData.tagName == "")
                {
                    fullTagName = "";
                    continue;
                }

                if (thisTargetType != null
                    && thisTargetType != "")
                    fullTagName = thisTargetType + "." + oldData.tagName;
                else
                    fullTagName = oldData.tagName;

                if (DecodeTag(ref tags, fullTagName, oldData.tagString) == false)
                {
                    listOfUnknownTags.Add(new tagData(fullTagName, oldData.tagString));
                }

                fullTagName = "";
            }

            dumpLevel -= 2;
        }


        /// <summary>
        /// Adds len to the Segment's size while keeping the width of its size field, and throws
        /// when the new size needs a wider field. Example: 1,000,000 in a 4-byte field grown by
        /// 5,000 becomes 1,005,000, still 4 bytes. A len of zero changes nothing.
        /// </summary>
        static void IncreaseSegmentSize(long len)
        {
            if (debugging)
                debugFile.WriteLine("Increasing segment by " + DecAndHex(len));

            long segmentDataSize;
            int fieldLen;

            if (len == 0)
                return;

            // +4 skips the Segment ID; the reader and writer both go to its size field.
            br.BaseStream.Seek(segmentOffset + 4, SeekOrigin.Begin);
            segmentDataSize = GetDataSize(out fieldLen);
            bw.BaseStream.Seek(segmentOffset + 4, SeekOrigin.Begin);

            segmentDataSize = segmentDataSize + len;

            if (PutDataSize(segmentDataSize, false) == false)
                RaiseCustomException("Can't increase size of Segment Element");

            if (debugging)
                debugFile.WriteLine("Segment size increased to " + DecAndHex(segmentDataSize));

            bw.Flush();
        }


        /// <summary>
        /// A Void's start offset and length.
        /// </summary>
        private struct voidSegment
        {
            public long offset;
            public long len;
        }


        /// <summary>
        /// Writes a Void header so the Void spans blockLength bytes from offset, or from the
        /// writer's position when skipSeek is true; the old bytes stay in place as its content.
        /// Returns the span. Example: 50 gives a 1-byte size field holding 48, written as EC B0.
        /// The data length is cut when it would pass the file end; blockLength should be at least
        /// 2.
        /// </summary>
        static long CreateVoid(long offset, long blockLength, bool skipSeek = false)
        {
            if (debugging)
                debugFile.WriteLine("Creating void at " + DecAndHex(offset) + " for " + DecAndHex(blockLength));

            if (!skipSeek)
                bw.BaseStream.Seek(offset, SeekOrigin.Begin);

            blockLength = blockLength - 1;
            int fieldLen = GetDataSizeLength(blockLength);
            blockLength = blockLength - fieldLen;
            voidSegment void1 = new voidSegment();
            void1.offset = bw.BaseStream.Position;

            if ((blockLength + void1.offset) > bw.BaseStream.Length)
            {
                blockLength = bw.BaseStream.Length - void1.offset;
            }

            bw.Write((byte)0xEC);
            PutDataSize(blockLength, true, fieldLen);

            void1.len = bw.BaseStream.Position - void1.offset;
            voids.Add(void1);

            return (blockLength + fieldLen + 1);
        }


        /// <summary>
        /// Total bytes of the element at offset plus every Void directly after it, found by peeking
        /// one byte past each element and recursing on 0xEC. Example: a 106-byte SeekHead followed
        /// by a 12-byte Void gives 118.
        /// </summary>
        static long GetCollapsedBlockSize(long offset)
        {
            br.BaseStream.Seek(offset, SeekOrigin.Begin);

            long ret;
            byte nextByte;
            MKID mki = GetID();
            ret = mki.IDLen + mki.dsLen + mki.len;
            br.BaseStream.Seek(mki.len, SeekOrigin.Current);

            if (br.BaseStream.Position < br.BaseStream.Length)
            {
                nextByte = br.ReadByte();

                if (nextByte == 0xEC)
                    ret = ret + GetCollapsedBlockSize(offset + ret);
            }

            return ret;
        }


        /// <summary>
        /// Turns the element at offset into a Void and merges one following Void into it, returning
        /// true when it merged so callers repeat until nothing follows. The result is one Void with
        /// an 8-byte size field over all merged bytes, which needs a span of at least 9. At the
        /// file end the element becomes a Void with its original size-field width.
        /// </summary>
        static bool ExpandBlock(long offset)
        {
            if (debugging)
                debugFile.WriteLine("Expanding block at " + DecAndHex(offset));

            br.BaseStream.Seek(offset, SeekOrigin.Begin);
            MKID mki = GetID();
            byte nextByte;
            long newLen;
            //record remaining length
            long prevLen = br.BaseStream.Position - offset;
            //jump over remaining length of block
            br.BaseStream.Seek(mki.len, SeekOrigin.Current);
            // prevLen, measured above, is the element's header length (ID plus size field).
            byte[] sizeField;
            int fieldLen;

            if (br.BaseStream.Position >= br.BaseStream.Length)
            {
                if (debugging)
                    debugFile.WriteLine("Last block in the file");

                bw.BaseStream.Seek(offset, SeekOrigin.Begin);
                newLen = mki.len + mki.IDLen + mki.dsLen;

                if ((newLen + offset) > bw.BaseStream.Length)
                {
                    newLen = bw.BaseStream.Length - offset;
                }

                bw.Write((byte)0xEC);
                sizeField = CreateDataSizeField(newLen - mki.dsLen - 1, mki.dsLen);

                for (int i = sizeField.Length - 1; i >= 0; i--)
                {
                    bw.Write(sizeField[i]);
                }
                bw.Flush();

                return false;
            }

            nextByte = br.ReadByte();

            if (nextByte == 0xEC)
            {
                newLen = GetDataSize(out fieldLen);

                if (debugging)
                    debugFile.WriteLine("Adding void at " + DecAndHex(br.BaseStream.Position - 1)
                        + " for length " + DecAndHex(newLen));

                // Keeps the total span: the new data length is the old one plus the next Void's
                // whole span plus the old header, minus the 9-byte new header. Example: a 106-byte
                // element (6-byte header) and a 12-byte Void with size byte 8A give 100 + (10 + 1
                // + 6 - 8) = 109, and 9 + 109 = 118.
                mki.len = mki.len + (newLen + fieldLen + prevLen - 8);
                bw.BaseStream.Position = offset;
                bw.Write((byte)0xEC);
                sizeField = CreateDataSizeField(mki.len, 8);

                for (int i = sizeField.Length - 1; i >= 0; i--)
                {
                    bw.Write(sizeField[i]);
                }
                bw.Flush();

                return true;
            }
            else
            {
                // Not followed by a Void: a non-Void element is rewritten as a Void of the same
                // span. Example: ID text "114D9B74" (4 bytes), a 2-byte size field and 100 data
                // bytes give 100 + 4 - 9 + 2 = 97 data bytes after a 9-byte header.
                if (mki.ID != "EC")
                {
                    if (debugging)
                        debugFile.WriteLine("Turning the block into a void");

                    mki.len = mki.len + ((long)System.Math.Ceiling((double)mki.ID.Length / 2) - 9 + mki.dsLen);
                    sizeField = CreateDataSizeField(mki.len, 8);
                    bw.BaseStream.Position = offset;
                    bw.Write((byte)0xEC);

                    for (int i = sizeField.Length - 1; i >= 0; i--)
                    {
                        bw.Write(sizeField[i]);
                    }
                    bw.Flush();
                }
            }


            return false;
        }

        /// <summary>
        /// Puts data at offset when the old element plus its trailing Voids, merged into one Void,
        /// holds it exactly or with at least 3 spare bytes, which become a Void; it then returns 0.
        /// Otherwise data goes to the file end, offset is updated, the old space stays a Void and
        /// data's length is returned as growth. Example: a 400-byte span takes 390 bytes plus a
        /// 10-byte Void, but 398 bytes are appended.
        /// </summary>
        static long ReplaceBlock(ref long offset, byte[] data)
        {
            int fieldLen;
            long newLen = 0;

            if (debugging)
                debugFile.WriteLine("ReplaceBlock at " + DecAndHex(offset) + " with data of length "
                    + DecAndHex(data.Length));

            if (offset != -1)
            {
                while (ExpandBlock(offset)) ;

                // +1 skips the EC ID that ExpandBlock wrote.
                br.BaseStream.Seek(offset + 1, SeekOrigin.Begin);

                newLen = GetDataSize(out fieldLen);

                if (debugging)
                    debugFile.WriteLine("Length of expanded block = " + DecAndHex(newLen));

                newLen = newLen + fieldLen;
                newLen++;
            }

            if (offset != -1 && (newLen >= (data.Length + 3) || newLen == data.Length))
            {
                if (debugging)
                    debugFile.WriteLine("It fits in the existing location");

                bw.BaseStream.Seek(offset, SeekOrigin.Begin);
                bw.Write(data);

                if (newLen != data.Length)
                {
                    newLen = newLen - data.Length;
                    // The writer sits just after the data, so the Void is written there; the
                    // offset argument is not used when skipSeek is true.
                    CreateVoid(0, newLen, true);
                }

                newLen = 0;
            }
            else
            {
                bw.BaseStream.Seek(0, SeekOrigin.End);
                offset = bw.BaseStream.Position;

                if (debugging)
                    debugFile.WriteLine("It didn't fit, change it into a void and add it at the end "
                        + DecAndHex(offset));

                bw.Write(data);
                bw.Flush();
                newLen = data.Length;
            }

            return newLen;
        }


        /// <summary>
        /// Reads an element ID and size field at the reader's position. The ID text joins each
        /// byte's hex form without zero padding, e.g. 1A 45 DF A3 gives "1A45DFA3", matching the
        /// Elements keys. Sets IDPlusLen to the header length and leaves the reader at the first
        /// data byte.
        /// </summary>
        static MKID GetID()
        {
            MKID mki = new MKID();
            String result;
            int idLength, count;
            byte nextmk;
            long startID;
            long startPos;
            startPos = startID = br.BaseStream.Position;

            nextmk = br.ReadByte();
            idLength = IDLength(nextmk);
            result = nextmk.ToString("X");

            for (count = 0; count < idLength - 1; count++)
            {
                nextmk = br.ReadByte();
                result = result + nextmk.ToString("X");
            }

            mki.ID = result;
            mki.offset = startID;
            mki.IDLen = (int)(br.BaseStream.Position - startID);

            startID = br.BaseStream.Position;
            mki.len = GetDataSize(out mki.dsLen);

            IDPlusLen = br.BaseStream.Position - startPos;

            return mki;
        }


        /// <summary>
        /// ID width from the leading bits of the first byte: a high nibble of 8 or more gives 1, 4
        /// to 7 gives 2, 2 or 3 gives 3, anything lower gives 4. E.g. 0xEC gives 1, 0x4D gives 2,
        /// 0x1A gives 4.
        /// </summary>
        static int IDLength(byte b)
        {
            //Values are known ahead of time
            b = (byte)(b >> 4);

            if (b >= 0x8) return 1;
            if (b >= 0x4) return 2;
            if (b >= 0x2) return 3;

            return 4;
        }


        /// <summary>
        /// Size field width from the leading zero bits; a zero high nibble moves the low nibble up
        /// and adds 4, so 0x08 gives 5 and 0x01 gives 8.
        /// </summary>
        static int DataSizeLength(byte b)
        {
            byte firstNibble = (byte)(b >> 4);

            if (firstNibble == 0x00)
            {
                // 4 is 1 + 3, the 8 digits remaining minus the standard 4
                b = (byte)(b << 4);

                return IDLength(b) + 4;
            }
            else
                return IDLength(b);
        }


        /// <summary>
        /// Reads a size field: a one-byte field returns its low 7 bits, while wider fields drop the
        /// marker bit and append the following bytes big-endian. Example: 40 3A gives 58. An 8-byte
        /// field starts with 01, which adds nothing, and seven bytes follow. A lone 0xFF, the
        /// unknown-size marker, throws.
        /// </summary>
        static long GetDataSize(out int fieldLen)
        {
            long result;
            int i;
            byte nextByte;
            result = 0;

            nextByte = br.ReadByte();

            if (nextByte == (byte)0xFF)
                RaiseCustomException("Unknown length not supported at " +
                    (br.BaseStream.Position - 1) + ".");

            fieldLen = DataSizeLength(nextByte);

            if (fieldLen == 1)
            {
                return nextByte & 0x7F;
            }

            if (fieldLen < 8)
                result = nextByte ^ (1 << (8 - fieldLen));

            for (i = 0; i < fieldLen - 1; i++)
            {
                nextByte = br.ReadByte();
                result = result << 0x8;
                result += nextByte;
            }

            return result;
        }


        /// <summary>
        /// Truncates to a whole number first.
        /// </summary>
        static int GetDataSizeLength(double len)
        {
            return GetDataSizeLength((long)len);
        }


        /// <summary>
        /// Bytes needed for a size field, which carries 7 value bits per byte: below 127 needs 1,
        /// up to 16,383 needs 2, and 16,384 needs 3. Also used to size plain numbers for writing.
        /// </summary>
        static int GetDataSizeLength(long len)
        {
            if (len < 0x7F)
                return 1;
            else if (len <= 0x3FFF)
                return 2;
            else if (len <= 0x1FFFFF)
                return 3;
            else if (len <= 0xFFFFFFF)
                return 4;
            else if (len <= 0x7FFFFFFFF)
                return 5;
            else if (len <= 0x3FFFFFFFFFF)
                return 6;
            else if (len <= 0x1FFFFFFFFFFFF)
                return 7;
            else
                return 8;
        }


        /// <summary>
        /// Big-endian unsigned number of len bytes; len 0 gives 0.
        /// </summary>
        static long ReadNumber(long len)
        {
            long result;
            byte nextByte;
            int i;

            result = 0;

            for (i = 0; i < len; i++)
            {
                result = result << 8;
                nextByte = br.ReadByte();
                result = result + (int)nextByte;
            }

            return result;
        }


        /// <summary>
        /// Writes len as a size field at the writer's position. With newBlock true the width is the
        /// needed one or forceDataLen; otherwise it is the width of the field already in the file,
        /// read through the reader at the same position. Returns false and writes nothing when len
        /// needs more bytes than that width, e.g. 20,000 into a 2-byte field.
        /// </summary>
        static bool PutDataSize(long len, bool newBlock = false, int forceDataLen = -1)
        {
            int origlen;
            int fieldLen;
            byte[] sizeField;
            int i;

            if (forceDataLen == -1)
                fieldLen = GetDataSizeLength(len);
            else
                fieldLen = forceDataLen;

            if (newBlock)
            {
                origlen = fieldLen;
            }
            else
            {
                br.BaseStream.Position = bw.BaseStream.Position;
                byte b = br.ReadByte();
                origlen = DataSizeLength(b);
            }

            if (fieldLen > origlen)
                return false;

            sizeField = CreateDataSizeField(len, origlen);

            for (i = sizeField.Length - 1; i >= 0; i--)
                bw.Write(sizeField[i]);

            return true;
        }


        /// <summary>
        /// Adds the EBML width marker to blockLength and returns the bytes low first, so callers
        /// copy them backwards. Example: 58 at width 2 gives 0x403A, returned as 3A 40. A width
        /// outside 1 to 8 gives null.
        /// </summary>
        private static byte[] CreateDataSizeField(long blockLength, int forceLen = 0)
        {
            if (forceLen == 0)
            {
                //Determine the length of the data size field
                forceLen = GetDataSizeLength(blockLength);
            }

            long markedSize;

            switch (forceLen)
            {
                case 1:
                    markedSize = 0x80 + blockLength;
                    break;
                case 2:
                    markedSize = 0x4000 + blockLength;
                    break;
                case 3:
                    markedSize = 0x200000 + blockLength;
                    break;
                case 4:
                    markedSize = 0x10000000 + blockLength;
                    break;
                case 5:
                    markedSize = 0x800000000 + blockLength;
                    break;
                case 6:
                    markedSize = 0x40000000000 + blockLength;
                    break;
                case 7:
                    markedSize = 0x2000000000000 + blockLength;
                    break;
                case 8:
                    markedSize = 0x100000000000000 + blockLength;
                    break;
                default:
                    return null;
            }

            byte[] oArr = new byte[forceLen];
            int i;

            for (i = 0; i < forceLen; i++)
            {
                oArr[i] = (byte)((markedSize >> (8 * i)) & 0xFF);
            }

            return oArr;
        }


        /// <summary>
        /// Four bytes reversed from BitConverter's order, which is big-endian order on
        /// little-endian hosts.
        /// </summary>
        static void AddIntToList(ref List<byte> listData, int data)
        {
            byte[] bData;
            int i;

            bData = BitConverter.GetBytes(data);

            for (i = bData.Length - 1; i >= 0; i--)
                listData.Add(bData[i]);
        }


        /// <summary>
        /// Same as AddIntToList for eight bytes.
        /// </summary>
        static void AddLongToList(ref List<byte> listData, long data)
        {
            byte[] bData;
            int i;

            bData = BitConverter.GetBytes(data);

            for (i = bData.Length - 1; i >= 0; i--)
                listData.Add(bData[i]);
        }


        /// <summary>
        /// Truncates to a whole number first.
        /// </summary>
        static byte[] NumberToByteArray(double num, int len)
        {
            return NumberToByteArray((long)num, len);
        }


        /// <summary>
        /// Lowest len bytes of num, most significant first, with higher bytes dropped. Example:
        /// 1,000,000 with len 3 gives 0F 42 40.
        /// </summary>
        static byte[] NumberToByteArray(long num, int len)
        {
            byte[] bytes;
            byte[] numberBytes = new byte[len];

            bytes = BitConverter.GetBytes(num);

            int k = 0;

            for (int i = len - 1; i >= 0; i--)
            {
                numberBytes[k++] = bytes[i];
            }

            return numberBytes;
        }


        /// <summary>
        /// Element data decoded as UTF-8.
        /// </summary>
        static string ReadString(long len)
        {
            byte[] result;

            result = ReadElementData(len);

            UTF8Encoding ue = new UTF8Encoding();

            return ue.GetString(result);
        }


        /// <summary>
        /// Reads element data, shortened to the bytes left in the file; a negative length or one
        /// over int.MaxValue throws.
        /// </summary>
        static byte[] ReadElementData(long len)
        {
            long remaining = br.BaseStream.Length - br.BaseStream.Position;

            if (len > remaining)
                len = remaining;

            if (len < 0 || len > int.MaxValue)
                RaiseCustomException("Invalid element length " + len + " at "
                    + br.BaseStream.Position + ".");

            return br.ReadBytes((int)len);
        }
    }
}
