' Stand-in for the managed wrapper over the mp4v2 C library, which can't be had here. It offers only
' the members MetaX calls and hands the iTunes-style tag work to TagLibSharp; the Nero 'chpl'
' chapter list, the track language and the video track queries are read and written by own code.
' Handles are keys into tables of open files and of pending tag edits.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports TagLib
Imports TagLib.Mpeg4

Public Class MP4V2Wrapper

    Public Structure trackDisk
        Public index As Short
        Public total As Short
    End Structure

    Public Class VBMP4Tags
        Public album, albumArtist, artist, category, comment, contentRating, copyright, description, encodedBy,
            encodingTool, genre, grouping, keywords, kind, longDescription, MOVI, name, releaseDate, SDES, sortAlbum,
            sortAlbumArtist, sortArtist, sortName, sortTVShow, tvEpisodeID, tvNetwork, tvShow As String
        Public compilation, gapless, podcast, HD As Byte
        Public advisory, ContentID, tvEpisode, tvSeason As Integer
        Public disk, track As trackDisk
    End Class

    Public Structure VBChapterData
        Public number As Integer
        Public title As String
        Public duration As TimeSpan
    End Structure

    ''' <summary>duration: the file's length in whole seconds; chapters: its Nero chapter list (Nothing if none).</summary>
    Public Class VBChapterInfo
        Public duration As Long
        Public chapters As VBChapterData()
    End Class

    Public Enum MP4ChapterTypeAsUInt8 As Byte
        MP4ChapterTypeAny = 1
    End Enum

    Private Const iTunes As String = "com.apple.iTunes"
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Private Shared ReadOnly Kinds As String() = {"Home Video", "Music", "Audiobook", "", "", "", "Music Video", "", "", "Movie", "TV Show", "Booklet", "", "", "Ringtone"}
    Private Shared ReadOnly Files As New Dictionary(Of IntPtr, Mp4)
    Private Shared ReadOnly TagSets As New Dictionary(Of IntPtr, TagEdits)
    Private Shared lastHandle As Integer
    <ThreadStatic> Private Shared current As TagEdits

    Private Class Mp4File
        Inherits TagLib.Mpeg4.File
        Sub New(p As String)
            MyBase.New(p, ReadStyle.Average)
        End Sub
        ' The user data box that holds the Apple tag; TagLib renders it whole when it saves.
        Function Udta() As IsoUserDataBox
            Return UdtaBoxes.FirstOrDefault(Function(u) u.GetChild(BV("meta")) IsNot Nothing)
        End Function
    End Class

    ' A box whose bytes are kept as read, so TagLib renders them back unchanged.
    Private Class RawBox
        Inherits Box
        Private bytes As ByteVector
        Sub New(type As ByteVector, data As Byte())
            MyBase.New(type)
            bytes = New ByteVector(data)
        End Sub
        Public Overrides Property Data As ByteVector
            Get
                Return bytes
            End Get
            Set(value As ByteVector)
                bytes = value
            End Set
        End Property
    End Class

    Private Class Mp4
        Public F As Mp4File, Tag As AppleTag, Path As String, Write, Dirty As Boolean, Chpl As Byte()
    End Class

    Private Class TagEdits
        Public Edits As New List(Of Action(Of AppleTag)), Cover As Byte(), File As IntPtr
    End Class

    Private Class Bx
        Public T As String, S, E As Long
    End Class

#Region "Files"
    Public Shared Function MP4Read(fileName As Byte()) As IntPtr
        Return Open(fileName, False)
    End Function

    Public Shared Function MP4Modify(fileName As Byte(), verbosity As Integer, flags As Integer) As IntPtr
        Return Open(fileName, True)
    End Function

    Private Shared Function Open(fileName As Byte(), write As Boolean) As IntPtr
        Dim m As New Mp4 With {.Path = Str(fileName), .Write = write}
        Try
            If write Then System.IO.File.Open(m.Path, FileMode.Open, FileAccess.ReadWrite).Dispose()
            m.F = New Mp4File(m.Path)
            m.Tag = CType(m.F.GetTag(TagTypes.Apple, True), AppleTag)
            Dim kids As New List(Of Bx)
            Using fs = OpenStream(m, False)
                Dim udta = Find(fs, Nothing, "moov", "udta")
                If udta IsNot Nothing Then kids = Boxes(fs, udta.S, udta.E).ToList
                m.Chpl = kids.Where(Function(k) k.T = "chpl").Select(Function(k) Read(fs, k.S, k.E - k.S)).FirstOrDefault
                ' TagLibSharp 2.3.0 reads the bytes of unknown user data boxes (chpl, Xtra ...) from the
                ' wrong place and would write them back damaged: put in the bytes as they stand.
                Dim u = m.F.Udta
                If write AndAlso u IsNot Nothing AndAlso u.ParentTree IsNot Nothing AndAlso u.ParentTree.Length = 2 Then
                    For Each c In u.Children.OfType(Of UnknownBox).ToList
                        Dim t = c.BoxType.ToString(StringType.Latin1), k = kids.FirstOrDefault(Function(x) x.T = t)
                        u.RemoveChild(c)
                        If k IsNot Nothing Then u.AddChild(New RawBox(c.BoxType, Read(fs, k.S, k.E - k.S))) : kids.Remove(k)
                    Next
                End If
            End Using
        Catch ex As Exception
            Return IntPtr.Zero
        End Try
        Return Add(Files, m)
    End Function

    Public Shared Sub MP4Close(h As IntPtr)
        Dim m As Mp4 = Nothing
        SyncLock Files
            If Not Files.TryGetValue(h, m) Then Exit Sub
            Files.Remove(h)
            For Each k In TagSets.Where(Function(t) t.Value.File = h).Select(Function(t) t.Key).ToList
                TagSets.Remove(k)
            Next
        End SyncLock
        Try
            If m.Write AndAlso m.Dirty Then m.F.Save()
        Finally
            m.F.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The src file is copied to dest byte for byte and the flags are ignored, so the layout stays
    ''' as it was. mp4v2's MP4Optimize instead rewrites the file so that the moov box comes ahead of
    ''' the media data. A Nothing dest makes File.Copy throw, so this returns False, whereas mp4v2
    ''' with no destination optimizes the source file in place.
    ''' </summary>
    Public Shared Function MP4Optimize(src As Byte(), dest As Byte(), flags As Integer) As Boolean
        Try
            System.IO.File.Copy(Str(src), Str(dest), True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Tag handle"
    Public Shared Function VBMP4TagsAlloc() As IntPtr
        current = New TagEdits
        Return Add(TagSets, current)
    End Function

    Public Shared Sub VBMP4TagsFetch(ByRef tags As VBMP4Tags, h As IntPtr)
        If tags Is Nothing Then tags = New VBMP4Tags
        Dim m As Mp4 = Nothing
        SyncLock Files
            Files.TryGetValue(h, m)
        End SyncLock
        If m Is Nothing Then tags.name = "Error reading file" : Exit Sub
        If current Is Nothing Then current = New TagEdits
        current.File = h
        Dim a = m.Tag
        current.Cover = a.Pictures.Select(Function(p) p.Data.Data).FirstOrDefault
        With tags
            .name = Txt(a, "©nam") : .artist = Txt(a, "©ART") : .albumArtist = Txt(a, "aART") : .album = Txt(a, "©alb")
            .genre = If(Txt(a, "©gen"), a.Genres.FirstOrDefault) : .releaseDate = Txt(a, "©day") : .comment = Txt(a, "©cmt")
            .description = Txt(a, "desc") : .longDescription = Txt(a, "ldes") : .SDES = Txt(a, "sdes")
            .tvShow = Txt(a, "tvsh") : .tvEpisodeID = Txt(a, "tven") : .tvNetwork = Txt(a, "tvnn")
            .sortName = Txt(a, "sonm") : .sortArtist = Txt(a, "soar") : .sortAlbumArtist = Txt(a, "soaa")
            .sortAlbum = Txt(a, "soal") : .sortTVShow = Txt(a, "sosn") : .category = Txt(a, "catg")
            .keywords = Txt(a, "keyw") : .copyright = Txt(a, "cprt") : .grouping = Txt(a, "©grp")
            .encodingTool = Txt(a, "©too") : .encodedBy = Txt(a, "©enc")
            .tvSeason = Low(Num(a, "tvsn", -1)) : .tvEpisode = Low(Num(a, "tves", -1)) : .ContentID = Low(Num(a, "cnID", &HFF))
            .advisory = Low(Num(a, "rtng", &HFF)) : .HD = CByte(Num(a, "hdvd", &HFF) And &HFF) : .podcast = CByte(Num(a, "pcst", &HFF) And &HFF)
            .gapless = CByte(Num(a, "pgap", &HFF) And &HFF) : .compilation = CByte(Num(a, "cpil", &HFF) And &HFF)
            Dim k = Num(a, "stik", -1)
            .kind = If(k < 0, Nothing, If(k < Kinds.Length AndAlso Kinds(CInt(k)) <> "", Kinds(CInt(k)), k.ToString))
            .contentRating = a.GetDashBox(iTunes, "iTunEXTC") : .MOVI = a.GetDashBox(iTunes, "iTunMOVI")
            .track = Pair(a, "trkn") : .disk = Pair(a, "disk")
        End With
    End Sub

    Public Shared Sub VBMP4TagsStore(tags As IntPtr, h As IntPtr)
        Dim m = Fil(h), t As TagEdits
        SyncLock Files
            t = TagSets(tags)
        End SyncLock
        For Each e In t.Edits
            e(m.Tag)
        Next
        t.Edits.Clear()
        m.Dirty = True
    End Sub

    Public Shared Sub VBMP4TagsFree(ByRef tags As VBMP4Tags)
        tags = Nothing
        SyncLock Files
            For Each k In TagSets.Where(Function(t) t.Value Is current).Select(Function(t) t.Key).ToList
                TagSets.Remove(k)
            Next
        End SyncLock
        current = Nothing
    End Sub

    Public Shared Sub MP4TagsSetName(t As IntPtr, v As Byte())
        SetTxt(t, "©nam", v)
    End Sub
    Public Shared Sub MP4TagsSetArtist(t As IntPtr, v As Byte())
        SetTxt(t, "©ART", v)
    End Sub
    Public Shared Sub MP4TagsSetAlbumArtist(t As IntPtr, v As Byte())
        SetTxt(t, "aART", v)
    End Sub
    Public Shared Sub MP4TagsSetAlbum(t As IntPtr, v As Byte())
        SetTxt(t, "©alb", v)
    End Sub
    Public Shared Sub MP4TagsSetGenre(t As IntPtr, v As Byte())
        Edit(t, Sub(a)
                    a.ClearData(BV("gnre"))
                    SetText(a, "©gen", Str(v))
                End Sub)
    End Sub
    Public Shared Sub MP4TagsSetReleaseDate(t As IntPtr, v As Byte())
        SetTxt(t, "©day", v)
    End Sub
    Public Shared Sub MP4TagsSetComments(t As IntPtr, v As Byte())
        SetTxt(t, "©cmt", v)
    End Sub
    Public Shared Sub MP4TagsSetDescription(t As IntPtr, v As Byte())
        SetTxt(t, "desc", v)
    End Sub
    Public Shared Sub MP4TagsSetLongDescription(t As IntPtr, v As Byte())
        SetTxt(t, "ldes", v)
    End Sub
    Public Shared Sub MP4TagsSetSDES(t As IntPtr, v As Byte())
        SetTxt(t, "sdes", v)
    End Sub
    Public Shared Sub MP4TagsSetTVShow(t As IntPtr, v As Byte())
        SetTxt(t, "tvsh", v)
    End Sub
    Public Shared Sub MP4TagsSetTVEpisodeID(t As IntPtr, v As Byte())
        SetTxt(t, "tven", v)
    End Sub
    Public Shared Sub MP4TagsSetTVNetwork(t As IntPtr, v As Byte())
        SetTxt(t, "tvnn", v)
    End Sub
    Public Shared Sub MP4TagsSetSortName(t As IntPtr, v As Byte())
        SetTxt(t, "sonm", v)
    End Sub
    Public Shared Sub MP4TagsSetSortArtist(t As IntPtr, v As Byte())
        SetTxt(t, "soar", v)
    End Sub
    Public Shared Sub MP4TagsSetSortAlbumArtist(t As IntPtr, v As Byte())
        SetTxt(t, "soaa", v)
    End Sub
    Public Shared Sub MP4TagsSetSortAlbum(t As IntPtr, v As Byte())
        SetTxt(t, "soal", v)
    End Sub
    Public Shared Sub MP4TagsSetSortTVShow(t As IntPtr, v As Byte())
        SetTxt(t, "sosn", v)
    End Sub
    Public Shared Sub MP4TagsSetCategory(t As IntPtr, v As Byte())
        SetTxt(t, "catg", v)
    End Sub
    Public Shared Sub MP4TagsSetKeywords(t As IntPtr, v As Byte())
        SetTxt(t, "keyw", v)
    End Sub
    Public Shared Sub MP4TagsSetCopyright(t As IntPtr, v As Byte())
        SetTxt(t, "cprt", v)
    End Sub
    Public Shared Sub MP4TagsSetGrouping(t As IntPtr, v As Byte())
        SetTxt(t, "©grp", v)
    End Sub
    Public Shared Sub MP4TagsSetEncodingTool(t As IntPtr, v As Byte())
        SetTxt(t, "©too", v)
    End Sub
    Public Shared Sub MP4TagsSetEncodedBy(t As IntPtr, v As Byte())
        SetTxt(t, "©enc", v)
    End Sub
    Public Shared Sub MP4TagsSetXID(t As IntPtr, v As Byte())
        SetTxt(t, "xid ", v)
    End Sub

    ' -1 (and &HFF for the one-byte flags) clears the tag.
    Public Shared Sub MP4TagsSetTVSeason(t As IntPtr, v As Integer)
        Edit(t, Sub(a) SetNum(a, "tvsn", v, 4, v = -1))
    End Sub
    Public Shared Sub MP4TagsSetTVEpisode(t As IntPtr, v As Integer)
        Edit(t, Sub(a) SetNum(a, "tves", v, 4, v = -1))
    End Sub
    Public Shared Sub MP4TagsSetContentID(t As IntPtr, v As Integer)
        Edit(t, Sub(a) SetNum(a, "cnID", v, 4, v = -1))
    End Sub
    Public Shared Sub MP4TagsSetContentRating(t As IntPtr, v As Byte)
        Edit(t, Sub(a) SetNum(a, "rtng", v, 1, v = &HFF))
    End Sub
    Public Shared Sub MP4TagsSetHDVideo(t As IntPtr, v As Byte)
        Edit(t, Sub(a) SetNum(a, "hdvd", v, 1, v = &HFF))
    End Sub
    Public Shared Sub MP4TagsSetPodcast(t As IntPtr, v As Byte)
        Edit(t, Sub(a) SetNum(a, "pcst", v, 1, v = &HFF))
    End Sub
    Public Shared Sub MP4TagsSetGapless(t As IntPtr, v As Byte)
        Edit(t, Sub(a) SetNum(a, "pgap", v, 1, v = &HFF))
    End Sub
    Public Shared Sub MP4TagsSetCompilation(t As IntPtr, v As Byte)
        Edit(t, Sub(a) SetNum(a, "cpil", v, 1, v = &HFF))
    End Sub

    ' The tag handle's clears act on the handle last allocated on this thread.
    Public Shared Sub VBMP4ClearContentRating()
        Edit(Nothing, Sub(a) a.ClearData(BV("rtng")))
    End Sub
    Public Shared Sub VBMP4ClearPodcast()
        Edit(Nothing, Sub(a) a.ClearData(BV("pcst")))
    End Sub
    Public Shared Sub VBMP4ClearGapless()
        Edit(Nothing, Sub(a) a.ClearData(BV("pgap")))
    End Sub
    Public Shared Sub VBMP4ClearCompilation()
        Edit(Nothing, Sub(a) a.ClearData(BV("cpil")))
    End Sub

    ' index 0 and total 0 (or below) clear the tag.
    Public Shared Sub MP4TagsSetTrack(t As IntPtr, v As trackDisk)
        Edit(t, Sub(a) SetPair(a, "trkn", v, {0, 0}))
    End Sub
    Public Shared Sub MP4TagsSetDisk(t As IntPtr, v As trackDisk)
        Edit(t, Sub(a) SetPair(a, "disk", v, {}))
    End Sub

    Public Shared Sub MP4TagsRemoveArtwork(tags As IntPtr, index As Integer)
        Edit(tags, Sub(a) a.Pictures = a.Pictures.Where(Function(p, i) i <> index).ToArray)
    End Sub

    ' Puts the picture first in the tag handle last allocated on this thread.
    Public Shared Sub VBMP4SetCoverArt(data As Byte(), len As Integer)
        Dim pic As New Picture(New ByteVector(data.Take(len).ToArray))
        Edit(Nothing, Sub(a) a.Pictures = {CType(pic, IPicture)}.Concat(a.Pictures).ToArray)
    End Sub

    ' Size of the first picture of the last fetched tags; copies it into data when data is given.
    Public Shared Function VBMP4GetCoverArt(ByRef data As Byte()) As Integer
        Dim c = If(current Is Nothing, Nothing, current.Cover)
        If c Is Nothing Then Return 0
        If data IsNot Nothing Then Array.Copy(c, data, Math.Min(c.Length, data.Length))
        Return c.Length
    End Function
#End Region

#Region "Edits on the file handle"
    Public Shared Sub VBMP4SetKind(v As Byte(), h As IntPtr)
        Dim s = Str(v), k = Array.FindIndex(Kinds, Function(x) x <> "" AndAlso String.Equals(x, s, StringComparison.OrdinalIgnoreCase))
        If k < 0 AndAlso Not Integer.TryParse(s, k) AndAlso s <> "" Then Exit Sub
        FileEdit(h, Sub(a) SetNum(a, "stik", k, 1, s = ""))
    End Sub

    Public Shared Sub VBMP4SetRating(v As Byte(), h As IntPtr)
        VBMP4XtraSetString("iTunEXTC", Str(v), h)
    End Sub

    Public Shared Sub VBMP4SetMOVI(v As Byte(), h As IntPtr)
        VBMP4XtraSetString("iTunMOVI", Str(v), h)
    End Sub

    Public Shared Sub VBMP4XtraSetString(name As String, v As String, h As IntPtr)
        FileEdit(h, Sub(a) a.SetDashBox(iTunes, name, v))
    End Sub

    Public Shared Sub VBMP4XtraSetInt(name As String, v As Integer, h As IntPtr)
        VBMP4XtraSetString(name, v.ToString, h)
    End Sub

    Public Shared Sub MP4XtraTagsRemove(h As IntPtr, name As String)
        VBMP4XtraSetString(name, Nothing, h)
    End Sub

    Public Shared Function VBMP4XtraFetchString(name As String, h As IntPtr) As String
        Return If(Fil(h).Tag.GetDashBox(iTunes, name), "")
    End Function

    ' -1 when the name is absent or holds no number.
    Public Shared Function VBMP4XtraFetchInt(name As String, h As IntPtr) As Integer
        Dim v As Integer
        Return If(Integer.TryParse(VBMP4XtraFetchString(name, h), v), v, -1)
    End Function

    ' Sets the ISO 639-2/T code in the media header of every track, in place.
    Public Shared Sub VBMP4SetTrackLanguage(h As IntPtr, lang As String)
        Dim m = Fil(h)
        If Not m.Write OrElse lang Is Nothing OrElse lang.Length <> 3 Then Exit Sub
        Dim c = lang.ToLowerInvariant.Select(Function(ch) (AscW(ch) - &H60) And &H1F).ToArray
        Dim code = (c(0) << 10) Or (c(1) << 5) Or c(2)
        Using fs = OpenStream(m, True)
            For Each tr In Traks(fs)
                Dim md = Find(fs, tr, "mdia", "mdhd")
                If md Is Nothing Then Continue For
                fs.Position = md.S + If(Read(fs, md.S, 1)(0) = 1, 32, 20)
                fs.Write({CByte(code >> 8), CByte(code And &HFF)}, 0, 2)
            Next
        End Using
    End Sub

    ' Track ID of the index-th track whose handler is type (e.g. "vide"); 0 when there is none.
    Public Shared Function MP4FindTrackId(h As IntPtr, index As Integer, type As String, subType As Integer) As UInteger
        ' The subType argument is ignored, so every track whose handler matches type is counted
        ' toward index. mp4v2 additionally checks the media subtype when subType is nonzero.
        Using fs = OpenStream(Fil(h), False)
            For Each tr In Traks(fs)
                Dim hd = Find(fs, tr, "mdia", "hdlr")
                If hd Is Nothing OrElse Latin1.GetString(Read(fs, hd.S + 8, 4)) <> type Then Continue For
                If index = 0 Then Return TrackId(fs, tr)
                index -= 1
            Next
        End Using
        Return 0
    End Function

    ' Width in the first sample description of the track; 0 when it can't be read.
    Public Shared Function MP4GetTrackVideoWidth(h As IntPtr, trackId As UInteger) As Integer
        Using fs = OpenStream(Fil(h), False)
            For Each tr In Traks(fs)
                If MP4V2Wrapper.TrackId(fs, tr) <> trackId Then Continue For
                Dim sd = Find(fs, tr, "mdia", "minf", "stbl", "stsd")
                If sd Is Nothing OrElse sd.E - sd.S < 42 OrElse BE(Read(fs, sd.S + 4, 4)) = 0 Then Return 0
                Return CInt(BE(Read(fs, sd.S + 40, 2)))
            Next
        End Using
        Return 0
    End Function
#End Region

#Region "Chapters (Nero chpl in moov/udta)"
    Public Shared Sub VBMP4GetChapterInfo(h As IntPtr, ByRef ci As VBChapterInfo)
        Dim m = Fil(h)
        If ci Is Nothing Then ci = New VBChapterInfo
        Dim len = m.F.Properties.Duration
        ci.duration = CLng(Math.Floor(len.TotalSeconds))
        ci.chapters = Nothing
        Dim p = m.Chpl
        Dim pos = If(p IsNot Nothing AndAlso p(0) = 0, 4, 8)
        If p Is Nothing OrElse p.Length <= pos Then Exit Sub
        Dim n = CInt(p(pos)), starts As New List(Of Long), titles As New List(Of String)
        pos += 1
        For i = 1 To n
            If pos + 9 > p.Length Then Exit For
            Dim l = CInt(p(pos + 8))
            starts.Add(BE(p.Skip(pos).Take(8).ToArray))
            titles.Add(Encoding.UTF8.GetString(p, pos + 9, Math.Min(l, p.Length - pos - 9)))
            pos += 9 + l
        Next
        If starts.Count = 0 Then Exit Sub
        ci.chapters = New VBChapterData(starts.Count - 1) {}
        For i = 0 To starts.Count - 1
            Dim [end] = If(i + 1 < starts.Count, starts(i + 1), len.Ticks)
            ci.chapters(i) = New VBChapterData With {.number = i + 1, .title = titles(i), .duration = TimeSpan.FromTicks(Math.Max(0, [end] - starts(i)))}
        Next
    End Sub

    ' Chapter arrays are managed memory: nothing is held for the caller to free.
    Public Shared Sub VBMP4FreeChapterData()
    End Sub

    ' times are chapter lengths in ms; titles come one char per UTF-8 byte (or as plain text).
    Public Shared Sub VBMP4SetChapterData(h As IntPtr, titles As String(), times As Long(), count As Integer)
        Dim p As New List(Of Byte) From {1, 0, 0, 0, 0, 0, 0, 0, CByte(Math.Min(count, 255))}, start As Long
        For i = 0 To Math.Min(count, 255) - 1
            p.AddRange(Enumerable.Reverse(BitConverter.GetBytes(start * TimeSpan.TicksPerMillisecond)))
            Dim t = Title(titles(i)).Take(255).ToArray
            p.Add(CByte(t.Length)) : p.AddRange(t)
            start += times(i)
        Next
        PutChpl(Fil(h), p.ToArray)
    End Sub

    ''' <summary>
    ''' The type and track arguments are ignored and only the Nero chpl box is dropped. In mp4v2,
    ''' MP4ChapterTypeAny also deletes QuickTime text-track chapters. Through PutChpl, a handle from
    ''' MP4Read, or a file with no user data box holding the Apple tag, is left unchanged.
    ''' </summary>
    Public Shared Sub MP4DeleteChapters(h As IntPtr, type As MP4ChapterTypeAsUInt8, track As Integer)
        PutChpl(Fil(h), Nothing)
    End Sub

    Private Shared Sub PutChpl(m As Mp4, p As Byte())
        Dim u = m.F.Udta
        If Not m.Write OrElse u Is Nothing Then Exit Sub
        u.RemoveChild(BV("chpl"))
        If p IsNot Nothing Then u.AddChild(New RawBox(BV("chpl"), p))
        m.Chpl = p
        m.Dirty = True
    End Sub

    Private Shared Function Title(s As String) As Byte()
        If s Is Nothing Then Return {}
        If s.All(Function(c) AscW(c) < 256) Then
            Try
                Dim b = Latin1.GetBytes(s)
                Dim utf8 As New UTF8Encoding(False, True)
                utf8.GetString(b)
                Return b
            Catch ex As DecoderFallbackException
            End Try
        End If
        Return Encoding.UTF8.GetBytes(s)
    End Function
#End Region

#Region "Version, logging, debugger"
    ' Bytes 0-1: TagLibSharp's major and minor version; from byte 2 its version text, ended by a zero byte.
    Public Shared Sub MP4GetVersion(ByRef version As Byte())
        Dim v = GetType(TagLib.File).Assembly.GetName.Version, s = Encoding.ASCII.GetBytes("TagLib# " & v.ToString(3))
        If version Is Nothing OrElse version.Length < s.Length + 3 Then ReDim version(s.Length + 2)
        version(0) = CByte(v.Major) : version(1) = CByte(v.Minor)
        s.CopyTo(version, 2)
        version(s.Length + 2) = 0
    End Sub

    ' Nothing here writes a log: the level and the log file are not kept.
    Public Shared Sub MP4LogSetLevel(level As Integer, logFile As Byte())
    End Sub

    Public Shared Function VBMP4SetDebugLevel(level As Integer, logFile As String) As Integer
        Return 1
    End Function

    Public Shared Function IsDebuggerPresent() As Boolean
        Return Debugger.IsAttached
    End Function
#End Region

#Region "Helpers"
    Private Shared Function Add(Of T)(table As Dictionary(Of IntPtr, T), v As T) As IntPtr
        Dim h As New IntPtr(Interlocked.Increment(lastHandle))
        SyncLock Files
            table(h) = v
        End SyncLock
        Return h
    End Function

    Private Shared Function Fil(h As IntPtr) As Mp4
        SyncLock Files
            Return Files(h)
        End SyncLock
    End Function

    ' t = Nothing: the tag handle last allocated on this thread.
    Private Shared Sub Edit(t As IntPtr, e As Action(Of AppleTag))
        SyncLock Files
            If t = IntPtr.Zero Then current.Edits.Add(e) Else TagSets(t).Edits.Add(e)
        End SyncLock
    End Sub

    Private Shared Sub FileEdit(h As IntPtr, e As Action(Of AppleTag))
        Dim m = Fil(h)
        e(m.Tag)
        m.Dirty = True
    End Sub

    ' UTF-8 bytes up to the first zero byte (if any); Nothing stays Nothing.
    Private Shared Function Str(b As Byte()) As String
        If b Is Nothing Then Return Nothing
        Dim n = Array.IndexOf(b, CByte(0))
        Return Encoding.UTF8.GetString(b, 0, If(n < 0, b.Length, n))
    End Function

    Private Shared Function Low(v As Long) As Integer
        Return BitConverter.ToInt32(BitConverter.GetBytes(v), 0)
    End Function

    Private Shared Function BV(s As String) As ByteVector
        Return New ByteVector(Latin1.GetBytes(s))
    End Function

    Private Shared Function BE(b As Byte()) As Long
        Dim v As Long
        For Each x In b
            v = (v << 8) Or x
        Next
        Return v
    End Function

    Private Shared Sub SetTxt(t As IntPtr, box As String, v As Byte())
        Edit(t, Sub(a) SetText(a, box, Str(v)))
    End Sub

    Private Shared Sub SetText(a As AppleTag, box As String, s As String)
        If String.IsNullOrEmpty(s) Then a.ClearData(BV(box)) Else a.SetText(BV(box), s)
    End Sub

    Private Shared Function Txt(a As AppleTag, box As String) As String
        Return a.GetText(BV(box)).FirstOrDefault
    End Function

    ' Integer atoms: big-endian, n bytes, type 21 (signed integer).
    Private Shared Sub SetNum(a As AppleTag, box As String, v As Long, n As Integer, clear As Boolean)
        If clear Then a.ClearData(BV(box)) : Exit Sub
        a.SetData(BV(box), New ByteVector(Enumerable.Reverse(BitConverter.GetBytes(v).Take(n)).ToArray), 21)
    End Sub

    Private Shared Function Num(a As AppleTag, box As String, absent As Long) As Long
        Dim d = a.DataBoxes(BV(box)).FirstOrDefault
        If d Is Nothing OrElse d.Data.Count = 0 Then Return absent
        Return BE(d.Data.Data)
    End Function

    ' trkn/disk: two zero bytes, index and total as 16-bit values, then pad.
    Private Shared Sub SetPair(a As AppleTag, box As String, v As trackDisk, pad As Byte())
        If v.index <= 0 AndAlso v.total <= 0 Then a.ClearData(BV(box)) : Exit Sub
        Dim i = Math.Max(0, CInt(v.index)), t = Math.Max(0, CInt(v.total))
        a.SetData(BV(box), New ByteVector(New Byte() {0, 0, CByte(i >> 8), CByte(i And &HFF), CByte(t >> 8), CByte(t And &HFF)}.Concat(pad).ToArray), 0)
    End Sub

    Private Shared Function Pair(a As AppleTag, box As String) As trackDisk
        Dim d = a.DataBoxes(BV(box)).FirstOrDefault
        If d Is Nothing OrElse d.Data.Count < 6 Then Return New trackDisk With {.index = -1, .total = -1}
        Dim b = d.Data.Data
        Return New trackDisk With {.index = CShort(BE({b(2), b(3)}) And &H7FFF), .total = CShort(BE({b(4), b(5)}) And &H7FFF)}
    End Function

    ' Own box reading: the boxes inside [s, e) of the file.
    Private Shared Function OpenStream(m As Mp4, write As Boolean) As Stream
        Return New FileStream(m.Path, FileMode.Open, If(write, FileAccess.ReadWrite, FileAccess.Read), FileShare.ReadWrite)
    End Function

    Private Shared Function Read(fs As Stream, pos As Long, n As Long) As Byte()
        fs.Position = pos
        Dim b(CInt(n) - 1) As Byte, got = 0
        While got < n
            Dim r = fs.Read(b, got, CInt(n) - got)
            If r <= 0 Then Exit While
            got += r
        End While
        Return b
    End Function

    Private Shared Iterator Function Boxes(fs As Stream, s As Long, e As Long) As IEnumerable(Of Bx)
        While s + 8 <= e
            Dim hdr = Read(fs, s, 8), size = BE(hdr.Take(4).ToArray), hs = 8L
            If size = 1 Then size = BE(Read(fs, s + 8, 8)) : hs = 16
            If size = 0 Then size = e - s
            If size < hs Then Exit Function
            Yield New Bx With {.T = Latin1.GetString(hdr, 4, 4), .S = s + hs, .E = Math.Min(s + size, e)}
            s += size
        End While
    End Function

    ' The first box along path below parent (Nothing: the whole file).
    Private Shared Function Find(fs As Stream, parent As Bx, ParamArray path As String()) As Bx
        For Each p In path
            parent = Boxes(fs, If(parent Is Nothing, 0, parent.S), If(parent Is Nothing, fs.Length, parent.E)).FirstOrDefault(Function(b) b.T = p)
            If parent Is Nothing Then Return Nothing
        Next
        Return parent
    End Function

    Private Shared Function Traks(fs As Stream) As List(Of Bx)
        Dim moov = Find(fs, Nothing, "moov")
        If moov Is Nothing Then Return New List(Of Bx)
        Return Boxes(fs, moov.S, moov.E).Where(Function(b) b.T = "trak").ToList
    End Function

    Private Shared Function TrackId(fs As Stream, tr As Bx) As UInteger
        Dim tk = Find(fs, tr, "tkhd")
        If tk Is Nothing Then Return 0
        Return CUInt(BE(Read(fs, tk.S + If(Read(fs, tk.S, 1)(0) = 1, 20, 12), 4)))
    End Function
#End Region

End Class
