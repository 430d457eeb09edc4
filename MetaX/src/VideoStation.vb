' Reads and writes the tagged binary .vsmeta sidecar kept next to a video file, mapping its fields
' to and from an MP4Data. A file starts with byte 0x08 and a version byte, then a flat run of
' records: a one-byte tag ID followed by a value, usually a varint or a varint-length UTF-8
' string, while tags 0x16 to 0x18 open nested groups whose length bounds the group readers. Tag
' IDs repeat between the top level and the groups, so each reader resolves IDs only against its
' own table, while the writers look IDs up by name. ReadVideostationFile sets the module-wide
' epCoverArt flag that ReadGroup2 and ReadGroup3 consult, so those readers depend on it being
' called first. Option Compare Text makes every string comparison here case-insensitive, including
' the tag-name Select Cases and the Kind and extension checks.
Option Compare Text

Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports System.Security.Cryptography

Module VideoStation

#Region "Structures and Global Variables"

    ''' <summary>
    ''' Pairs a tag name with its one-byte ID; readers and writers switch on the name, so names in
    ''' the tables below must match the Case labels and TagNameToByte arguments, apart from letter
    ''' case.
    ''' </summary>
    Public Structure vsMetaRecord
        Dim ID As Byte
        Dim name As String
        Dim pos As Integer
        Public Sub New(n As String, i As Byte)
            ID = i
            name = n
        End Sub
        Public Sub New(n As String, i As Byte, d As Func(Of BinaryReader))
            ID = i
            name = n
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Structure

    ''' <summary>
    ''' Tags inside a TAG_GROUP1 block; each may repeat, one occurrence per person or genre.
    ''' </summary>
    Friend group1Records As vsMetaRecord() = {
        New vsMetaRecord("TAG1_CAST", &H1),
        New vsMetaRecord("TAG1_DIRECTOR", &H2),
        New vsMetaRecord("TAG1_GENRE", &H3),
        New vsMetaRecord("TAG1_WRITER", &H4)
    }

    ''' <summary>
    ''' Tags inside a TAG_GROUP2 block; IDs 0x01 and 0x02 also appear in the top-level table with
    ''' other meanings, which is why lookups are done per table.
    ''' </summary>
    Friend group2Records As vsMetaRecord() = {
        New vsMetaRecord("TAG2_SEASON", &H1),
        New vsMetaRecord("TAG2_EPISODE", &H2),
        New vsMetaRecord("TAG2_TV_SHOW_YEAR", &H4),
        New vsMetaRecord("TAG2_RELEASE_DATE_TV_SHOW", &H6),
        New vsMetaRecord("TAG2_LOCKED", &H7),
        New vsMetaRecord("TAG2_TVSHOW_SUMMARY", &H8),
        New vsMetaRecord("TAG2_POSTER_DATA", &H9),
        New vsMetaRecord("TAG2_POSTER_MD5", &HA),
        New vsMetaRecord("TAG2_GROUP3", &HB),
        New vsMetaRecord("TAG2_TVSHOW_META_JSON", &HC)
    }

    ''' <summary>
    ''' Tags inside a group 3 block, which appears at top level as TAG_GROUP3 or nested in group 2
    ''' as TAG2_GROUP3.
    ''' </summary>
    Friend group3Records As vsMetaRecord() = {
        New vsMetaRecord("TAG3_BACKDROP_DATA", &H4),
        New vsMetaRecord("TAG3_BACKDROP_MD5", &H5),
        New vsMetaRecord("TAG3_TIMESTAMP", &H6)
    }

    ''' <summary>
    ''' Top-level tags; no table uses ID 0, so an ID of 0 never resolves to a record.
    ''' </summary>
    Public records As vsMetaRecord() = {
        New vsMetaRecord("TAG_SHOW_TITLE", &H1),
        New vsMetaRecord("TAG_SHOW_TITLE2", &H2),
        New vsMetaRecord("TAG_EPISODE_TITLE", &H3),
        New vsMetaRecord("TAG_YEAR", &H5),
        New vsMetaRecord("TAG_EPISODE_RELEASE_DATE", &H6),
        New vsMetaRecord("TAG_EPISODE_LOCKED", &H8),
        New vsMetaRecord("TAG_EPISODE_THUMB_DATA", &H7),
        New vsMetaRecord("TAG_EPISODE_THUMB_MD5", &H9),
        New vsMetaRecord("TAG_CHAPTER_SUMMARY", &H10),
        New vsMetaRecord("TAG_GROUP1", &H16),
        New vsMetaRecord("TAG_GROUP2", &H17),
        New vsMetaRecord("TAG_GROUP3", &H18),
        New vsMetaRecord("TAG_EPISODE_META_JSON", &H21),
        New vsMetaRecord("TAG_RATING", &H66),
        New vsMetaRecord("TAG_CLASSIFICATION", &H67)
    }

    ''' <summary>
    ''' Sentinel returned by the ID lookups when nothing matches; callers detect it through its
    ''' empty name.
    ''' </summary>
    Friend vsNull As vsMetaRecord = New vsMetaRecord("", 0)

    ''' <summary>
    ''' Set by ReadVideostationFile and read by ReadGroup2 and ReadGroup3 to decide whether poster
    ''' or backdrop art replaces Cover.
    ''' </summary>
    Friend epCoverArt As Boolean

#End Region

#Region "Read .vsmeta"

    ''' <summary>
    ''' Returns an MP4Data whose Filename is the video path fn, filled from its sidecar; on any
    ''' failure it logs and returns what was parsed so far. kind decides where TAG_EPISODE_TITLE and
    ''' the chapter summary go.
    ''' </summary>
    Friend Function ReadVideostationFile(fn As String, kind As String, useEpisodeCoverArt As Boolean) As MP4Data
        Dim [of] As New OpenFileDialog
        ReadVideostationFile = New MP4Data
        ReadVideostationFile.Filename = fn
        ' The sidecar name appends the extension rather than replacing it, so movie.mkv becomes
        ' movie.mkv.vsmeta; Filename keeps the video name, which the .mkv test below relies on.
        fn = fn & ".vsmeta"
        epCoverArt = useEpisodeCoverArt

        ' When the sidecar is missing the user picks one; cancelling returns an MP4Data holding
        ' only Filename.
        If Not File.Exists(fn) Then
            [of].CheckFileExists = True
            [of].Filter = "vsMeta File (*.vsmeta)|*.vsmeta|All files(*.*)|*.*"
            [of].Multiselect = False
            If [of].ShowDialog() = DialogResult.OK Then
                fn = [of].FileName
            Else
                Return ReadVideostationFile
            End If
        End If

        Dim br As BinaryReader
        Dim s As Stream
        Try
            s = New FileStream(fn, FileMode.Open, FileAccess.Read)
            br = New BinaryReader(s)
        Catch ex As Exception
            LogError("Failed opening input file.")
            Return ReadVideostationFile
        End Try

        ' Returns inside this Try still run Finally, so the reader and stream are closed on every
        ' exit once opened.
        Try
            Dim b As Byte
            Dim endPos As Integer
            Dim vs As vsMetaRecord = vsNull
            Dim varint As Integer

            ' Header: magic byte 0x08, then a version byte that must be 1 or 2; the writer always
            ' emits version 1.
            b = br.ReadByte  '   (8 as byte)
            If Not b = &H8 Then
                LogError("Not valid vsmeta file.")
                Return ReadVideostationFile
            End If

            b = br.ReadByte

            If (Not (b = &H1 OrElse b = &H2)) Then
                LogError("Not valid vsmeta file.")
                Return ReadVideostationFile
            End If

            ' Records run to end of file; reading past the end throws and lands in the Catch
            ' below.
            While br.BaseStream.Position <> br.BaseStream.Length
                b = br.ReadByte
                vs = IDtoRecord(b)
                ' An unknown top-level ID stops parsing, since the reader has no way to skip its
                ' value; Title is cleared so the result carries no title.
                If vs.name = "" Then
                    LogError("Invalid ID: 0X" & Hex(b))
                    ReadVideostationFile.Title = ""
                    Return ReadVideostationFile
                End If

                Select Case vs.name
                    Case "TAG_SHOW_TITLE"
                        ReadVideostationFile.Title = ReadStringVS(br)

                    Case "TAG_YEAR"
                        ' The year is consumed but not stored; MovieDate comes from the release
                        ' date string or from group 2.
                        varint = ReadUIntVS(br)

                    Case "TAG_EPISODE_RELEASE_DATE"
                        ReadVideostationFile.MovieDate = ReadStringVS(br)

                    Case "TAG_EPISODE_TITLE"
                        ' kind compares case-insensitively, so "TV SHOW" also matches.
                        If kind = "TV Show" Then
                            ReadVideostationFile.TVEpisodeID = ReadStringVS(br)
                        Else
                            ReadVideostationFile.ShortDescription = ReadStringVS(br)
                        End If

                    Case "TAG_CLASSIFICATION"
                        ReadVideostationFile.Rating = ReadStringVS(br)

                    Case "TAG_RATING"
                        ' Stored as stars times ten; CInt rounds half to even, so 35 gives 4 and
                        ' 25 gives 2, and 0 leaves StarRating untouched.
                        varint = ReadUIntVS(br)
                        If varint > 0 Then
                            ReadVideostationFile.StarRating = CInt(varint / 10)
                        End If

                    Case "TAG_EPISODE_LOCKED"
                        varint = ReadUIntVS(br)

                    Case "TAG_EPISODE_THUMB_DATA"
                        ' Thumbnail tags carry one extra byte before the length (the writer emits
                        ' 0), consumed and ignored here; the value is Base64 text.
                        b = br.ReadByte
                        ReadVideostationFile.Cover = FromBase64IgnoreSpaces(ReadStringVS(br))

                    Case "TAG_EPISODE_THUMB_MD5"
                        ' Same extra byte; the MD5 hex string is skipped.
                        b = br.ReadByte
                        ReadStringVS(br)

                    Case "TAG_EPISODE_META_JSON"
                        ' Embedded JSON is only mined for .mkv videos, with the extension matched
                        ' regardless of case; otherwise it is skipped as a string.
                        If Path.GetExtension(ReadVideostationFile.Filename) = ".mkv" Then
                            ProcessMetaJson(ReadStringVS(br), ReadVideostationFile)
                        Else
                            ReadStringVS(br)
                        End If

                    Case "TAG_CHAPTER_SUMMARY"
                        ReadVideostationFile.LongDescription = ReadStringVS(br)
                        ' For TV shows the summary also becomes ShortDescription, since
                        ' TAG_EPISODE_TITLE went to TVEpisodeID instead.
                        If kind = "TV Show" Then
                            ReadVideostationFile.ShortDescription = ReadVideostationFile.LongDescription
                        End If

                    Case "TAG_GROUP1"
                        ' Group 1 has no extra byte: the varint length follows the tag directly
                        ' and endPos marks where the group ends, e.g. length 20 read with Position
                        ' at 100 gives endPos 120.
                        varint = ReadUIntVS(br)
                        endPos = CInt(br.BaseStream.Position) + varint
                        ReadGroup1(br, endPos, ReadVideostationFile)

                    Case "TAG_GROUP2"
                        ' Groups 2 and 3 carry one byte before the length (the writer emits 1 and
                        ' 0 respectively), which is skipped.
                        b = br.ReadByte
                        varint = ReadUIntVS(br)
                        endPos = CInt(br.BaseStream.Position) + varint
                        ReadGroup2(br, endPos, ReadVideostationFile)

                    Case "TAG_GROUP3"
                        b = br.ReadByte
                        varint = ReadUIntVS(br)
                        endPos = CInt(br.BaseStream.Position) + varint
                        ReadGroup3(br, endPos, ReadVideostationFile)

                    Case Else
                        ' Only TAG_SHOW_TITLE2 reaches here; it repeats the title and is skipped
                        ' as a string.
                        ReadStringVS(br)
                End Select
            End While
        Catch ex As Exception
            LogError("Failed processing file.  " & ex.Message)
            Return ReadVideostationFile
        Finally
            br.Close()
            s.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads group 1 records up to endPos. Each tag may repeat and values accumulate as
    ''' comma-separated lists, e.g. cast entries "A" and "B" build "A, B, " and end up as "A, B".
    ''' </summary>
    Public Sub ReadGroup1(br As BinaryReader, endPos As Long, mpd As MP4Data)
        Dim b As Byte
        Dim buf As Byte() = New Byte() {0}
        Dim casts As New StringBuilder
        Dim directors As New StringBuilder
        Dim genres As New StringBuilder
        Dim writers As New StringBuilder
        Dim vs As vsMetaRecord
        While br.BaseStream.Position < endPos
            b = br.ReadByte
            vs = Group1IDtoRecord(b)
            ' Only the ID byte is consumed here, so the next byte is taken as the following ID.
            If vs.name = "" Then
                LogError("0X" & Hex(b) & " is not a valid ID in Group 1.")
            Else
                Select Case vs.name
                    Case "TAG1_CAST"
                        casts.Append(ReadStringVS(br) & ", ")
                    Case "TAG1_DIRECTOR"
                        directors.Append(ReadStringVS(br) & ", ")
                    Case "TAG1_GENRE"
                        genres.Append(ReadStringVS(br) & ", ")
                    Case "TAG1_WRITER"
                        writers.Append(ReadStringVS(br) & ", ")
                    Case Else
                        LogError("Invalid value for vs.name: " & vs.name)
                End Select
            End If
        End While
        ' A length above 2 means at least one non-empty entry; the trailing ", " is trimmed, and
        ' Cast is copied to Actors as well.
        If casts.Length > 2 Then
            vs = New vsMetaRecord("TAG1_CAST", 0)
            mpd.Cast = casts.Remove(casts.Length - 2, 2).ToString
            mpd.Actors = mpd.Cast
        End If
        If directors.Length > 2 Then
            vs = New vsMetaRecord("TAG1_DIRECTOR", 0)
            mpd.Director = directors.Remove(directors.Length - 2, 2).ToString
        End If
        If genres.Length > 2 Then
            vs = New vsMetaRecord("TAG1_GENRE", 0)
            mpd.Genre = genres.Remove(genres.Length - 2, 2).ToString
        End If
        If writers.Length > 2 Then
            vs = New vsMetaRecord("TAG1_WRITER", 0)
            mpd.Screenwriter = writers.Remove(writers.Length - 2, 2).ToString
        End If
    End Sub

    ''' <summary>
    ''' Reads the show-level group 2 records up to endPos: season, episode, dates, summary, and
    ''' optionally poster art and a nested group 3.
    ''' </summary>
    Public Sub ReadGroup2(br As BinaryReader, endPos As Long, mpd As MP4Data)
        Dim b As Byte
        Dim buf As Byte() = New Byte() {0}
        Dim vs As vsMetaRecord
        While br.BaseStream.Position < endPos
            b = br.ReadByte
            vs = Group2IDtoRecord(b)
            If vs.name = "" Then
                LogError("0X" & Hex(b) & " is not a valid ID in Group 2.")
            Else
                Select Case vs.name
                    Case "TAG2_SEASON"
                        ' Season and episode are single raw bytes, not varints, so they range 0 to
                        ' 255; WriteGroup2 writes them the same way with WriteByteTagVS.
                        b = br.ReadByte
                        mpd.TVSeason = b
                    Case "TAG2_EPISODE"
                        b = br.ReadByte
                        mpd.TVEpisode = b
                    Case "TAG2_TV_SHOW_YEAR"
                        Dim n As Integer
                        ' The year fills MovieDate only when no full date was read before it;
                        ' WriteVideostationFile places group 2 after TAG_EPISODE_RELEASE_DATE.
                        n = ReadUIntVS(br)
                        If mpd.MovieDate = "" Then mpd.MovieDate = n.ToString
                    Case "TAG2_RELEASE_DATE_TV_SHOW"
                        Dim td As String
                        td = ReadStringVS(br)
                        Dim dt As Date
                        ' Date.TryParse uses the current culture; an unparsable string is logged
                        ' and TVSeriesDebut is left alone.
                        If Not Date.TryParse(td, dt) Then
                            LogError(td & " is not a valid date time.")
                        Else
                            mpd.TVSeriesDebut = dt
                        End If
                    Case "TAG2_LOCKED"
                        Dim n As Integer
                        n = ReadUIntVS(br)
                    Case "TAG2_TVSHOW_SUMMARY"
                        ' The show summary is stored in TVEpisodeID, the same field a TV-show
                        ' episode title fills at top level.
                        mpd.TVEpisodeID = ReadStringVS(br)
                    Case "TAG2_POSTER_DATA"
                        ' With epCoverArt set, the poster overwrites any Cover already read;
                        ' otherwise it is skipped.
                        If epCoverArt Then
                            mpd.Cover = FromBase64IgnoreSpaces(ReadStringVS(br))
                        Else
                            ReadStringVS(br)
                        End If
                    Case "TAG2_POSTER_MD5"
                        ReadStringVS(br)
                    Case "TAG2_TVSHOW_META_JSON"
                        ReadStringVS(br)
                    Case "TAG2_GROUP3"
                        ' The nested group 3 follows the top-level layout: an extra byte, then a
                        ' varint length measured from the current position.
                        b = br.ReadByte
                        Dim endPos3 As Integer
                        endPos3 = ReadUIntVS(br)
                        endPos3 += CInt(br.BaseStream.Position)
                        ReadGroup3(br, endPos3, mpd)
                    Case Else
                        LogError("Invalid value for vs.name: " & vs.name)
                End Select
            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads backdrop records up to endPos; with epCoverArt set the backdrop replaces Cover, so
    ''' when several art records are present the one read last wins.
    ''' </summary>
    Public Sub ReadGroup3(br As BinaryReader, endPos As Long, mpd As MP4Data)
        Dim b As Byte
        Dim buf As Byte() = New Byte() {0}
        Dim vs As vsMetaRecord
        While br.BaseStream.Position < endPos
            b = br.ReadByte
            vs = Group3IDtoRecord(b)
            If vs.name = "" Then
                LogError("0X" & Hex(b) & " is not a valid ID in Group 3.")
            Else
                Select Case vs.name
                    Case "TAG3_BACKDROP_DATA"
                        If epCoverArt Then
                            mpd.Cover = FromBase64IgnoreSpaces(ReadStringVS(br))
                        Else
                            ReadStringVS(br)
                        End If
                    Case "TAG3_BACKDROP_MD5"
                        ReadStringVS(br)
                    Case "TAG3_TIMESTAMP"
                        Dim n As Long
                        ' The timestamp is read only to move past it; its value is discarded.
                        n = ReadULongVS(br) * 1000
                    Case Else
                        LogError("Invalid value for vs.name: " & vs.name)
                End Select
            End If
        End While
    End Sub

    ''' <summary>
    ''' Linear search of the top-level table: first match wins, vsNull when none. The three group
    ''' versions below do the same over their own tables.
    ''' </summary>
    Private Function IDtoRecord(b As Byte) As vsMetaRecord
        For Each s As vsMetaRecord In records
            If s.ID = b Then Return s
        Next
        Return vsNull
    End Function

    Private Function Group1IDtoRecord(b As Byte) As vsMetaRecord
        For Each s As vsMetaRecord In group1Records
            If s.ID = b Then Return s
        Next
        Return vsNull
    End Function

    Private Function Group2IDtoRecord(b As Byte) As vsMetaRecord
        For Each s As vsMetaRecord In group2Records
            If s.ID = b Then Return s
        Next
        Return vsNull
    End Function

    Private Function Group3IDtoRecord(b As Byte) As vsMetaRecord
        For Each s As vsMetaRecord In group3Records
            If s.ID = b Then Return s
        Next
        Return vsNull
    End Function

    ''' <summary>
    ''' Maps a tag name to its ID, searching the top-level table and then groups 1 to 3; names are
    ''' unique across the tables, so the search order does not change the result. An unknown name
    ''' returns 0, which no table uses.
    ''' </summary>
    Friend Function TagNameToByte(tn As String) As Byte
        For Each vs As vsMetaRecord In records
            If vs.name = tn Then Return vs.ID
        Next
        For Each vs As vsMetaRecord In group1Records
            If vs.name = tn Then Return vs.ID
        Next
        For Each vs As vsMetaRecord In group2Records
            If vs.name = tn Then Return vs.ID
        Next
        For Each vs As vsMetaRecord In group3Records
            If vs.name = tn Then Return vs.ID
        Next
        Return 0 ' doesn't exist
    End Function

    ''' <summary>
    ''' Removes spaces before Base64 decoding; malformed text throws FormatException, which
    ''' propagates to the caller.
    ''' </summary>
    Private Function FromBase64IgnoreSpaces(s As String) As Byte()
        Return Convert.FromBase64String(s.Replace(" ", ""))
    End Function

    ''' <summary>
    ''' A string is a varint byte count followed by that many UTF-8 bytes.
    ''' </summary>
    Private Function ReadStringVS(br As BinaryReader) As String
        Dim buf As Byte() = {0}
        Dim cnt As Integer
        ' ReadBytes returns fewer than cnt bytes if the stream ends first, so a truncated string
        ' decodes short rather than throwing.
        cnt = ReadUIntVS(br)
        Array.Resize(buf, cnt)
        buf = br.ReadBytes(cnt)
        Return Encoding.UTF8.GetString(buf)
    End Function

    ''' <summary>
    ''' Decodes a little-endian base-128 varint: each byte supplies 7 low bits and a set high bit
    ''' means another byte follows, e.g. 0xAC 0x02 gives 44 + (2 &lt;&lt; 7) = 300.
    ''' </summary>
    Public Function ReadULongVS(br As BinaryReader) As Long
        Dim shift As Integer = 0
        Dim result As Long
        Dim b As Integer
        Do
            b = br.ReadByte
            result = result Or (CLng(b And 127) << shift)
            shift += 7
        Loop While (b And 128) <> 0
        Return result
    End Function

    Private Function ReadUIntVS(br As BinaryReader) As Integer
        ' CInt throws OverflowException for values above Integer.MaxValue, which propagates to the
        ' caller.
        ReadUIntVS = CInt(ReadULongVS(br))
    End Function

    ''' <summary>
    ''' Scans the JSON tokens for a property named "reference" at any depth, then reads its "imdb"
    ''' and "themoviedb" values until an EndObject. A TMDB ID wins over an IMDB one; either goes
    ''' into IMDBID, with IDisTMDB telling which. Malformed JSON is logged, not thrown.
    ''' </summary>
    Private Sub ProcessMetaJson(s As String, ByRef mpd As MP4Data)
        Dim imdbID As String = ""
        Dim jtr As JsonTextReader
        Dim sr As StringReader
        Dim tmdbID As String = ""
        Try
            sr = New StringReader(s)
            jtr = New JsonTextReader(sr)
        Catch ex As Exception
            LogError("Invalid JSON string, " & ex.Message)
            Return
        End Try
        Try
            While jtr.Read
                If jtr.TokenType = JsonToken.PropertyName Then
                    If CStr(jtr.Value) = "reference" Then
                        While jtr.Read
                            ' Stops at the first EndObject, which closes reference when its values
                            ' are plain.
                            If jtr.TokenType = JsonToken.EndObject Then Exit While
                            If jtr.TokenType = JsonToken.PropertyName Then
                                If CStr(jtr.Value) = "imdb" Then
                                    ' Read moves to the property's value token before the value is
                                    ' taken.
                                    jtr.Read()
                                    imdbID = CStr(jtr.Value)
                                ElseIf CStr(jtr.Value) = "themoviedb" Then
                                    jtr.Read()
                                    tmdbID = CStr(jtr.Value)
                                End If
                            End If
                        End While
                        If tmdbID <> "" Then
                            mpd.IMDBID = tmdbID
                            mpd.IDisTMDB = True
                        ElseIf imdbID <> "" Then
                            mpd.IMDBID = imdbID
                            mpd.IDisTMDB = False
                        End If
                    End If
                End If
            End While
        Catch ex As Exception
            LogError("Error processing JSON string, " & ex.Message)
        Finally
            jtr.Close()
            sr.Close()
        End Try
    End Sub

#End Region

#Region "Write .vsmeta"

    ''' <summary>
    ''' Writes mpd to mpd.Filename &amp; ".vsmeta", the path ReadVideostationFile looks for first.
    ''' An existing file is replaced only after the user agrees; failures are logged and the method
    ''' returns.
    ''' </summary>
    Friend Sub WriteVideostationFile(mpd As MP4Data)

        Dim bw As BinaryWriter
        Dim dt As Date
        Dim n As Integer
        Dim vsmetaFileName As String
        Dim vsEpisodeName As String

        If mpd.Filename <> "" Then
            vsmetaFileName = mpd.Filename & ".vsmeta"
        Else
            LogError("No filename in MP4Data")
            Exit Sub
        End If

        If File.Exists(vsmetaFileName) Then
            If MsgBox(vsmetaFileName & " already exists, overwrite?", vbYesNo) = vbNo Then Exit Sub
            Try
                File.Delete(vsmetaFileName)
            Catch ex As Exception
                LogError("Could not delete " & vsmetaFileName & ", " & ex.Message)
                Exit Sub
            End Try
        End If

        Dim s As Stream
        Try
            s = New FileStream(vsmetaFileName, FileMode.Create)
            bw = New BinaryWriter(s)
        Catch ex As Exception
            LogError("Could not open " & vsmetaFileName & ", " & ex.Message)
            Exit Sub
        End Try

        Try
            ' Header: magic 0x08 and version 1, which the reader's version check accepts.
            bw.Write(CByte(&H8))
            bw.Write(CByte(&H1))   ' Tag2

            ' The title goes out under both title IDs; WriteStringTagVS writes nothing for empty
            ' strings.
            WriteStringTagVS(bw, TagNameToByte("TAG_SHOW_TITLE"), mpd.Title)
            WriteStringTagVS(bw, TagNameToByte("TAG_SHOW_TITLE2"), mpd.Title)
            ' Option Compare Text makes this also match "TV Show", mirroring the reader's kind
            ' test.
            If mpd.Kind = "TV SHOW" Then
                vsEpisodeName = mpd.TVEpisodeID
            Else
                vsEpisodeName = mpd.ShortDescription
            End If
            WriteStringTagVS(bw, TagNameToByte("TAG_EPISODE_TITLE"), vsEpisodeName)
            If mpd.MovieDate <> "" Then
                ' A bare year n writes n as TAG_YEAR and 1 January of year n, in the current
                ' culture's short date format, as the release date; a full date writes its year
                ' and the original string. An unparsable value writes neither tag.
                If Integer.TryParse(mpd.MovieDate, n) Then
                    WriteUIntTagVS(bw, TagNameToByte("TAG_YEAR"), n)
                    WriteStringTagVS(bw, TagNameToByte("TAG_EPISODE_RELEASE_DATE"), New DateTime(n, 1, 1).ToShortDateString)
                ElseIf Date.TryParse(mpd.MovieDate, dt) = False Then
                    LogError(mpd.MovieDate & " not a valid date.")
                Else
                    WriteUIntTagVS(bw, TagNameToByte("TAG_YEAR"), dt.Year)
                    WriteStringTagVS(bw, TagNameToByte("TAG_EPISODE_RELEASE_DATE"), mpd.MovieDate)
                End If
            End If
            WriteStringTagVS(bw, TagNameToByte("TAG_CHAPTER_SUMMARY"), mpd.LongDescription)
            WriteGroup1(bw, mpd)
            WriteStringTagVS(bw, TagNameToByte("TAG_CLASSIFICATION"), mpd.Rating)   ' TV-MA, PG-13, etc
            ' Rating is always written as stars times ten with negatives clamped to 0, e.g. 4
            ' stars writes 40, which the reader divides back to 4.
            WriteUIntTagVS(bw, TagNameToByte("TAG_RATING"), Math.Max(mpd.StarRating, 0) * 10)
            If Not mpd.Cover Is Nothing Then
                ' The thumbnail and its MD5 each carry an extra 0 byte before the length, which
                ' the reader skips.
                bw.Write(TagNameToByte("TAG_EPISODE_THUMB_DATA"))
                bw.Write(CByte(0))
                WriteStringVS(bw, Convert.ToBase64String(mpd.Cover, 0, mpd.Cover.Length))
                bw.Write(TagNameToByte("TAG_EPISODE_THUMB_MD5"))
                bw.Write(CByte(0))
                WriteStringVS(bw, CreateMD5(mpd.Cover))
            End If
            WriteGroup2(bw, mpd)
        Catch ex As Exception
            LogError("Failed writing " & vsmetaFileName & ", " & ex.Message & ex.StackTrace)
            Exit Sub
        Finally
            bw.Close()
            s.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the varint ReadULongVS decodes, low 7 bits first with the high bit set on all but
    ''' the last byte, e.g. 300 writes 0xAC 0x02 and 0 writes a single 0x00. Expects a non-negative
    ''' value, as the loop ends only when the shifted remainder reaches 0.
    ''' </summary>
    Private Sub WriteULongVS(bw As BinaryWriter, value As Long)
        Dim byteval As Byte
        Dim finishbit As Byte
        Dim workvalue As Long = value
        Dim more As Boolean = True
        While more
            byteval = CByte(workvalue And 127)
            workvalue >>= 7
            If (workvalue = 0) Then
                more = False
            Else
                more = True
            End If
            If more = True Then
                finishbit = 128
            Else
                finishbit = 0
            End If
            bw.Write(byteval Or finishbit)
        End While
    End Sub

    Private Sub WriteUIntVS(bw As BinaryWriter, value As Integer)
        WriteULongVS(bw, value)
    End Sub

    Private Sub WriteBytesVS(bw As BinaryWriter, bytes As Byte())
        ' The length is a varint byte count, so an empty array writes a single 0 byte.
        WriteUIntVS(bw, bytes.Length)
        bw.Write(bytes)
    End Sub

    Private Sub WriteStringVS(bw As BinaryWriter, s As String)
        ' UTF-8, so the length prefix counts bytes, not characters.
        WriteBytesVS(bw, Encoding.UTF8.GetBytes(s))
    End Sub

    ''' <summary>
    ''' Builds the group 1 records in a memory buffer first so their total length can precede them;
    ''' TAG_GROUP1 has no extra byte, matching ReadVideostationFile.
    ''' </summary>
    Private Sub WriteGroup1(bw As BinaryWriter, mpd As MP4Data)
        Dim ms As New MemoryStream
        Dim bwTmp As New BinaryWriter(ms)
        Dim b As Byte() = {0}
        ' Actors takes precedence over Cast. Each list is split on every character of
        ' peopleSepChar and each piece becomes its own repeated tag; empty pieces are dropped by
        ' WriteStringTagVS.
        If mpd.Actors <> "" Then
            Dim flds As String() = mpd.Actors.Split(peopleSepChar.ToCharArray)
            WriteStringArrayTagVS(bwTmp, TagNameToByte("TAG1_CAST"), flds)
        ElseIf mpd.Cast <> "" Then
            Dim flds As String() = mpd.Cast.Split(peopleSepChar.ToCharArray)
            WriteStringArrayTagVS(bwTmp, TagNameToByte("TAG1_CAST"), flds)
        End If
        If mpd.Director <> "" Then
            Dim flds As String() = mpd.Director.Split(peopleSepChar.ToCharArray)
            WriteStringArrayTagVS(bwTmp, TagNameToByte("TAG1_DIRECTOR"), flds)
        End If
        If mpd.Screenwriter <> "" Then
            Dim flds As String() = mpd.Screenwriter.Split(peopleSepChar.ToCharArray)
            WriteStringArrayTagVS(bwTmp, TagNameToByte("TAG1_WRITER"), flds)
        End If
        ' Genres are split with the same separator characters as people.
        If mpd.Genre <> "" Then
            Dim flds As String() = mpd.Genre.Split(peopleSepChar.ToCharArray)
            WriteStringArrayTagVS(bwTmp, TagNameToByte("TAG1_GENRE"), flds)
        End If
        ' b receives exactly the ms.Position bytes written, which becomes the group length; an
        ' empty group writes length 0 and the reader's loop then runs zero times.
        Array.Resize(b, CInt(ms.Position))
        Dim cLen As Long = ms.Position
        ms.Seek(0, SeekOrigin.Begin)
        For i As Integer = 0 To cLen - 1
            b(i) = CByte(ms.ReadByte)
        Next
        bw.Write(TagNameToByte("TAG_GROUP1"))
        WriteUIntVS(bw, b.Length)
        bw.Write(b)
    End Sub

    ''' <summary>
    ''' Buffers the show-level records and writes them as TAG_GROUP2, followed by the extra byte 1
    ''' and the length, the layout ReadVideostationFile skips through.
    ''' </summary>
    Private Sub WriteGroup2(bw As BinaryWriter, mpd As MP4Data)
        Dim ms As New MemoryStream
        Dim bwTmp As New BinaryWriter(ms)
        Dim b As Byte() = {0}
        ' A zero season or episode is omitted; values go out as one raw byte, so CByte throws
        ' above 255 and WriteVideostationFile's Catch logs it.
        If mpd.TVSeason > 0 Then
            WriteByteTagVS(bwTmp, TagNameToByte("TAG2_SEASON"), CByte(mpd.TVSeason))
        End If
        If mpd.TVEpisode > 0 Then
            WriteByteTagVS(bwTmp, TagNameToByte("TAG2_EPISODE"), CByte(mpd.TVEpisode))
        End If
        If mpd.MovieDate <> "" Then
            Dim dt As Date
            ' Unlike the top-level year, this path only accepts strings Date.TryParse can read; on
            ' failure both the year and the show date are omitted.
            If Date.TryParse(mpd.MovieDate, dt) = False Then
                LogError(mpd.MovieDate & " is not a valid date")
            Else
                WriteUIntTagVS(bwTmp, TagNameToByte("TAG2_TV_SHOW_YEAR"), dt.Year)
                WriteStringTagVS(bwTmp, TagNameToByte("TAG2_RELEASE_DATE_TV_SHOW"), mpd.MovieDate)
            End If
        End If
        ' Group 3 is written into the group 2 buffer, so its bytes count toward group 2's length.
        If useEpisodeCoverArt Then
            WriteGroup3(bwTmp, mpd)
        End If
        Array.Resize(b, CInt(ms.Position))
        Dim cLen As Integer = CInt(ms.Position)
        ms.Seek(0, SeekOrigin.Begin)
        For i As Integer = 0 To cLen - 1
            b(i) = CByte(ms.ReadByte)
        Next
        ' Group 2 is written even when empty, as a zero-length block.
        bw.Write(TagNameToByte("TAG_GROUP2"))
        bw.Write(CByte(1))
        WriteUIntVS(bw, b.Length)
        bw.Write(b)
    End Sub

    ''' <summary>
    ''' Writes the cover as backdrop Base64 plus its MD5 under TAG2_GROUP3 with an extra 0 byte; the
    ''' inner strings have no extra byte, matching ReadGroup3. With no cover the block is empty.
    ''' </summary>
    Private Sub WriteGroup3(bw As BinaryWriter, mpd As MP4Data)
        Dim ms As New MemoryStream
        Dim bwTmp As New BinaryWriter(ms)
        Dim b As Byte() = {0}
        If mpd.Cover IsNot Nothing Then
            bwTmp.Write(TagNameToByte("TAG3_BACKDROP_DATA"))
            WriteStringVS(bwTmp, Convert.ToBase64String(mpd.Cover, 0, mpd.Cover.Length))
            bwTmp.Write(TagNameToByte("TAG3_BACKDROP_MD5"))
            WriteStringVS(bwTmp, CreateMD5(mpd.Cover))
        End If
        Array.Resize(b, CInt(ms.Position))
        Dim cLen As Long = ms.Position
        ms.Seek(0, SeekOrigin.Begin)
        For i As Integer = 0 To cLen - 1
            b(i) = CByte(ms.ReadByte)
        Next
        bw.Write(TagNameToByte("TAG2_GROUP3"))
        bw.Write(CByte(0))
        WriteUIntVS(bw, b.Length)
        bw.Write(b)
    End Sub

    ''' <summary>
    ''' Skips empty strings; under VB string comparison Nothing also equals "", so a missing value
    ''' writes nothing.
    ''' </summary>
    Private Sub WriteStringTagVS(bw As BinaryWriter, tagID As Byte, s As String)
        If s <> "" Then
            bw.Write(tagID)
            WriteStringVS(bw, s)
        End If
    End Sub

    Private Sub WriteByteArrayTagVS(bw As BinaryWriter, tagID As Byte, bytes As Byte())
        bw.Write(tagID)
        WriteBytesVS(bw, bytes)
    End Sub

    ''' <summary>
    ''' Unlike the string form, always writes, even for 0.
    ''' </summary>
    Private Sub WriteUIntTagVS(bw As BinaryWriter, tagID As Byte, i As Integer)
        bw.Write(tagID)
        WriteUIntVS(bw, i)
    End Sub

    ''' <summary>
    ''' One raw byte with no length prefix.
    ''' </summary>
    Private Sub WriteByteTagVS(bw As BinaryWriter, tagID As Byte, b As Byte)
        bw.Write(tagID)
        bw.Write(b)
    End Sub

    Private Sub WriteStringArrayTagVS(bw As BinaryWriter, tagID As Byte, fields As String())
        For Each f As String In fields
            WriteStringTagVS(bw, tagID, f)
        Next
    End Sub

    ''' <summary>
    ''' Returns the MD5 as 32 uppercase hex digits; Hex drops leading zeros, so bytes under 16 get a
    ''' "0" first, e.g. 10 becomes "0A".
    ''' </summary>
    Private Function CreateMD5(bytes As Byte()) As String
        Dim sb As New StringBuilder
        Dim md5Hasher As MD5 = MD5.Create()
        Dim buf As Byte() = md5Hasher.ComputeHash(bytes)
        For Each b As Byte In buf
            If b < 16 Then sb.Append("0")
            sb.Append(Hex(b))
        Next
        Return sb.ToString
    End Function

#End Region

End Module
