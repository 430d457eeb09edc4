using System.Collections.Generic;
using System.IO;
using System.Text;

namespace AVILibrary
{
    public class AVILib
    {
        /// <summary>
        /// Returned unchanged by AVIGetVersion.
        /// </summary>
        private static string version = "1.9.0.0";          // The library verson.

        /// <summary>
        /// -1 means no INFO LIST has been found yet. ReadAVI resets it on every call because these
        /// statics hold state for one file at a time.
        /// </summary>
        static long infoOffset         = -1;   // Offset to the INFO FOURCC, the size + data is infoOffset + 4 ==> 4 bytes for 'LIST' then 4 bytes for byte length, followed by "INFO"
        static long secondaryInfoOffset = -1;  // Offset to other (secondary tagging) INFO FOURCC

        static long JunkOffset         = -1;   // Offset to JunkCC FOURCC
        /// <summary>
        /// Offset of the size field of the LIST that contains the chosen JUNK. 0 means that JUNK
        /// sits at the top level.
        /// </summary>
        static long JunkListSizeOffset = 0;
        /// <summary>
        /// Payload size of that containing LIST, used to shrink it when its trailing JUNK is turned
        /// into an INFO LIST.
        /// </summary>
        static long JunkListSize = 0;

        /// <summary>
        /// Filled by ReadAVI and DecodeTag. All of this static state makes the class unusable from
        /// more than one thread or file at a time.
        /// </summary>
        private static AVITags  tags;

        /// <summary>
        /// Each string has a matching toggle. On write, a field is emitted only when its toggle is
        /// true and its value is non-empty.
        /// </summary>
        public struct AVITags
        {
           public string name;
           public string artist;
           public string cast;
           public string producer;
           public string screenwriter;
           public string studio;
           public string comment;
           public string genre;
           public string releaseDate;
           public string contentRating;       // Classification or other restrictions.
           public string copyright;
           public string encodingTool;
           public string encodedBy;
           public string keywords;
           /// <summary>
           /// The toggles do not track what was read: DecodeTag sets only the strings, and
           /// MergeTags sets a toggle when it copies an existing value.
           /// </summary>
           public bool   nameToggle;
           public bool   artistToggle;
           public bool   castToggle;
           public bool   producerToggle;
           public bool   screenwriterToggle;
           public bool   studioToggle;
           public bool   commentToggle;
           public bool   genreToggle;
           public bool   releaseDateToggle;
           public bool   contentRatingToggle;
           public bool   copyrightToggle;
           public bool   encodingToolToggle;
           public bool   encodedByToggle;
           public bool   keywordsToggle;
        }

        struct INFOStruct
        {
            public string fourCC;
            public string value;
        }

        private static FileStream fs;
        private static BinaryReader br;
        private static BinaryWriter bw;
        private static long restoreOffset;
        private static long restoreLen;

        /// <summary>
        /// Reads the AVI header
        /// </summary>
        /// <param name="filename">The filename of the file.</param>
        /// <returns>Returns the tags.</returns>
        public static AVITags ReadAVITags(string filename)
        {
            ReadAVI(filename, false);
            return tags;
        }

        /// <summary>
        /// Writes AVI infomation tags to a file, if tag overwriting is disabled, only empty tags will be overwritten.
        /// </summary>
        /// <param name="filename">Filename</param>
        /// <param name="newTags">Tags to write</param>
        /// <returns>Returns true if the file was successfully written.</returns>
        public static bool WriteAVI(string filename, AVITags newTags)
        {
            // Read tags if file exists
            ReadAVI(filename, true);
            // Fields the caller left unset (toggle false) take the existing non-null values read
            // from the file, which keeps tags the caller did not set.
            MergeTags(ref newTags, tags);

            // Shares the stream that ReadAVI left open with keepOpen true. The readers are closed
            // here only on the success path.
            bw = new BinaryWriter(fs, System.Text.Encoding.UTF8);            
            byte[] newData = CreateInfoBlock(newTags);
            if (!ReplaceInfoBlock(newData))
            {
                RaiseCustomException("Failed replacing info block");
            }

            // A second INFO block found while reading is relabelled JUNK, so only the block just
            // written keeps tags.
            if (secondaryInfoOffset != -1)
            {
                CreateJunk(secondaryInfoOffset);
            }

            br.Close();
            bw.Close();

            return true;
        }

        /// <summary>
        /// Returns the version of the library
        /// </summary>
        /// <returns>string</returns>
        static public string AVIGetVersion()
        {
            return version;
        }

        #region Private functions

        /// <summary>
        /// Raisies an exception with a string (passed as an Exception, so you need a 'catch'...)
        /// </summary>
        /// <param name="message">String exception</param>
        private static void RaiseCustomException(string message)
        {
            throw new AVILibException(message);
        }

        /// <summary>
        /// Decodes an AVI 4cc tag into the struct
        /// </summary>
        /// <param name="tags">Tags struct</param>
        /// <param name="tagName">4cc name</param>
        /// <param name="tagValue">4cc clear text value</param>
        private static void DecodeTag(ref AVITags tags, string tagName, string tagValue)
        {
            switch(tagName)
            {
                case "INAM":
                    tags.name = tagValue;
                    break;
                case "IART":
                    tags.artist = tagValue;
                    break;
                case "ISTR":
                    tags.cast = tagValue;
                    break;
                case "IPRO":
                    tags.producer = tagValue;
                    break;
                case "IWRI":
                    tags.screenwriter = tagValue;
                    break;
                case "ISTD":
                    tags.studio = tagValue;
                    break;
                case "ICMT":
                    tags.comment = tagValue;
                    break;
                case "IGNR":
                    tags.genre = tagValue;
                    break;
                case "ICRD":
                    tags.releaseDate = tagValue;
                    break;
                case "IRTD":
                    tags.contentRating = tagValue;
                    break;
                case "ICOP":
                    tags.copyright = tagValue;
                    break;
                case "ISFT":
                    tags.encodingTool = tagValue;
                    break;
                case "ITCH":
                    tags.encodedBy = tagValue;
                    break;
                case "IKEY":
                    tags.keywords = tagValue;
                    break;
            }
        }

        /// <summary>
        /// Opens the AVI, sets up readers and checks that the file is a valid AVI.
        /// </summary>
        /// <param name="filename">The file to process.</param>
        private static void ReadAVI(string filename, bool keepOpen)
        {
            // Init file states
            tags = default(AVITags);

            // Reset offsets here for subsequent file reads.
            JunkOffset = infoOffset = secondaryInfoOffset = -1;
            JunkListSizeOffset = JunkListSize = 0;

            // Opened for read and write only when kept open for a write. When keepOpen is false
            // the stream is released by closing the reader.
            fs = File.Open(filename, FileMode.Open, keepOpen ? FileAccess.ReadWrite : FileAccess.Read, FileShare.ReadWrite);

            br = new BinaryReader(fs, Encoding.UTF8);
            try
            {
                string fourCC = ReadFourCC();
                if (fourCC != "RIFF")
                {
                    RaiseCustomException("Not a valid AVI file");
                    return;
                }

                // The end is worked out from the position just after the size field. This matches
                // RIFF, where the size counts the bytes that follow it, including the AVI form
                // type.
                long endAVI = br.BaseStream.Position;
                endAVI += br.ReadInt32();

                // Check AVI tag
                fourCC = ReadFourCC();
                if (fourCC != "AVI ")
                {
                    RaiseCustomException("Not a valid AVI file.");
                    return;
                }

                while (br.BaseStream.Position < endAVI)
                {
                    // RIFF chunks start on even offsets, so an odd-sized chunk is followed by one
                    // pad byte that has to be skipped.
                    if ((br.BaseStream.Position % 2) == 1)     // Data should be word aligned
                    {
                        br.BaseStream.Position += 1;
                    }

                    fourCC = ReadFourCC();
                    long len = ReadChunkLength();

                    switch (fourCC)
                    {
                        case "LIST":
                            ReadList(len, true);
                            break;
                        case "JUNK":  // JUNK block seen at the top level only
                            {
                                if (JunkOffset == -1)
                                {
                                    // Only the first top-level JUNK is kept. Its offset points
                                    // back at the FOURCC, 8 bytes before the payload.
                                    JunkOffset = br.BaseStream.Position - 8;
                                }
                                br.BaseStream.Seek(len, SeekOrigin.Current);
                            }
                            break;
                        default:
                            br.BaseStream.Seek(len, SeekOrigin.Current);
                            break;
                    }
                }

            }
            catch (System.Exception e)
            {
                // Any read failure, including reading past the end of the file, is turned into an
                // AVILibException after the reader is closed.
                br.Close();
                RaiseCustomException(e.Message);
            }

            // If no INFO block was found generate an exception
            if (infoOffset == -1 && JunkOffset == -1)
            {
                RaiseCustomException("No INFO or JUNK block, can not be tagged.");
            }

            // Close the stream reader if it's not wanted to be left open.
            if (!keepOpen)
            {
                br.Close();
            }
        }

        /// <summary>
        /// Reads a treats Lists for tagging info
        /// </summary>
        /// <param name="len">The length of the List in bytes</param>
        private static void ReadList(long len, bool topLevel = false)
        {
            long len2,endPos;
            // Offset of this LIST's size field, which sits 4 bytes before the list type that is
            // read next.
            long lastListSizeOffset = br.BaseStream.Position - 4;
            long lastListSize = len;

            endPos = br.BaseStream.Position + len;
            while (br.BaseStream.Position < endPos)
            {
                if ((br.BaseStream.Position % 2) == 1) // Data should be word aligned
                {
                    br.BaseStream.Position += 1;
                }

                // Each pass reads only a FOURCC, with no length. The LIST case reads its own
                // length, while the INFO and movi cases use this list's len.
                var fourCC = ReadFourCC();               // Should be INFO

                switch (fourCC)
                {
                    case "LIST":
                        len2 = ReadChunkLength();
                        ReadList(len2);
                        break;
                    case "INFO":
                        {
                            if (infoOffset == -1) // Expected - primary INFO block
                            {
                                // Steps back 12 bytes over the "INFO", size and "LIST" fields, so
                                // the offset points at the LIST ID.
                                infoOffset = br.BaseStream.Position - 12;
                            }
                            else
                            {
                                if (secondaryInfoOffset == -1)
                                {
                                    secondaryInfoOffset = br.BaseStream.Position - 12; // Only support 1 secondary INFO
                                }
                                else
                                {
                                    RaiseCustomException("More than 2 INFO segments in file.");
                                }
                            }
                            // len includes the 4-byte "INFO" type, which has already been
                            // consumed.
                            ReadInfo(len - 4);
                            break;
                        }

                    case "movi":      // Don't go inside movie block
                        // A movi list must at least contain its 4-byte type, otherwise the skip
                        // would go backwards.
                        if (len < 4)
                        {
                            RaiseCustomException("Invalid chunk length.");
                        }
                        br.BaseStream.Seek(len-4, SeekOrigin.Current);
                        break;
                    default:
                        // Other list types such as hdrl are scanned as child chunks up to the end
                        // of this list. Their trailing JUNK can become the tag space.
                        ReadSubListItems(br.BaseStream.Position + len - 4, lastListSizeOffset, lastListSize, topLevel);
                        break;                    
                }
            }
        }

        /// <summary>
        /// Reads infomation tag items from an info List
        /// </summary>
        /// <param name="len">The length of the List in bytes</param>
        private static void ReadInfo(long len)
        {
            long startPos,endPos;

            endPos = br.BaseStream.Position + len;
            while (br.BaseStream.Position < endPos)
            {
                startPos = br.BaseStream.Position;

                string subFourCC = ReadFourCC();
                long subLen = ReadChunkLength();

                // Word align the calculated lenth too
                if ((subLen % 2) == 1)
                {
                    subLen += 1;
                }

                subLen += br.BaseStream.Position;

                string value = ReadZString(subLen);

                DecodeTag(ref tags, subFourCC, value);

                // Jumps to the padded end whether or not a terminator was found, so a string
                // missing its terminator does not shift the parse.
                br.BaseStream.Seek(subLen, SeekOrigin.Begin);
            }
        }

        /// <summary>
        /// Reads a NUL-terminated string
        /// </summary>
        /// <param name="endPos">End of string position.</param>
        /// <returns></returns>
        private static string ReadZString(long endPos)
        {
            List<char> s = new List<char>();

            while (br.BaseStream.Position < endPos)
            {
                // ReadChar decodes UTF-8, so one character can use more than one byte. The loop
                // stops at a NUL or at endPos.
                char c = br.ReadChar();
                if (c == 0)
                {
                    break;
                }
                s.Add(c);
            }

            return new string(s.ToArray());
        }

        /// <summary>
        /// Read items from the sub-lists, handle the sub-list as needed
        /// </summary>
        /// <param name="endPos"></param>
        private static void ReadSubListItems(long endPos,long lastListSizeOffset,long lastListSize,bool topLevel=false)
        {
            while (br.BaseStream.Position < endPos)
            {
                if ((br.BaseStream.Position % 2) == 1) // Data should be word aligned
                {
                    br.BaseStream.Position += 1;
                }

                var fourCC = ReadFourCC();
                var len = ReadChunkLength();

                switch (fourCC)
                {
                    case "LIST":
                        ReadList(len);
                        break;
                    case "JUNK":
                        // A JUNK is recorded only when it is the last chunk of a list directly
                        // under the RIFF. Later matches replace earlier ones.
                        if((topLevel == true) && ((br.BaseStream.Position + len ) >= endPos))
                        {
                          JunkListSizeOffset = lastListSizeOffset;
                          JunkListSize = lastListSize;
                          JunkOffset = br.BaseStream.Position - 8;
                        }
                        br.BaseStream.Seek(len, SeekOrigin.Current);
                        break;
                    default:
                        br.BaseStream.Seek(len, SeekOrigin.Current);
                        break;                    
                }
            }
        }

        /// <summary>
        /// Reads a FourCC from the file
        /// </summary>
        /// <returns>The fourcc</returns>
        private static string ReadFourCC()
        {
            char[] fourCC = new char[4] { ' ', ' ', ' ', ' ' };
            // ReadChars replaces the preset spaces. Near the end of the stream it may return fewer
            // than 4 characters, and the comparisons that follow then fail.
            fourCC = br.ReadChars(4);

            return new string(fourCC);
        }

        /// <summary>
        /// Reads a chunk length from the file
        /// </summary>
        /// <returns>The chunk length</returns>
        private static int ReadChunkLength()
        {
            int len = br.ReadInt32();
            // Lengths are read as signed 32-bit values. Anything at or above 2^31 comes out
            // negative and is rejected.
            if (len < 0)
            {
                RaiseCustomException("Invalid chunk length.");
            }
            return len;
        }

        /// <summary>
        /// Writes a FourCC to the file
        /// </summary>
        /// <param name="fourcc">Four char FourCC</param>
        private static void WriteFourCC(string fourcc)
        {
            char[] fourCC = fourcc.ToCharArray();

            foreach (char c in fourCC)
            {
                // With the UTF-8 writer, each ASCII character becomes exactly one byte.
                bw.Write(c);
            }
        }

        /// <summary>
        /// Puts a 4cc into a byte List for later creation of info block
        /// </summary>
        /// <param name="fourcc">The 4CC</param>
        /// <param name="data">The byte List to put it into</param>
        private static void PutFourCC(string fourcc, ref List<byte> data)
        {
            char[] fourCC = fourcc.ToCharArray();

            foreach (char c in fourCC)
            {
                // Convert.ToByte throws for characters above 255, so FOURCCs must be single-byte
                // characters.
                data.Add(System.Convert.ToByte(c));
            }
        }

        /// <summary>
        /// Writes A NUL-terminated string to a memory stream
        /// </summary>
        /// <param name="s">The string to write</param>
        /// <param name="data">The Collection of byte to put it into</param>
        private static void PutZString(string s, ref List<byte> data)
        {
            byte[] stringData = System.Text.Encoding.UTF8.GetBytes(s);

            // PutLen, with room for the null terminator.
            stringData = System.BitConverter.GetBytes(stringData.Length + 1);
            foreach (byte itemB in stringData)
            {
                data.Add(itemB);
            }

            // Put the string
            stringData = System.Text.Encoding.UTF8.GetBytes(s);
            foreach (byte itemB in stringData)
            {
                data.Add(itemB);
            }

            // and a NULL terminator
            data.Add(0);
        }

        /// <summary>
        /// Creates a complete info INFO block from the passed tags
        /// </summary>
        /// <param name="tags">The tags to use.</param>
        /// <returns>The INFO block in bytes.</returns>
        private static byte[] CreateInfoBlock(AVITags tags)
        {
            // The block starts with the "INFO" type. The LIST ID and size are supplied by
            // ReplaceInfoBlock, so data.Length equals the LIST size.
            List<byte> infoByte = new List<byte>();

            PutFourCC("INFO", ref infoByte);
            
            CreateTags(ref infoByte, tags);

            return infoByte.ToArray();
        }

        /// <summary>
        /// Expands a JUNK into a LIST
        /// </summary>
        /// <param name="offset"></param>
        /// <returns></returns>
        private static bool ExpandListBlock(long offset)
        {
            br.BaseStream.Seek(offset, SeekOrigin.Begin);
            string fourCC = ReadFourCC();
            if (fourCC != "LIST")
            {
                RaiseCustomException("ExpandListBlock called but infoOffset doesn't point to a LIST");
                return false;
            }
            long len = ReadChunkLength();
            // Skips the LIST payload so the reader lands on whatever chunk comes straight after
            // it.
            br.BaseStream.Seek(len, SeekOrigin.Current);
            
            fourCC = ReadFourCC();
            if (fourCC == "JUNK")
            {
                // The new LIST length covers the old LIST payload, the JUNK header (8 bytes) and
                // the JUNK payload. For example, 40 + 8 + 24 gives 72.
                len += ReadChunkLength() + 8;

                // Only the LIST size field at offset + 4 is rewritten. The JUNK bytes stay in
                // place and are now read as part of the LIST payload.
                bw.BaseStream.Seek(offset + 4, SeekOrigin.Begin);
                bw.Write((int)len);
                bw.Flush();
                return true;
            }

            return false;
        }
        
        /// <summary>
        /// Inserts (or replaces) the INFO block in the file.
        /// </summary>
        /// <param name="data">The byte[] to insert.</param>
        /// <returns>true for success, false for failure.</returns>
        private static bool ReplaceInfoBlock(byte[] data)
        {
            long currentLen;
            bool retry = false;

            while(true)
            {
                // If no INFO block was expected, treat for inserting one
                if (infoOffset == -1)
                {
                    // Check for writeable junk block at top level
                    if (JunkOffset == -1)
                    {
                        RaiseCustomException("No INFO or top level JUNK block, can not be tagged.");
                    }
                    // Delete the junk block, create an INFO block. This block should be big enough for that, otherwise raise an exception.
                    br.BaseStream.Seek(JunkOffset+4, SeekOrigin.Begin);
                    currentLen = br.ReadInt32();
                    // infoOffset is -1 on this path, so the restore below seeks to that value.
                    restoreOffset = infoOffset;  // For restore if it fails
                    restoreLen = currentLen;

                    // The JUNK payload must hold at least this many bytes before it can be turned
                    // into an INFO LIST.
                    if (currentLen < 36)
                    {
                        RaiseCustomException("No INFO block and first JUNK block too small");
                    }

                    try
                    {
                        // Before overwriting the JUNK with a LIST update the enclosing LIST item sizes
                        if(JunkListSizeOffset == 0)
                        {
                          JunkListSizeOffset = JunkOffset;
                        }

                        bw.BaseStream.Seek(JunkListSizeOffset, SeekOrigin.Begin);
                        // The enclosing LIST is shrunk by the whole JUNK chunk (header plus
                        // payload), because the bytes turned into LIST are treated as no longer
                        // belonging to it.
                        JunkListSize -= (currentLen + 8);
                        bw.Write((int)JunkListSize);

                        // Only the four-character ID is overwritten. The existing size field at
                        // JunkOffset + 4 becomes the new LIST's size.
                        bw.BaseStream.Position = JunkOffset;
                        WriteFourCC("LIST");
                        infoOffset = JunkOffset;
                        bw.Flush();                        
                    }
                    catch (System.Exception ex)
                    {
                        // Try to restore things
                        bw.BaseStream.Seek(restoreOffset, SeekOrigin.Begin);
                        WriteFourCC("JUNK");
                        bw.Write(restoreLen);
                        RaiseCustomException("Failed trying to turn JUNK block into LIST, Error = " + ex.Message);
                    }
                }

                // If the LIST has a JUNK block directly after replace the JUNK too and make it part of the LIST:
                while (ExpandListBlock(infoOffset)) { };


                // Read the current LIST block size
                br.BaseStream.Seek(infoOffset + 4, SeekOrigin.Begin);
                currentLen = br.ReadInt32();

                restoreOffset = infoOffset;  // For restore if it fails
                restoreLen = currentLen;

                // Check if direct replacement or a bit more complex
                try
                {
                    // Rewrites in place only when the new block fits exactly or leaves at least 8
                    // spare bytes for a JUNK header over the rest. A gap of 1 to 8 bytes cannot
                    // hold a JUNK header, so that case falls through to the retry path.
                    if ((currentLen == data.Length) || (currentLen > (data.Length + 8)))
                    {
                        // The following is safe for writing data + any needed JUNK (it'll reduce the size of the existing file)
                        bw.BaseStream.Position = br.BaseStream.Position - 4;

                        // Write the new size
                        bw.Write(data.Length);

                        // Write the new data
                        bw.Write(data);

                        // If the new data is smaller than the old data we need to write a JUNK block to replace the remainder of the original INFO block.
                        // This keeps the file size the same and makes sure no truncation happens.
                        if (currentLen > data.Length)
                        {
                            // The JUNK payload is the old length less the new data and the 8-byte
                            // JUNK header. For example, an old length of 100 with 60 new bytes
                            // leaves a JUNK chunk declaring 32 bytes.
                            currentLen -= (data.Length + 8);
                            WriteFourCC("JUNK");
                            bw.Write((int)currentLen);
                        }
                        bw.Flush();
                        return true;
                    }
                    else
                    {
                        // Runs at most once per call, and not when the INFO LIST already is the
                        // converted JUNK. The INFO LIST is relabelled JUNK, and the next loop turns
                        // the top-level JUNK into the INFO LIST instead.
                        if ((JunkOffset != -1) && (retry == false) && (infoOffset != JunkOffset)) // Try Junk From start and break out to try again
                        {
                            retry = true;
                            br.BaseStream.Seek(infoOffset, SeekOrigin.Begin);
                            string fourCC = ReadFourCC();
                            // Turn start of INFO block into a JUNK block
                            if (fourCC == "LIST")
                            {
                                bw.BaseStream.Seek(infoOffset, SeekOrigin.Begin);
                                WriteFourCC("JUNK");
                            }
                            // Setting infoOffset to -1 sends the next pass through the
                            // JUNK-to-LIST branch at the top of the loop.
                            infoOffset = -1;        // Do JUNK replacement in next loop.
                            continue;
                        }
                    }
                    return false;
                }
                catch (System.Exception ex)
                {
                    // Try to restore things
                    bw.BaseStream.Seek(restoreOffset, SeekOrigin.Begin);
                    WriteFourCC("JUNK");
                    bw.Write(restoreLen);
                    RaiseCustomException("Failed trying to turn JUNK block into LIST, Error = " + ex.Message);
                    break;
                }
            }
            return false;
        }

        /// <summary>
        /// Used to set-up a new tagging structure taking into account existing tags and no-overwrite flags.
        /// </summary>
        /// <param name="tag1">The new tags to ammend.</param>
        /// <param name="tag2">The orginal tags.</param>
        private static void MergeTags(ref AVITags tag1, AVITags tag2)
        {
            if (!tag1.nameToggle)
            {
                if (tag2.name != null)
                {
                    tag1.name = tag2.name;
                    tag1.nameToggle = true;
                }
            }

            if (!tag1.artistToggle)
            {
                if (tag2.artist != null)
                {
                    tag1.artist = tag2.artist;
                    tag1.artistToggle = true;
                }
            }
            if (!tag1.castToggle)
            {
                if (tag2.cast != null)
                {
                    tag1.cast = tag2.cast;
                    tag1.castToggle = true;
                }
            }
            if (!tag1.screenwriterToggle)
            {
                if (tag2.screenwriter != null)
                {
                    tag1.screenwriter = tag2.screenwriter;
                    tag1.screenwriterToggle = true;
                }
            }

            if (!tag1.producerToggle)
            {
                if (tag2.producer != null)
                {
                    tag1.producer = tag2.producer;
                    tag1.producerToggle = true;
                }
            }

            if (!tag1.studioToggle)
            {
                if (tag2.studio != null)
                {
                    tag1.studio = tag2.studio;
                    tag1.studioToggle = true;
                }
            }

            if (!tag1.commentToggle)
            {
                if (tag2.comment != null)
                {
                    tag1.comment = tag2.comment;
                    tag1.commentToggle = true;
                }
            }
            if (!tag1.genreToggle)
            {
                if (tag2.genre != null)
                {
                    tag1.genre = tag2.genre;
                    tag1.genreToggle = true;
                }
            }
            if (!tag1.releaseDateToggle)
            {
                if (tag2.releaseDate != null)
                {
                    tag1.releaseDate = tag2.releaseDate;
                    tag1.releaseDateToggle = true;
                }
            }
            if (!tag1.contentRatingToggle)
            {
                if (tag2.contentRating != null)
                {
                    tag1.contentRating = tag2.contentRating;
                    tag1.contentRatingToggle = true;
                }
            }
            if (!tag1.copyrightToggle)
            {
                if (tag2.copyright != null)
                {
                    tag1.copyright = tag2.copyright;
                    tag1.copyrightToggle = true;
                }
            }
            if (!tag1.encodingToolToggle)
            {
                if (tag2.encodingTool != null)
                {
                    tag1.encodingTool = tag2.encodingTool;
                    tag1.encodingToolToggle = true;
                }
            }
            if (!tag1.encodedByToggle)
            {
                if (tag2.encodedBy != null)
                {
                    tag1.encodedBy = tag2.encodedBy;
                    tag1.encodedByToggle = true;
                }
            }
            if (!tag1.keywordsToggle)
            {
                if (tag2.keywords != null)
                {
                    tag1.keywords = tag2.keywords;
                    tag1.keywordsToggle = true;
                }
            }
        }
        
        /// <summary>
        /// Creates a name/value FourCC and encodes it into a Memory Stream.
        /// </summary>
        /// <param name="byteList">Collection of bytes To Use For this.</param>
        /// <param name="tag">The 4CC tag to encode value to.</param>
        /// <param name="value">The tag value.</param>
        private static void CreateNameValue(ref List<byte> byteList, string tag, string value)
        {
            // Null or empty values are left out, so an unset toggle and an empty string both
            // produce no chunk.
            if (tag == null || tag == "" || value == null || value == "")
                return;

            // put the tag - INAM
            PutFourCC(tag, ref byteList);
            PutZString(value, ref byteList);

            // Make sure that the chunk size is word aligned by padding to a word boundry.
            if ((byteList.Count % 2) != 0)
            {
                byteList.Add(0);
            }
        }

        /// <summary>
        /// Creates an INFO list block from the given tags
        /// </summary>
        /// <param name="byteList">The Collection of bytes use for this.</param>
        /// <param name="tags">AVI Tags</param>
        /// <returns>A LIST INFO block</returns>
        private static byte[] CreateTags(ref List<byte> byteList, AVITags tags)
        {
            if (tags.nameToggle)
            {
                CreateNameValue(ref byteList, "INAM", tags.name);
            }

            if (tags.artistToggle)
            {
                CreateNameValue(ref byteList, "IART", tags.artist);
            }

            if (tags.castToggle)
            {
                CreateNameValue(ref byteList, "ISTR", tags.cast);
            }

            if (tags.screenwriterToggle)
            {
                CreateNameValue(ref byteList, "IWRI", tags.screenwriter);
            }
           
            if(tags.producerToggle)
            {
                CreateNameValue(ref byteList, "IPRO", tags.producer);
            }
            if (tags.studioToggle)
            {
                CreateNameValue(ref byteList, "ISTD", tags.studio);
            }
            if (tags.commentToggle)
            {
                CreateNameValue(ref byteList, "ICMT", tags.comment);
            }
            if (tags.genreToggle)
            {
                CreateNameValue(ref byteList, "IGNR", tags.genre);
            }
            if (tags.releaseDateToggle)
            {
                CreateNameValue(ref byteList, "ICRD", tags.releaseDate);
            }
            if (tags.contentRatingToggle)
            {
                CreateNameValue(ref byteList, "IRTD", tags.contentRating);
            }
            if (tags.copyrightToggle)
            {
                CreateNameValue(ref byteList, "ICOP", tags.copyright);
            }
            if (tags.encodingToolToggle)
            {
                CreateNameValue(ref byteList, "ISFT", tags.encodingTool);
            }
            if (tags.encodedByToggle)
            {
                CreateNameValue(ref byteList, "ITCH", tags.encodedBy);
            }
            if (tags.keywordsToggle)
            {
                CreateNameValue(ref byteList, "IKEY", tags.keywords);
            }

            return byteList.ToArray();
        }
        
        /// <summary>
        /// Replaces data in the legacy INFO block with JUNK (some old decoders become confused if an INFO block is in here as well as new tags)
        /// </summary>
        /// <param name="offset">File 0 based offset of block.</param>
        private static void CreateJunk(long offset)
        {
            br.BaseStream.Position = offset;
            ReadFourCC();
            int len = br.ReadInt32();

            bw.BaseStream.Position = offset;
            WriteFourCC("JUNK");
            bw.Write(len);
        }
        #endregion
    }

    /// <summary>
    /// ApplicationException
    /// </summary>
    public class AVILibException : System.ApplicationException
    {
        public AVILibException(string message)
            : base(message)
        {
        }
    }

}
