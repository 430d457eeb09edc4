/*
 * Reads and writes the file-level metadata of Windows Media files through the COM metadata editor
 * that WindowsMediaWrapper.CreateEditor returns. FillTags opens the file and casts the editor to
 * IWMHeaderInfo3. It then walks every stream 0 attribute to fill a WMVTags struct and a table from
 * attribute name to index, and reads the markers into chapters. A read flushes and drops the
 * editor at once. A write keeps it open, clears the toggle of each requested value that already
 * matches the file, writes the remaining toggled values by modifying, adding or deleting
 * attributes, then flushes. The editor, the header interface and the name table live in static
 * fields, so they describe one file at a time and each open replaces them.
 */
using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Runtime.InteropServices;

namespace WMVLibrary
{
    /// <summary>
    /// Carries the failures this class turns into its own messages, including COM errors and other
    /// exceptions rethrown with only their message text.
    /// </summary>
    public class WMVLibException : ApplicationException
    {
        public WMVLibException(string message) : base(message) {}
    }

    //HRESULTs that we specifically need to check for
    public enum ComError
    {
        /// <summary>
        /// HRESULTs compared against COMException.ErrorCode; the unchecked cast keeps the high bit
        /// set, so each value is stored as a negative int.
        /// </summary>
        NS_E_FILE_OPEN_FAILED = unchecked((int)0xC00D001D),
        NS_E_ATTRIBUTE_READ_ONLY = unchecked((int)0xC00D0BD6),
        NS_E_INVALID_REQUEST = unchecked((int)0xC00D002B),
        ASF_E_NOTFOUND = unchecked((int)0xC00D07F0)
    }

    /// <summary>
    /// These values go straight to the native attribute calls, so each number must match the native
    /// type code.
    /// </summary>
    public enum WMT_ATTR_DATATYPE
    {
        WMT_TYPE_DWORD = 0,
        WMT_TYPE_STRING = 1,
        WMT_TYPE_BINARY = 2,
        WMT_TYPE_BOOL = 3,
        WMT_TYPE_QWORD = 4,
        WMT_TYPE_WORD = 5,
        WMT_TYPE_GUID = 6
    }

    /// <summary>
    /// The uint base lets 0xFFFFFFFF be stored without an unchecked cast.
    /// </summary>
    public enum WMT_CODEC_INFO_TYPE : uint
    {
        WMT_CODECINFO_AUDIO = 0,
        WMT_CODECINFO_VIDEO = 1,
        WMT_CODECINFO_UNKNOWN = 0xFFFFFFFF
    }

    /// <summary>
    /// With IUnknown-based binding, methods are called by vtable slot, not by name, so the
    /// declaration order must follow the native interface: the base editor methods first, then
    /// OpenEx.
    /// </summary>
    [ComImport,
      Guid("203CFFE3-2E18-4fdf-B59D-6E71530534CF"),
      InterfaceType(ComInterfaceType.InterfaceIsIUnknown)
    ]
    public interface IWMMetadataEditor2
    {
        //IWMMetadataEditor
        void Open([In, MarshalAs(UnmanagedType.LPWStr)] String pwszFilename);
        void Close();
        void Flush();
        //IWMMetadataEditor2
        void OpenEx(
            [In, MarshalAs(UnmanagedType.LPWStr)] String pwszFilename,
            [In] uint dwDesiredAccess,
            [In] uint dwShareMode);
    }

    /// <summary>
    /// As with the editor interface, calls go by slot, so the methods are listed in native
    /// inheritance order and none may be reordered or removed.
    /// </summary>
    [ComImport,
      Guid("15CC68E3-27CC-4ECD-B222-3F5D02D80BD5"),
      InterfaceType(ComInterfaceType.InterfaceIsIUnknown)
    ]
    public interface IWMHeaderInfo3
    {
        void GetAttributeCount([In] ushort wStreamNum, out ushort pcAttributes);
        void GetAttributeByIndex(
            [In] ushort wIndex,
            [In, Out] ref ushort pwStreamNum,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszName,
            [In, Out] ref ushort pcchNameLen,
            out WMT_ATTR_DATATYPE pType,
            [Out, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In, Out] ref ushort pcbLength);
        UInt64 GetAttributeByName(
            [In, Out] ref ushort pwStreamNum,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszName,
            out WMT_ATTR_DATATYPE pType,
            [Out, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In, Out] ref ushort pcbLength);
        UInt64 SetAttribute(
            [In] ushort wStreamNum,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszName,
            [In] WMT_ATTR_DATATYPE pType,
            [In, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In] ushort pcbLength);
        void GetMarkerCount([Out] out ushort pwStreamNum);
        void GetMarker(
            [In] ushort wIndex,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszMarkerName,
            [In, Out] ref ushort pcchMarkerNameLen,
            out UInt64 pcnsMarkerNameTime);
        void AddMarker(
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszName,
            [In] UInt64 pcnsMarkerNameTime);
        void RemoveMarker([In] ushort wIndex);
        void GetScriptCount([Out] out ushort pcScripts);
        void GetScript(
            [In] ushort wIndex,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszType,
            [In, Out] ref ushort pcchTypeLen,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszCommand,
            [In, Out] ref ushort pcchCommandLen,
            out UInt64 pcnsScriptTime);
        void AddScript(
            [In, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszType,
            [In, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszCommand,
            [In] UInt64 cnsScriptTime);
        void RemoveScript([In] ushort wIndex);
        void GetCodecInfoCount([Out] out ushort wIndex);
        void GetCodecInfo(
            [In] ushort wIndex,
            [In, Out] ref ushort pcchName,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszName,
            [In, Out] ref ushort pcchDescription,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszDescription,
            out WMT_CODEC_INFO_TYPE pCodecType,
            [In, Out] ref ushort pcbCodecInfo,
            [Out, MarshalAs(UnmanagedType.LPArray)] byte[] pbCodecInfo);
        //IWMHeaderInfo2
        void GetAttributeCountEx(
            [In] ushort wStreamNum,
            [Out] out ushort wIndex);
        void GetAttributeIndices(
            [In] ushort wStreamNum,
            [In, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszName,
            [In] ushort pwLangIndex,
            [Out, MarshalAs(UnmanagedType.LPArray)] ushort[] pwIndices,
            [In, Out] ref UInt64 pwCount);
        /// <summary>
        /// Passing a null name buffer and value array with zero lengths makes the call report the
        /// needed sizes through pcchNameLen and pcbLength; GetAttributeByIndex relies on this.
        /// </summary>
        void GetAttributeByIndexEx(
            [In] ushort wStreamNum,
            [In] ushort wIndex,
            [Out, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszName,
            [In, Out] ref ushort pcchNameLen,
            out WMT_ATTR_DATATYPE pType,
            out ushort pwLangIndex,
            [Out, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In, Out] ref uint pcbLength);
        void ModifyAttribute(
            [In] ushort wStreamNum,
            [In] ushort windex,
            [In] WMT_ATTR_DATATYPE Type,
            [In] ushort wLangIndex,
            [In, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In] uint dwLength);
        /// <summary>
        /// The index of the new attribute comes back through pwIndex, which coreWriteTag stores in
        /// the name table.
        /// </summary>
        void AddAttribute(
            [In] ushort wStreamNum,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszName,
            [In, Out] ref ushort pwIndex,
            [In] WMT_ATTR_DATATYPE Type,
            [In] ushort wLangIndex,
            [In, MarshalAs(UnmanagedType.LPArray)] byte[] pValue,
            [In] uint dwLength);
        void DeleteAttribute(
            [In] ushort wStreamNum,
            [In] ushort wIndex);
        void AddCodecInfo(
            [In, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszName,
            [In, MarshalAs(UnmanagedType.LPWStr)] StringBuilder pwszDescription,
            [In] WMT_CODEC_INFO_TYPE pCodecType,
            [In, MarshalAs(UnmanagedType.LPArray)] byte[] pbCodecInfo);
    }

    public class mainClass
    {
        /// <summary>
        /// Set by FillTags; stays non-null after a call with leaveOpen true so WriteWMVTags can
        /// keep writing to the same open file.
        /// </summary>
        static IWMMetadataEditor2 metadataEditor = null;
        /// <summary>
        /// The same COM object as metadataEditor, reached through a cast (QueryInterface); every
        /// attribute and marker call goes through it.
        /// </summary>
        private static IWMHeaderInfo3 header;
        /// <summary>
        /// Maps attribute name to its ushort index in stream 0; coreWriteTag uses it to choose
        /// between modifying and adding an attribute.
        /// </summary>
        private static Hashtable attributesHash;
        private static String version = "1.6.0.0";

        public static String WMVGetVersion()
        {
            return version;
        }

        /// <summary>For reading the tags of a media file.</summary>
        /// <param name="filename">path of the media file</param>
        /// <returns>a struct containing the tags and the lenght of the media</returns>
        public static WMVTags ReadWMVTags(String filename)
        {
            WMVTags thisTags = new WMVTags();

            // Passing false for leaveOpen makes FillTags flush and release the editor before
            // returning, so the file is not held after a read.
            return FillTags(thisTags, filename, false, false);
        }

        /// <summary>For writing the tags that were established by the plugin</summary>
        /// <param name="filename">path of the file to write the tags to</param>
        /// <param name="tags">a struct containing all the tags</param>
        public static void WriteWMVTags(String filename, WMVTags tags)
        {
            WMVTags currentTags = new WMVTags();

            // leaveOpen is true here, so the editor, header and name table remain set for the
            // writes that follow.
            currentTags = FillTags(currentTags, filename, true, true);
            // tags is a value parameter, so the cleared toggles affect only this method's copy and
            // not the caller's struct.
            MergeTags(ref tags, currentTags);

            WriteTags(tags, currentTags);

            // Flush commits the changes to the file; the reference is then dropped.
            metadataEditor.Flush();
            metadataEditor = null;
        }

        /// <summary>
        /// Always throws, so each call site ends its path here even though the compiler treats the
        /// call as returning.
        /// </summary>
        private static void RaiseCustomException(String message)
        {
            throw new WMVLibException(message);
        }

        private static void GetAttributeByIndex(ushort i, out String attrName, out byte[] attrValue)
        {
            WMT_ATTR_DATATYPE attrType;

            GetAttributeByIndex(i, out attrName, out attrValue, out attrType);
        }

        /// <summary>
        /// Uses the two-call size query: the first call passes a null name buffer and value array
        /// with zero lengths, so nameLen and attrLength come back holding the sizes. The buffers
        /// are then allocated at those sizes and the call is repeated to fill them. The out value
        /// named streamNum takes the language index slot and is not used.
        /// </summary>
        private static void GetAttributeByIndex(ushort i, out String attrName, out byte[] attrValue, out WMT_ATTR_DATATYPE attrType)
        {
            ushort nameLen = 0;
            StringBuilder name = null;
            ushort streamNum;
            uint attrLength = 0;

            attrValue = null;
            header.GetAttributeByIndexEx(0, i, name, ref nameLen, out attrType, out streamNum, attrValue, ref attrLength);
            name = new StringBuilder(nameLen);
            attrValue = new byte[attrLength];
            // Same index and stream 0 as the first call, now with buffers sized from the lengths
            // it returned.
            header.GetAttributeByIndexEx(0, i, name, ref nameLen, out attrType, out streamNum, attrValue, ref attrLength);

            attrName = name.ToString();
        }

        /// <summary>
        /// Rebuilds the name table from scratch and decodes each stream 0 attribute into theseTags.
        /// A WM/Picture that is not binary is only indexed; every other attribute goes through
        /// DecodeTag, which indexes the names it knows.
        /// </summary>
        private static void BuildHashTable(ref WMVTags theseTags)
        {
            try
            {
                ushort i;
                ushort attrCount;

                header.GetAttributeCountEx(0, out attrCount);

                // A new table replaces the old one each time, so indices left stale by an earlier
                // delete are discarded.
                attributesHash = new Hashtable(attrCount);

                for (i = 0; i < attrCount; i++)
                {
                    String tagName;
                    byte[] tagValue;
                    WMT_ATTR_DATATYPE tagType;

                    GetAttributeByIndex(i, out tagName, out tagValue, out tagType);

                    // Only a binary WM/Picture holds the pointer struct that ByteArrayToWMPicture
                    // parses; any other type is recorded by index alone, so a later cover write
                    // modifies or deletes that slot. The first occurrence of a name wins.
                    if (tagName == "WM/Picture" && tagType != WMT_ATTR_DATATYPE.WMT_TYPE_BINARY)
                    {
                        //not a picture structure, only remember where it is
                        if (!attributesHash.ContainsKey(tagName))
                        {
                            attributesHash.Add(tagName, i);
                        }
                        continue;
                    }

                    DecodeTag(ref theseTags, tagName, tagValue, i);
                }
            }
            catch (Exception e)
            {
                // Rethrown as WMVLibException with only the message text; the original type and
                // stack trace are not kept.
                RaiseCustomException(e.Message);
            }
        }

        /// <summary>
        /// Opens the file, then reads attributes and markers into theseTags. With leaveOpen true
        /// the editor stays open for writing; otherwise it is flushed and dropped in the finally
        /// block.
        /// </summary>
        private static WMVTags FillTags(WMVTags theseTags, String filename, bool toggle, bool leaveOpen)
        {
            try
            {
                // The import uses PreserveSig false, so a failing HRESULT from the native call
                // surfaces as a COMException and is handled by the catch below.
                WindowsMediaWrapper.CreateEditor(out metadataEditor);

                if (metadataEditor == null)
                {
                    RaiseCustomException("Could not create WMV metadataEditor.");
                }

                metadataEditor.Open(filename);
            }
            catch (COMException e)
            {
                // Only the file-open HRESULT gets its own message; any other COM error passes its
                // message through.
                if (e.ErrorCode == (int)ComError.NS_E_FILE_OPEN_FAILED)
                {
                    RaiseCustomException("Failed to open " + filename + ". The file may " +
                        " be missing or you may not have permission to open it.");
                }
                else
                {
                    RaiseCustomException("Failed opening file: " + e.Message);
                }
            }

            try
            {
                ushort i;
                ushort markerCount;

                // Get header interface.
                header = (IWMHeaderInfo3)metadataEditor;

                //Create a hash table to simplify oerations that are by tag name not by index
                BuildHashTable(ref theseTags);

                //grab chapters / markers
                header.GetMarkerCount(out markerCount);
                // chapters is replaced only when the file has markers; otherwise it keeps what the
                // caller passed in, which is null for a fresh struct.
                if (markerCount > 0)
                {
                    theseTags.chapters = new chapData[markerCount];

                    for (i = 0; i < markerCount; i++)
                    {
                        UInt64 time;
                        StringBuilder name = null;
                        ushort nameLen = 0;

                        // Size query with a null buffer; nameLen comes back as the length needed
                        // for the second call.
                        header.GetMarker(i, name, ref nameLen, out time);
                        name = new StringBuilder(nameLen);
                        header.GetMarker(i, name, ref nameLen, out time);
                        theseTags.chapters[i].number = i;
                        theseTags.chapters[i].title = name.ToString();
                        // Marker times are in 100-nanosecond units, the same unit as TimeSpan
                        // ticks; a time of 50,000,000 becomes 5 seconds.
                        theseTags.chapters[i].duration = new TimeSpan((Int64)time);
                    }
                }
            }
            catch (Exception e)
            {
                RaiseCustomException(e.Message);
            }
            finally
            {
                // With leaveOpen true the editor stays in metadataEditor for the caller's writes,
                // including after an exception was raised from the catch block.
                if (!leaveOpen)
                {
                    metadataEditor.Flush();
                    metadataEditor = null;
                }
            }

            return theseTags;
        }

        /// <summary>
        /// Converts one raw attribute value into the matching WMVTags field and, for names it
        /// recognises, records the attribute's index in the name table.
        /// </summary>
        private static void DecodeTag(ref WMVTags theseTags, String tagName, byte[] tagValue, ushort index)
        {
            string strValue = "";
            bool addHash = true;

            // Duration, WM/Picture and WM/SharedUserRating hold binary values; every other
            // attribute is read as a UTF-16 string.
            if ((tagName != "Duration") && (tagName != "WM/Picture") && (tagName != "WM/SharedUserRating"))
            {
                // These strings are stored as a Unicode byte array with 2-byte length, so strip out the length bytes.
                if (tagValue.Length >= 2)
                {
                    // Drops the final two bytes. Example: "Hi" as written by WriteStringTag is 48
                    // 00 69 00 00 00, six bytes; after the resize four bytes remain and decode to
                    // "Hi".
                    Array.Resize(ref tagValue, tagValue.Length - 2);
                }

                // Convert byte array to Unicode string.
                strValue = Encoding.Unicode.GetString(tagValue);
            }

            switch (tagName)
            {
                case "WM/AlbumArtist":
                    theseTags.albumArtist = strValue;
                    break;
                case "WM/AlbumSortOrder":
                    theseTags.albumSortOrder = strValue;
                    break;
                case "WM/AlbumTitle":
                    theseTags.albumTitle = strValue;
                    break;
                case "WM/UniqueFileIdentifier":
                    // Undoes the wrapping that WriteTags adds. Example: "X_id={abc}" has length
                    // 10, so Substring(6, 3) yields "abc".
                    if (strValue.StartsWith("X_id={"))
                    {
                        strValue = strValue.Substring(6, strValue.Length - 7);
                    }

                    theseTags.category = strValue;
                    break;
                case "Author":
                    theseTags.author = strValue;
                    break;
                case "WM/Category":
                    theseTags.kind = strValue;
                    break;
                case "WM/CollectionID":
                    theseTags.collectionID = strValue;
                    break;
                case "WM/ContentID":
                    theseTags.contentID = strValue;
                    break;
                case "Copyright":
                    theseTags.copyright = strValue;
                    break;
                case "Description":
                    theseTags.description = strValue;
                    break;
                case "WM/SubTitleDescription":
                    theseTags.description = strValue;
                    break;
                case "WM/Director":
                    theseTags.director = strValue;
                    break;
                case "Duration":
                    // The QWORD bytes are read as a little-endian Int64 tick count.
                    theseTags.duration = new TimeSpan(BitConverter.ToInt64(tagValue, 0));
                    break;
                case "WM/SharedUserRating":
                    // The DWORD bytes are read as a little-endian Int32.
                    theseTags.starRating = BitConverter.ToInt32(tagValue, 0);
                    break;
                case "WM/ToolName":
                    theseTags.encodingTool = strValue;
                    break;
                case "WM/EncodedBy":
                    theseTags.encodedBy = strValue;
                    break;
                case "WM/Genre":
                    theseTags.genre = strValue;
                    break;
                case "WM/Picture":
                    structWMPicture pic = new structWMPicture();

                    // Parses the native picture struct held in tagValue and keeps only the image
                    // bytes and MIME type.
                    ByteArrayToWMPicture(tagValue, ref pic);
                    theseTags.coverArt = new coverData();
                    theseTags.coverArt.data = pic.data;
                    theseTags.coverArt.mimeType = pic.MIMEType;
                    break;
                case "WM/Provider":
                    theseTags.provider = strValue;
                    break;
                case "WM/Producer":
                    theseTags.producer = strValue;
                    break;
                case "WM/Publisher":
                    theseTags.publisher = strValue;
                    break;
                case "Rating":
                    theseTags.contentRating = strValue;
                    break;
                case "WM/ParentalRating":
                    theseTags.rating2 = strValue;
                    break;
                case "WM/Year":
                    theseTags.releaseDate = strValue;
                    break;
                case "WM/Writer":
                    theseTags.screenWriter = strValue;
                    break;
                case "Title":
                    theseTags.title = strValue;
                    break;
                // Recognised but not decoded; they still go into the name table so that later
                // writes to these names modify the existing attribute instead of adding another.
                case "WM/MediaClassPrimaryID":
                case "WM/MediaClassSecondaryID":
                case "WM/ContentDistributor":
                case "WM/EncodingSettings":
                    break;
                //only tags known here are kept in the hash table
                default:
                    // Names not listed are left out of the table, so writing one of them would add
                    // a new attribute.
                    addHash = false;
                    break;
            }

            // If a name occurs more than once, the table keeps the index of the first occurrence.
            if (addHash && !attributesHash.ContainsKey(tagName)) 
            {
                attributesHash.Add(tagName, index);
            }
        }

        /// <summary>
        /// Compares each requested value in tag1 with the value read from the file in tag2 and
        /// clears the toggle when they are equal. Example: a title toggle for "A" when the file
        /// already has "A" is cleared, so nothing is written. Fields not compared here, such as
        /// chapters, coverArt, kind and starRating, keep their toggles.
        /// </summary>
        private static void MergeTags(ref WMVTags tag1, WMVTags tag2)
        {
            //for any tags that are already set toggle it to false
            if (tag1.albumArtistToggle && tag1.albumArtist == tag2.albumArtist) { tag1.albumArtistToggle = false; }
            if (tag1.albumSortOrderToggle && tag1.albumSortOrder == tag2.albumSortOrder) { tag1.albumSortOrderToggle = false; }
            if (tag1.albumTitleToggle && tag1.albumTitle == tag2.albumTitle) { tag1.albumTitleToggle = false; }
            if (tag1.albumTitleToggle && tag1.albumTitle == tag2.albumTitle) { tag1.albumTitleToggle = false; }
            if (tag1.authorToggle && tag1.author == tag2.author) { tag1.authorToggle = false; }
            if (tag1.categoryToggle && tag1.category == tag2.category) { tag1.categoryToggle = false; }
            if (tag1.collectionIDToggle && tag1.collectionID == tag2.collectionID) { tag1.collectionIDToggle = false; }
            if (tag1.contentIDToggle && tag1.contentID == tag2.contentID) { tag1.contentIDToggle = false; }
            if (tag1.copyrightToggle && tag1.copyright == tag2.copyright) { tag1.copyrightToggle = false; }
            if (tag1.descriptionToggle && tag1.description == tag2.description) { tag1.descriptionToggle = false; }
            if (tag1.directorToggle && tag1.director == tag2.director) { tag1.directorToggle = false; }
            // TimeSpan equality compares tick counts.
            if (tag1.durationToggle && tag1.duration == tag2.duration) { tag1.durationToggle = false; }
            if (tag1.encodedByToggle && tag1.encodedBy == tag2.encodedBy) { tag1.encodedByToggle = false; }
            if (tag1.encodingToolToggle && tag1.encodingTool == tag2.encodingTool) { tag1.encodingToolToggle = false; }
            if (tag1.genreToggle && tag1.genre == tag2.genre) { tag1.genreToggle = false; }
            if (tag1.providerToggle && tag1.provider == tag2.provider) { tag1.providerToggle = false; }
            if (tag1.producerToggle && tag1.producer == tag2.producer) { tag1.producerToggle = false; }
            if (tag1.publisherToggle && tag1.publisher == tag2.publisher) { tag1.publisherToggle = false; }
            if (tag1.contentRatingToggle && tag1.contentRating == tag2.contentRating) { tag1.contentRatingToggle = false; }
            if (tag1.rating2Toggle && tag1.rating2 == tag2.rating2) { tag1.rating2Toggle = false; }
            if (tag1.releaseDateToggle && tag1.releaseDate == tag2.releaseDate) { tag1.releaseDateToggle = false; }
            if (tag1.screenWriterToggle && tag1.screenWriter == tag2.screenWriter) { tag1.screenWriterToggle = false; }
            if (tag1.titleToggle && tag1.title == tag2.title) { tag1.titleToggle = false; }
        }

        /// <summary>
        /// Writes each toggled field through the typed writers. An empty or null string deletes the
        /// attribute instead of writing it. Returns true on every path that returns.
        /// </summary>
        private static bool WriteTags(WMVTags tags, WMVTags currentTags)
        {
            if (tags.albumArtistToggle) { WriteStringTag(tags, "WM/AlbumArtist", tags.albumArtist); }
            if (tags.albumSortOrderToggle) { WriteStringTag(tags, "WM/AlbumSortOrder", tags.albumSortOrder); }
            if (tags.albumTitleToggle) { WriteStringTag(tags, "WM/AlbumTitle", tags.albumTitle); }
            if (tags.authorToggle) { WriteStringTag(tags, "Author", tags.author); }
            // Wraps the category in X_id={...} so that DecodeTag can strip it again on read.
            if (tags.categoryToggle) { WriteStringTag(tags, "WM/UniqueFileIdentifier", "X_id={" + tags.category + "}"); }
            // Replaces all existing markers with the given chapters.
            if (tags.chaptersToggle) { WriteChapters(tags.chapters); }
            if (tags.collectionIDToggle) { WriteStringTag(tags, "WM/CollectionID", tags.collectionID); }
            if (tags.contentIDToggle) { WriteStringTag(tags, "WM/ContentID", tags.contentID); }
            if (tags.copyrightToggle) { WriteStringTag(tags, "Copyright", tags.copyright); }
            if (tags.coverArtToggle) { WriteCoverArt(tags, tags.coverArt); }
            // The same text goes to two attributes; DecodeTag reads both into description, and the
            // one with the later index overwrites the other.
            if (tags.descriptionToggle) { WriteStringTag(tags, "Description", tags.description); WriteStringTag(tags, "WM/SubTitleDescription", tags.description); }
            if (tags.directorToggle) { WriteStringTag(tags, "WM/Director", tags.director); }
            // Ticks are written as an unsigned QWORD.
            if (tags.durationToggle) { WriteQuadTag("Duration", (UInt64)tags.duration.Ticks); }
            if (tags.starRatingToggle) { WriteInt32Tag("WM/SharedUserRating", tags.starRating); }
            if (tags.encodedByToggle) { WriteStringTag(tags, "WM/EncodedBy", tags.encodedBy); }
            if (tags.encodingToolToggle) { WriteStringTag(tags, "WM/ToolName", tags.encodingTool); }
            if (tags.genreToggle) { WriteStringTag(tags, "WM/Genre", tags.genre); }
            // Besides WM/Category, a kind write sets three fixed attributes and a secondary class
            // GUID chosen by kind.
            if (tags.kindToggle)
            {
                WriteStringTag(tags, "WM/Category", tags.kind);
                WriteGUIDTag(tags, "WM/MediaClassPrimaryID", "DB9830BD-3AB3-4FAB-8A37-1A995F7FF74B");
                WriteStringTag(tags, "WM/ContentDistributor", "xblwin");
                WriteStringTag(tags, "WM/EncodingSettings", "{891860F8-84D8-4B21-A177-BCE8AB1AD73B}");

                // Exact, case-sensitive comparison; any other kind, including null, takes the else
                // branch.
                if (tags.kind == "Movie")
                {
                    WriteGUIDTag(tags, "WM/MediaClassSecondaryID", "A9B87FC9-BD47-4BF0-AC4F-655B89F7D868");
                }
                else
                {
                    WriteGUIDTag(tags, "WM/MediaClassSecondaryID", "BA7F258A-62F7-47A9-B21F-4651C42A000E");
                }
            }
            if (tags.providerToggle) { WriteStringTag(tags, "WM/Provider", tags.provider); }
            if (tags.producerToggle) { WriteStringTag(tags, "WM/Producer", tags.producer); }
            if (tags.publisherToggle) { WriteStringTag(tags, "WM/Publisher", tags.publisher); }
            if (tags.contentRatingToggle)
            {
                WriteStringTag(tags, "Rating", tags.contentRating);
                WriteStringTag(tags, "WM/ParentalRating", tags.contentRating);
            }
            if (tags.releaseDateToggle) { WriteStringTag(tags, "WM/Year", tags.releaseDate); }
            if (tags.screenWriterToggle) { WriteStringTag(tags, "WM/Writer", tags.screenWriter); }
            if (tags.titleToggle) { WriteStringTag(tags, "Title", tags.title); }

            return true;
        }

        /// <summary>
        /// Requires FillTags to have run with leaveOpen true so that header and the name table
        /// belong to the open file. A known name is modified in place at its stored index; an
        /// unknown name is added and its new index recorded. Only a COMException is converted to
        /// WMVLibException; other exceptions propagate.
        /// </summary>
        private static void coreWriteTag(string name, byte[] data, WMT_ATTR_DATATYPE type)
        {
            ushort index = 0;
            uint length = (uint)data.Length;
            bool exists;

            try
            {
                if (attributesHash.ContainsKey(name))
                {
                    // The unboxing cast works because every value in the table is stored as a
                    // ushort.
                    index = (ushort)attributesHash[name];

                    exists = true;
                }
                else
                {
                    exists = false;
                }

                if (exists)
                {
                    header.ModifyAttribute(0, index, type, 0, data, length);
                }
                else
                {
                    // AddAttribute writes the new index into index, which is then recorded so a
                    // second write to the same name modifies instead of adding again.
                    header.AddAttribute(0, name, ref index, type, 0, data, length);
                    attributesHash.Add(name, index);
                }
            }
            catch (COMException e)
            {
                if (e.ErrorCode == (int)ComError.NS_E_FILE_OPEN_FAILED)
                {
                    RaiseCustomException("Failed open failed.");
                }
                else
                {
                    RaiseCustomException("failed writing file.  Error = " + e.Message);
                }
            }
        }

        /// <summary>
        /// Null or empty deletes the attribute if it is in the table and otherwise does nothing;
        /// any other value is written as a terminated UTF-16 string.
        /// </summary>
        private static void WriteStringTag(WMVTags theseTags, string name, string value)
        {
            if ((value == null) || (value == ""))
            {
                if (attributesHash.ContainsKey(name))
                {
                    // Deleting can shift the indices of later attributes, so the table is rebuilt
                    // from the file at once.
                    header.DeleteAttribute(0, (ushort)attributesHash[name]);

                    // theseTags is a copy, so the values decoded during the rebuild are discarded;
                    // only the rebuilt name table matters here.
                    BuildHashTable(ref theseTags);
                }
                return;
            }

            // The appended terminator adds two zero bytes, which DecodeTag removes on read.
            byte[] data = Encoding.Unicode.GetBytes(value + "\0");

            coreWriteTag(name, data, WMT_ATTR_DATATYPE.WMT_TYPE_STRING);
        }

        private static void WriteGUIDTag(WMVTags theseTags, string name, string value)
        {
            if ((value == null) || (value == ""))
            {
                if (attributesHash.ContainsKey(name))
                {
                    header.DeleteAttribute(0, (ushort)attributesHash[name]);

                    BuildHashTable(ref theseTags);
                }
                return;
            }

            // new Guid throws FormatException for malformed text; coreWriteTag does not catch it.
            // ToByteArray yields the 16-byte value.
            Guid guid = new Guid(value);
            byte[] data = guid.ToByteArray();

            coreWriteTag(name, data, WMT_ATTR_DATATYPE.WMT_TYPE_GUID);
        }

        private static void WriteQuadTag(string name, UInt64 quad)
        {
            // Eight little-endian bytes.
            byte[] data = BitConverter.GetBytes(quad);

            coreWriteTag(name, data, WMT_ATTR_DATATYPE.WMT_TYPE_QWORD);
        }

        private static void WriteInt32Tag(string name, Int32 i)
        {
            // Four little-endian bytes.
            byte[] data = BitConverter.GetBytes(i);

            coreWriteTag(name, data, WMT_ATTR_DATATYPE.WMT_TYPE_DWORD);
        }

        /// <summary>
        /// Null data deletes any WM/Picture attribute. Otherwise the method copies the MIME type,
        /// description and image into unmanaged memory, packs pointers to them into a native
        /// picture struct, writes that struct as a binary attribute, and then frees the memory.
        /// </summary>
        private static void WriteCoverArt(WMVTags theseTags, coverData cd)
        {
            if (cd.data == null)
            {
                if (attributesHash.ContainsKey("WM/Picture"))
                {
                    header.DeleteAttribute(0, (ushort)attributesHash["WM/Picture"]);

                    BuildHashTable(ref theseTags);
                }
                return;
            }

            IntPtr mimeType = Marshal.StringToCoTaskMemUni(cd.mimeType);
            IntPtr strDescription = Marshal.StringToCoTaskMemUni("Tagged by MetaX for Windows");
            IntPtr data = Marshal.AllocCoTaskMem(cd.data.Length);

            // Copies the managed image bytes into the unmanaged block one byte at a time.
            for (int i = 0; i < cd.data.Length; i++)
            {
                Marshal.WriteByte(data, i, cd.data[i]);
            }

            // Three pointers plus one type byte and one 4-byte length, packed without padding: 5 +
            // 3 × 8 = 29 bytes in a 64-bit process and 5 + 3 × 4 = 17 bytes in a 32-bit one.
            byte[] picData = new byte[5 + 3 * IntPtr.Size];

            MemoryStream picStream = new MemoryStream(picData);
            BinaryWriter picWriter = new BinaryWriter(picStream);

            // BitConverter writes the Int64 little-endian, so the first IntPtr.Size bytes hold the
            // pointer; in a 32-bit process these are the low four bytes.
            picWriter.Write(BitConverter.GetBytes(mimeType.ToInt64()), 0, IntPtr.Size);
            picWriter.Write((byte)3);
            picWriter.Write(BitConverter.GetBytes(strDescription.ToInt64()), 0, IntPtr.Size);
            // The image length as four bytes, matching the ReadInt32 in ByteArrayToWMPicture.
            picWriter.Write((UInt32)cd.data.Length);
            picWriter.Write(BitConverter.GetBytes(data.ToInt64()), 0, IntPtr.Size);

            picWriter.Close();
            picStream.Close();

            // Written as BINARY, so BuildHashTable parses it as a picture when the file is read
            // again.
            coreWriteTag("WM/Picture", picData, WMT_ATTR_DATATYPE.WMT_TYPE_BINARY);

            // The unmanaged blocks are released only after the write call returns.
            Marshal.FreeCoTaskMem(mimeType);
            Marshal.FreeCoTaskMem(strDescription);
            Marshal.FreeCoTaskMem(data);
        }

        /// <summary>
        /// Reads the packed layout that WriteCoverArt builds. Each pointer is read as 8 or 4 bytes
        /// depending on process bitness, and the strings and image bytes are read from the memory
        /// those pointers reference.
        /// </summary>
        private static void ByteArrayToWMPicture(byte[] bytearray, ref structWMPicture picture)
        {
            MemoryStream dataStream = new MemoryStream(bytearray);
            BinaryReader dataReader = new BinaryReader(dataStream);

            picture.MIMEType     = Marshal.PtrToStringUni(new IntPtr(IntPtr.Size == 8 ? dataReader.ReadInt64() : dataReader.ReadInt32()));
            picture.pictureType  = dataReader.ReadByte();
            picture.description  = Marshal.PtrToStringUni(new IntPtr(IntPtr.Size == 8 ? dataReader.ReadInt64() : dataReader.ReadInt32()));
            // The length is read as a signed Int32 and widened; it controls the copy loop below.
            picture.dataLen      = (ulong)dataReader.ReadInt32();
            IntPtr mem = new IntPtr(IntPtr.Size == 8 ? dataReader.ReadInt64() : dataReader.ReadInt32());
            // Array.Resize on a null array creates a new one of the requested size.
            Array.Resize(ref picture.data, (int)picture.dataLen);
            for (int i = 0; i < (int)picture.dataLen; i++)
            {
                picture.data[i] = Marshal.ReadByte(mem, i);
            }
        }

        /// <summary>
        /// Removes every existing marker, then adds one marker per chapter in array order; a null
        /// array leaves the file with no markers.
        /// </summary>
        private static void WriteChapters(chapData[] chapters)
        {
            ushort markerCount;

            header.GetMarkerCount(out markerCount);

            if (markerCount > 0)
            {
                for (; ; )
                {
                    // Index 0 is removed on each pass, markerCount times in all; three markers
                    // give three RemoveMarker(0) calls.
                    header.RemoveMarker(0);

                    if (markerCount == 1)
                    {
                        break;
                    }

                    markerCount--;
                }
            }

            // No chapters (the program's strip) leaves no markers.
            for (markerCount = 0; chapters != null && markerCount < chapters.Length; markerCount++)
            {
                // The duration field carries the marker time, the same value FillTags reads from
                // each marker.
                header.AddMarker(chapters[markerCount].title, (UInt64)chapters[markerCount].duration.Ticks);
            }
        }

        /// <summary>
        /// number is the marker index, and duration holds the marker's time in the file.
        /// </summary>
        public struct chapData
        {
            public Int32 number;
            public String title;
            public TimeSpan duration;
        }

        public struct coverData
        {
            public String mimeType;
            public byte[] data;
        }

        /// <summary>
        /// Managed form of the native picture struct; only MIMEType and data are copied into
        /// WMVTags.
        /// </summary>
        public struct structWMPicture
        {
            public string MIMEType;
            public byte pictureType;
            public string description;
            public UInt64 dataLen;
            public byte[] data;
        }

        /// <summary>
        /// Tag values paired with Toggle flags. A true toggle asks WriteWMVTags to write that
        /// value; MergeTags may clear it first.
        /// </summary>
        public struct WMVTags
        {
            public String albumArtist;
            public String albumSortOrder;
            public String albumTitle;
            public String author;
            public String category;
            public chapData[] chapters;
            public String collectionID;
            public String contentID;
            public String copyright;
            public coverData coverArt;
            public String description;
            public String director;
            public int starRating;
            public TimeSpan duration;
            public String encodedBy;
            public String encodingTool;
            public String genre;
            public String kind;
            public String provider;
            public String producer;
            public String publisher;
            public String contentRating;
            public String rating2;
            public String releaseDate;
            public String screenWriter;
            public String title;
            public String catalogID;

            public bool albumArtistToggle;
            public bool albumSortOrderToggle;
            public bool albumTitleToggle;
            public bool authorToggle;
            public bool categoryToggle;
            public bool chaptersToggle;
            public bool collectionIDToggle;
            public bool contentIDToggle;
            public bool copyrightToggle;
            public bool coverArtToggle;
            public bool descriptionToggle;
            public bool directorToggle;
            public bool durationToggle;
            public bool encodingToolToggle;
            public bool encodedByToggle;
            public bool genreToggle;
            public bool kindToggle;
            public bool providerToggle;
            public bool producerToggle;
            public bool publisherToggle;
            public bool contentRatingToggle;
            public bool rating2Toggle;
            public bool screenWriterToggle;
            public bool releaseDateToggle;
            public bool titleToggle;
            public bool catalogIDToggle;
            public bool starRatingToggle;
        }
    }
}
