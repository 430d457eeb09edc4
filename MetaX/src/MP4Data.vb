' Holds one video's metadata tags, each paired with a "toggle" flag that marks the tag as checked,
' and moves that record between memory, a binary stream and other records. Write emits
' field-number/value pairs, then either the toggle bit vector or, for movie-library records, file
' name, duration and offset. Read rebuilds the record by calling FieldRead until the end code, so
' both sides must agree on every field number, value width and bit position. The Merge and Copy
' methods combine a record with another in four ways: by toggle, by checked fields, by keeping
' only shared values, or by taking every set value. NameFromFormat builds titles, episode names
' and file names from format strings whose %-placeholders are filled from the fields.
Option Compare Text

Imports System.IO
Imports MetaX.Global
Imports MP4V2Wrapper
Imports MKVLibrary

''' <summary>
''' With Option Compare Text in effect, every = and &lt;&gt; on strings in this class is
''' case-insensitive, and Nothing compares equal to an empty string. The equality operator, the
''' merges and all the "" checks depend on this.
''' </summary>
Class MP4Data

    Public lock As Boolean
    ''' <summary>
    ''' Stored as a UInt32 in movie-library records: Write converts it with CUInt and FieldRead
    ''' widens it back. Only values from 0 to 4294967295 survive a round trip, and any other value
    ''' makes CUInt throw inside Write's Try.
    ''' </summary>
    Public offset As Long
    ''' <summary>
    ''' Compared by the = operator. For TV shows, MergeEquals narrows it to the show name parsed
    ''' from both file names, or clears it when the two names differ.
    ''' </summary>
    Public searchTerm As String
    Public NewFilename As String
    ''' <summary>
    ''' Filename supplies the title fallback, the directory and the extension in NameFromFormat, and
    ''' it is trimmed when written to a movie-library record.
    ''' </summary>
    Public Filename, Kind, Title, Director, Producer, Screenwriter, Cast, Studio As String
    ''' <summary>
    ''' Copied by Clone only when copyFileData is True.
    ''' </summary>
    Public fileTitle, fileDirector, fileProducer, fileScreenwriter, fileCast, fileStudio As String
    ''' <summary>
    ''' The default Date value means unknown. NameFromFormat then takes %0 from MovieDate instead,
    ''' and MergeEquals resets this field to the default when two records disagree.
    ''' </summary>
    Public TVSeriesDebut As Date
    Public iTunesCoverArtURL As String
    Public iTunesCoverArt() As Byte
    Public IDisTMDB, AiredData As Boolean

    ''' <summary>
    ''' Actors and Cast are separate fields, but CopyChecked can copy Actors into Cast when
    ''' forceArtistsActors is set.
    ''' </summary>
    Public Actors, albumArtist, album, MovieDate, Rating, Genre As String
    Public TVShow As String
    ''' <summary>
    ''' -1 marks no season. dataRow shows it blank, MergeEquals resets to it when two records
    ''' disagree, and FieldRead leaves it at -1 when no TVSeason field is stored.
    ''' </summary>
    Public TVSeason As Integer = -1
    ''' <summary>
    ''' Starts at -1, yet dataRow blanks only the value 0, and NameFromFormat treats only 0 as
    ''' missing for %5.
    ''' </summary>
    Public TVEpisode As Integer = -1
    Public TVEpisodeID As String
    Public TVNetwork As String
    Public TVSeriesDescription As String
    ''' <summary>
    ''' Not stored by Write or FieldRead; it travels only through Clone and the merge methods.
    ''' </summary>
    Public StarRating As Integer
    Public ShortDescription As String
    Public LongDescription As String
    Public ASIN As String
    ''' <summary>
    ''' Raw image bytes. Write skips this when CompareCovers matches defaultCoverBytes. The =
    ''' operator compares it by reference, so two arrays with equal content count as different.
    ''' </summary>
    Public Cover() As Byte
    ''' <summary>
    ''' CoverArtURL is stored under the FeedURL field number and toggle. MergeByToggle also runs it
    ''' through CoverToggle.
    ''' </summary>
    Public CoverArtURL, EpisodeURL, Category As String
    Public Keyword As String
    ''' <summary>
    ''' Advisory, Podcast, Gapless and Compilation are single bytes. MergeEquals writes 255 into any
    ''' of them when two records disagree.
    ''' </summary>
    Public Advisory As Byte
    Public Podcast As Byte
    Public Copyright As String
    ''' <summary>
    ''' Each holds an index and a total. -1/-1, set in New and by MergeEquals, means unset. In the
    ''' stream they are two Int16 values.
    ''' </summary>
    Public Tracks, Disks As trackDisk
    Public Grouping As String
    Public EncodingTool As String
    Public EncodedBy As String
    Public Comment As String
    Public Gapless As Byte
    Public Compilation As Byte
    Public SortName, SortArtist, SortAlbumArtist, SortAlbum, SortShow As String
    ''' <summary>
    ''' NameFromFormat uses this as an index into HDStrings for %7; values past the end of that
    ''' array give empty text.
    ''' </summary>
    Public HD As Byte
    Public CNID As Integer = -1
    Public IMDBID As String
    ''' <summary>
    ''' Stored with number, title and whole hours, minutes and seconds. MergeByToggle rewrites it
    ''' from a source record, and MergeEquals always clears it.
    ''' </summary>
    Friend Chapters() As chapterData
    ''' <summary>
    ''' Only Clone touches this here, giving the copy its own array.
    ''' </summary>
    Friend origChapters() As chapterData
    ''' <summary>
    ''' Not written to the stream. MergeNotEmpty takes the source's value only when its data member
    ''' is set.
    ''' </summary>
    Public KodiNFO As MKVLib.coverData
    ''' <summary>
    ''' Written as total seconds (a Double) in movie-library records only. MergeByToggle fills it
    ''' only while it is still zero.
    ''' </summary>
    Friend duration As TimeSpan


    ''' <summary>
    ''' Each toggle marks its field as checked. Write stores a checked field, or every field when
    ''' writeAllFields is set. MergeByToggle leaves checked fields untouched, and CopyChecked takes
    ''' only checked fields from its source. Most toggles are persisted as bits of the bit vector,
    ''' at the same bit numbers in Write and FieldRead.
    ''' </summary>
    Public KindToggle As Boolean
    Public TitleToggle As Boolean
    Public ActorsToggle As Boolean
    Public CastToggle As Boolean
    Public MovieDateToggle As Boolean
    Public RatingToggle As Boolean
    Public GenreToggle As Boolean
    Public ShortDescriptionToggle As Boolean
    Public LongDescriptionToggle As Boolean
    Public CoverToggle As Boolean
    Public DirectorToggle As Boolean
    Public TVShowToggle As Boolean
    Public TVSeasonToggle As Boolean
    Public TVEpisodeIDToggle As Boolean
    Public TVEpisodeToggle As Boolean
    Public TVNetworkToggle As Boolean
    Public TVSeriesDescriptionToggle As Boolean
    Public ProducerToggle As Boolean
    Public ScreenWriterToggle As Boolean
    Public FeedURLToggle As Boolean
    Public EpisodeURLToggle As Boolean
    Public CategoryToggle As Boolean
    Public KeywordToggle As Boolean
    Public AdvisoryToggle As Boolean
    Public PodcastToggle As Boolean
    Public CopyrightToggle As Boolean
    Public StudioToggle As Boolean
    Public TracksToggle As Boolean
    Public DisksToggle As Boolean
    Public GroupingToggle As Boolean
    Public EncodingToolToggle As Boolean
    Public EncodedByToggle As Boolean
    Public CommentToggle As Boolean
    Public GaplessToggle As Boolean
    Public CompilationToggle As Boolean
    Public AlbumToggle As Boolean
    Public AlbumArtistToggle As Boolean
    Public SortNameToggle As Boolean
    Public SortArtistToggle As Boolean
    Public SortAlbumArtistToggle As Boolean
    Public SortAlbumToggle As Boolean
    Public SortShowToggle As Boolean
    Public ChaptersToggle As Boolean
    Public HDToggle As Boolean
    Public CNIDToggle As Boolean
    Public IMDBIDToggle As Boolean
    Public StarRatingToggle As Boolean
    Public KodiNFOToggle As Boolean

    ''' <summary>
    ''' Not tied to any field: Clone copies it and MergeByToggle overwrites it from the source.
    ''' </summary>
    Public toggle As Boolean

    ''' <summary>
    ''' Shared by every FieldWrite overload. Write sets it first from writeAllFields, so a direct
    ''' FieldWrite call uses whatever value the last Write left here.
    ''' </summary>
    Public writeAll As Boolean

    ''' <summary>
    ''' Starts track and disk numbers at -1/-1, the same unset value MergeEquals uses. A record read
    ''' without a Tracks or Disks field therefore keeps them unset.
    ''' </summary>
    Public Sub New()
        Dim emptyTrackDisk As trackDisk
        emptyTrackDisk.index = -1
        emptyTrackDisk.total = -1
        Tracks = emptyTrackDisk
        Disks = emptyTrackDisk
    End Sub

    ''' <summary>
    ''' Compares search term, tag values, chapters and checked state field by field, and returns
    ''' False at the first difference. Filename and the file* fields are not compared. A Nothing
    ''' operand throws NullReferenceException on the first member access.
    ''' </summary>
    Public Shared Operator =(ByVal ap1 As MP4Data, ByVal ap2 As MP4Data) As Boolean

        If ap1.searchTerm <> ap2.searchTerm Then
            Return False
        End If
        If ap1.Title <> ap2.Title Then
            Return False
        End If
        If ap1.Kind <> ap2.Kind Then
            Return False
        End If
        If ap1.Director <> ap2.Director Then
            Return False
        End If
        If ap1.Producer <> ap2.Producer Then
            Return False
        End If
        If ap1.Screenwriter <> ap2.Screenwriter Then
            Return False
        End If
        If ap1.Actors <> ap2.Actors Then
            Return False
        End If
        If ap1.Cast <> ap2.Cast Then
            Return False
        End If
        If ap1.MovieDate <> ap2.MovieDate Then
            Return False
        End If
        If ap1.Rating <> ap2.Rating Then
            Return False
        End If
        If ap1.Genre <> ap2.Genre Then
            Return False
        End If
        If ap1.TVShow <> ap2.TVShow Then
            Return False
        End If
        If ap1.TVSeason <> ap2.TVSeason Then
            Return False
        End If
        If ap1.TVEpisodeID <> ap2.TVEpisodeID Then
            Return False
        End If
        If ap1.TVEpisode <> ap2.TVEpisode Then
            Return False
        End If
        If ap1.TVNetwork <> ap2.TVNetwork Then
            Return False
        End If
        If ap1.TVSeriesDescription <> ap2.TVSeriesDescription Then
            Return False
        End If
        If ap1.StarRating <> ap2.StarRating Then
            Return False
        End If
        If ap1.ShortDescription <> ap2.ShortDescription Then
            Return False
        End If
        If ap1.LongDescription <> ap2.LongDescription Then
            Return False
        End If
        If ap1.ASIN <> ap2.ASIN Then
            Return False
        End If
        ' IsNot tests identity. Two Nothing covers match, and a Clone shares its source's array,
        ' but two separately loaded arrays with equal bytes do not match.
        If ap1.Cover IsNot ap2.Cover Then
            Return False
        End If
        If ap1.CoverArtURL <> ap2.CoverArtURL Then
            Return False
        End If
        If ap1.EpisodeURL <> ap2.EpisodeURL Then
            Return False
        End If
        If ap1.Category <> ap2.Category Then
            Return False
        End If
        If ap1.Keyword <> ap2.Keyword Then
            Return False
        End If
        If ap1.Advisory <> ap2.Advisory Then
            Return False
        End If
        If ap1.Podcast <> ap2.Podcast Then
            Return False
        End If
        If ap1.Copyright <> ap2.Copyright Then
            Return False
        End If
        If ap1.Studio <> ap2.Studio Then
            Return False
        End If
        ' trackDisk values compare on both parts, so 3/10 and 3/12 differ.
        If ap1.Tracks.index <> ap2.Tracks.index OrElse ap1.Tracks.total <> ap2.Tracks.total Then
            Return False
        End If
        If ap1.Disks.index <> ap2.Disks.index OrElse ap1.Disks.total <> ap2.Disks.total Then
            Return False
        End If
        If ap1.Grouping <> ap2.Grouping Then
            Return False
        End If
        If ap1.EncodingTool <> ap2.EncodingTool Then
            Return False
        End If
        If ap1.EncodedBy <> ap2.EncodedBy Then
            Return False
        End If
        If ap1.Comment <> ap2.Comment Then
            Return False
        End If
        If ap1.Gapless <> ap2.Gapless Then
            Return False
        End If
        If ap1.Compilation <> ap2.Compilation Then
            Return False
        End If
        If ap1.albumArtist <> ap2.albumArtist Then
            Return False
        End If
        If ap1.album <> ap2.album Then
            Return False
        End If
        If ap1.SortName <> ap2.SortName Then
            Return False
        End If
        If ap1.SortArtist <> ap2.SortArtist Then
            Return False
        End If
        If ap1.SortAlbumArtist <> ap2.SortAlbumArtist Then
            Return False
        End If
        If ap1.SortAlbum <> ap2.SortAlbum Then
            Return False
        End If
        If ap1.SortShow <> ap2.SortShow Then
            Return False
        End If
        If ap1.HD <> ap2.HD Then
            Return False
        End If
        If ap1.CNID <> ap2.CNID Then
            Return False
        End If
        If ap1.IMDBID <> ap2.IMDBID Then
            Return False
        End If
        ' These two checks reject a Nothing/non-Nothing pair, so the loop below runs only when
        ' both arrays exist.
        If ap1.Chapters Is Nothing AndAlso ap2.Chapters IsNot Nothing Then
            Return False
        End If
        If ap2.Chapters Is Nothing AndAlso ap1.Chapters IsNot Nothing Then
            Return False
        End If
        If ap1.Chapters IsNot Nothing Then
            ' Chapters must match position by position: the same entries in another order compare
            ' unequal.
            If ap1.Chapters.Length <> ap2.Chapters.Length Then
                Return False
            End If
            For x As Integer = 0 To ap1.Chapters.Length - 1
                If ap1.Chapters(x).number <> ap2.Chapters(x).number Then
                    Return False
                End If
                If ap1.Chapters(x).title <> ap2.Chapters(x).title Then
                    Return False
                End If
                If ap1.Chapters(x).duration <> ap2.Chapters(x).duration Then
                    Return False
                End If
            Next
        End If
        ' Toggle flags take part in equality, so records with the same tags but a different
        ' checked set are unequal.
        If ap1.KindToggle <> ap2.KindToggle Then
            Return False
        End If
        If ap1.TitleToggle <> ap2.TitleToggle Then
            Return False
        End If
        If ap1.ActorsToggle <> ap2.ActorsToggle Then
            Return False
        End If
        If ap1.CastToggle <> ap2.CastToggle Then
            Return False
        End If
        If ap1.MovieDateToggle <> ap2.MovieDateToggle Then
            Return False
        End If
        If ap1.RatingToggle <> ap2.RatingToggle Then
            Return False
        End If
        If ap1.GenreToggle <> ap2.GenreToggle Then
            Return False
        End If
        If ap1.ShortDescriptionToggle <> ap2.ShortDescriptionToggle Then
            Return False
        End If
        If ap1.LongDescriptionToggle <> ap2.LongDescriptionToggle Then
            Return False
        End If
        If ap1.CoverToggle <> ap2.CoverToggle Then
            Return False
        End If
        If ap1.DirectorToggle <> ap2.DirectorToggle Then
            Return False
        End If
        If ap1.TVShowToggle <> ap2.TVShowToggle Then
            Return False
        End If
        If ap1.TVSeasonToggle <> ap2.TVSeasonToggle Then
            Return False
        End If
        If ap1.TVEpisodeIDToggle <> ap2.TVEpisodeIDToggle Then
            Return False
        End If
        If ap1.TVEpisodeToggle <> ap2.TVEpisodeToggle Then
            Return False
        End If
        If ap1.TVNetworkToggle <> ap2.TVNetworkToggle Then
            Return False
        End If
        If ap1.ProducerToggle <> ap2.ProducerToggle Then
            Return False
        End If
        If ap1.ScreenWriterToggle <> ap2.ScreenWriterToggle Then
            Return False
        End If
        If ap1.FeedURLToggle <> ap2.FeedURLToggle Then
            Return False
        End If
        If ap1.EpisodeURLToggle <> ap2.EpisodeURLToggle Then
            Return False
        End If
        If ap1.CategoryToggle <> ap2.CategoryToggle Then
            Return False
        End If
        If ap1.KeywordToggle <> ap2.KeywordToggle Then
            Return False
        End If
        If ap1.AdvisoryToggle <> ap2.AdvisoryToggle Then
            Return False
        End If
        If ap1.PodcastToggle <> ap2.PodcastToggle Then
            Return False
        End If
        If ap1.CopyrightToggle <> ap2.CopyrightToggle Then
            Return False
        End If
        If ap1.TracksToggle <> ap2.TracksToggle Then
            Return False
        End If
        If ap1.DisksToggle <> ap2.DisksToggle Then
            Return False
        End If
        If ap1.GroupingToggle <> ap2.GroupingToggle Then
            Return False
        End If
        If ap1.EncodingToolToggle <> ap2.EncodingToolToggle Then
            Return False
        End If
        If ap1.EncodedByToggle <> ap2.EncodedByToggle Then
            Return False
        End If
        If ap1.CommentToggle <> ap2.CommentToggle Then
            Return False
        End If
        If ap1.CompilationToggle <> ap2.CompilationToggle Then
            Return False
        End If
        If ap1.GaplessToggle <> ap2.GaplessToggle Then
            Return False
        End If
        If ap1.CopyrightToggle <> ap2.CopyrightToggle Then
            Return False
        End If
        If ap1.AlbumToggle <> ap2.AlbumToggle Then
            Return False
        End If
        If ap1.AlbumArtistToggle <> ap2.AlbumArtistToggle Then
            Return False
        End If
        If ap1.SortNameToggle <> ap2.SortNameToggle Then
            Return False
        End If
        If ap1.SortArtistToggle <> ap2.SortArtistToggle Then
            Return False
        End If
        If ap1.SortAlbumArtistToggle <> ap2.SortAlbumArtistToggle Then
            Return False
        End If
        If ap1.SortAlbumToggle <> ap2.SortAlbumToggle Then
            Return False
        End If
        If ap1.SortShowToggle <> ap2.SortShowToggle Then
            Return False
        End If
        If ap1.ChaptersToggle <> ap2.ChaptersToggle Then
            Return False
        End If

        Return True
    End Operator

    ''' <summary>
    ''' Defined as the negation of =; VB requires these two operators to be declared together.
    ''' </summary>
    Public Shared Operator <>(ByVal ap1 As MP4Data, ByVal ap2 As MP4Data) As Boolean
        Return Not (ap1 = ap2)
    End Operator

    ''' <summary>
    ''' Consumes fields until FieldRead hits endCode or EndOfFile, then rejects a record with no
    ''' title, just as Write refuses to write one. A truncated stream (EndOfStreamException) or an
    ''' unknown field number ends in the Catch, which logs and returns False. Fields read before the
    ''' failure stay set on this instance.
    ''' </summary>
    Friend Function Read(br As BinaryReader) As Boolean

        Try

            ' FieldRead does all the work, and its return value alone drives this loop.
            Do While FieldRead(br)

            Loop
            ' Title = "" is also True for Nothing under VB string comparison, so a record that
            ' never contained a Title field fails here.
            If Title = "" Then Return False
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String647 & Title & My.Resources.LA_Strings.LA_String8 & ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads one field number and its value as Write and FieldWrite store them. Returns False at
    ''' endCode and at the archive's EndOfFile byte. An unknown field number throws, since its
    ''' width is unknown.
    ''' </summary>
    Friend Function FieldRead(br As BinaryReader) As Boolean
        ' Field order in the stream does not matter: each case overwrites one member, and a
        ' repeated field keeps its last value.
        Dim fn As FieldNumber = br.ReadByte
        Select Case fn
            Case FieldNumber.endCode, FieldNumber.EndOfFile : Return False
            Case FieldNumber.Title : Title = br.ReadString
            Case FieldNumber.Kind : Kind = br.ReadString
            Case FieldNumber.Director : Director = br.ReadString
            Case FieldNumber.Producer : Producer = br.ReadString
            Case FieldNumber.Screenwriter : Screenwriter = br.ReadString
            Case FieldNumber.Actors : Actors = br.ReadString
            Case FieldNumber.Cast : Cast = br.ReadString
            Case FieldNumber.MovieDate : MovieDate = br.ReadString
            Case FieldNumber.Rating : Rating = br.ReadString
            Case FieldNumber.Genre : Genre = br.ReadString
            Case FieldNumber.TVShow : TVShow = br.ReadString
            Case FieldNumber.TVSeason : TVSeason = br.ReadInt32
            Case FieldNumber.TVEpisodeID : TVEpisodeID = br.ReadString
            Case FieldNumber.TVEpisode : TVEpisode = br.ReadInt32
            Case FieldNumber.TVNetwork : TVNetwork = br.ReadString
            Case FieldNumber.ShortDescription : ShortDescription = br.ReadString
            Case FieldNumber.LongDescription : LongDescription = br.ReadString
            Case FieldNumber.HD : HD = br.ReadByte
            Case FieldNumber.CNID : CNID = br.ReadInt32
            Case FieldNumber.TVSeriesDescription : TVSeriesDescription = br.ReadString
            Case FieldNumber.ASIN : ASIN = br.ReadString
            ' The FeedURL field number carries CoverArtURL, matching Write, which stores
            ' CoverArtURL under FeedURL.
            Case FieldNumber.FeedURL : CoverArtURL = br.ReadString
            Case FieldNumber.EpisodeURL : EpisodeURL = br.ReadString
            Case FieldNumber.Category : Category = br.ReadString
            Case FieldNumber.Keyword : Keyword = br.ReadString
            Case FieldNumber.Advisory : Advisory = br.ReadByte
            Case FieldNumber.Podcast : Podcast = br.ReadByte
            Case FieldNumber.Copyright : Copyright = br.ReadString
            ' Reads index, then total, as two Int16 values, mirroring the trackDisk overload of
            ' FieldWrite.
            Case FieldNumber.Tracks : Tracks.index = br.ReadInt16 : Tracks.total = br.ReadInt16
            Case FieldNumber.Disks : Disks.index = br.ReadInt16 : Disks.total = br.ReadInt16
            Case FieldNumber.Grouping : Grouping = br.ReadString
            Case FieldNumber.EncodingTool : EncodingTool = br.ReadString
            Case FieldNumber.EncodedBy : EncodedBy = br.ReadString
            Case FieldNumber.Comment : Comment = br.ReadString
            Case FieldNumber.Gapless : Gapless = br.ReadByte
            Case FieldNumber.Compilation : Compilation = br.ReadByte
            Case FieldNumber.Album : album = br.ReadString
            Case FieldNumber.AlbumArtist : albumArtist = br.ReadString
            Case FieldNumber.SortName : SortName = br.ReadString
            Case FieldNumber.SortArtist : SortArtist = br.ReadString
            Case FieldNumber.SortAlbumArtist : SortAlbumArtist = br.ReadString
            Case FieldNumber.SortAlbum : SortAlbum = br.ReadString
            Case FieldNumber.SortShow : SortShow = br.ReadString
            Case FieldNumber.Chapters
                ' The stored Int32 is the count, so the upper bound is count - 1. A count of 0
                ' gives an empty array rather than Nothing, and a negative count throws.
                ReDim Chapters(br.ReadInt32 - 1)
                For i As Integer = 0 To Chapters.Length - 1
                    Chapters(i).number = br.ReadInt32
                    Chapters(i).title = br.ReadString
                    ' Hours, minutes and seconds, in that order.
                    Chapters(i).duration = New TimeSpan(br.ReadInt32, br.ReadInt32, br.ReadInt32)
                Next
            ' The Int32 length is read first as the argument, then that many bytes are read.
            ' ReadBytes returns fewer bytes if the stream ends early.
            Case FieldNumber.Cover : Cover = br.ReadBytes(br.ReadInt32)
            ' A library record's flag byte is the MLFlag setting of the writer; it has no field here.
            Case FieldNumber.MLFlag : br.ReadByte()
            Case FieldNumber.Filename : Filename = br.ReadString
            ' Stored as total seconds in a Double, so 5400.5 becomes 1:30:00.5.
            Case FieldNumber.Duration : duration = TimeSpan.FromSeconds(br.ReadDouble)
            ' The UInt32 is widened into the Long field, so the value always comes back
            ' non-negative.
            Case FieldNumber.offset : offset = br.ReadUInt32
            Case FieldNumber.Bitvector
                ' Bit positions here must equal the SetBit positions in Write; for example, bit 1
                ' is TitleToggle and bit 2 is KindToggle on both sides. Toggles without a bit keep
                ' the values they had before the read.
                Dim bv As New BitVector(60)
                bv.Read(br)
                KindToggle = bv.GetBit(2) : TitleToggle = bv.GetBit(1) : ActorsToggle = bv.GetBit(6)
                CastToggle = bv.GetBit(7) : MovieDateToggle = bv.GetBit(8) : RatingToggle = bv.GetBit(9)
                GenreToggle = bv.GetBit(10) : ShortDescriptionToggle = bv.GetBit(16)
                LongDescriptionToggle = bv.GetBit(17) : CoverToggle = bv.GetBit(19) : DirectorToggle = bv.GetBit(3)
                TVShowToggle = bv.GetBit(11) : TVSeasonToggle = bv.GetBit(12) : TVEpisodeIDToggle = bv.GetBit(13)
                TVEpisodeToggle = bv.GetBit(14) : TVNetworkToggle = bv.GetBit(15)
                TVSeriesDescriptionToggle = bv.GetBit(56) : ProducerToggle = bv.GetBit(4)
                ScreenWriterToggle = bv.GetBit(5) : FeedURLToggle = bv.GetBit(20) : EpisodeURLToggle = bv.GetBit(21)
                CategoryToggle = bv.GetBit(22) : KeywordToggle = bv.GetBit(23) : CopyrightToggle = bv.GetBit(26)
                TracksToggle = bv.GetBit(27) : DisksToggle = bv.GetBit(28) : GroupingToggle = bv.GetBit(29)
                EncodingToolToggle = bv.GetBit(30) : EncodedByToggle = bv.GetBit(51) : CommentToggle = bv.GetBit(31)
                AlbumToggle = bv.GetBit(49) : AlbumArtistToggle = bv.GetBit(50) : SortNameToggle = bv.GetBit(34)
                SortArtistToggle = bv.GetBit(35) : SortAlbumArtistToggle = bv.GetBit(36)
                SortAlbumToggle = bv.GetBit(37) : SortShowToggle = bv.GetBit(38) : ChaptersToggle = bv.GetBit(39)
                AdvisoryToggle = bv.GetBit(24) : PodcastToggle = bv.GetBit(25) : GaplessToggle = bv.GetBit(32)
                CompilationToggle = bv.GetBit(33) : HDToggle = bv.GetBit(45) : CNIDToggle = bv.GetBit(46)
            Case Else
                Throw New InvalidDataException("Unknown field number " & CInt(fn))
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Writes one record as field-number/value pairs ending with endCode. Only toggled fields are
    ''' written unless writeAllFields is True. movieLib records carry a reduced field set plus file name,
    ''' duration and offset, and no toggle bit vector. Other records end with the bit vector.
    ''' </summary>
    Friend Sub Write(bw As BinaryWriter, writeAllFields As Boolean, Optional movieLib As Boolean = False)

        Dim ms As New MemoryStream
        Dim bv As New BitVector(60)

        ' Stored on the instance because every FieldWrite overload reads writeAll rather than
        ' taking it as a parameter. It must be set before the first FieldWrite call.
        writeAll = writeAllFields

        Try
            ' Nothing at all is written for an untitled record, not even endCode, so the stream
            ' gets no entry for it. Read would reject such a record anyway.
            If Title = "" Then
                LogError(My.Resources.LA_Strings.LA_String648)
                Exit Sub
            End If

            FieldWrite(bw, Title, TitleToggle, FieldNumber.Title)
            FieldWrite(bw, Kind, KindToggle, FieldNumber.Kind)
            FieldWrite(bw, Director, DirectorToggle, FieldNumber.Director)
            FieldWrite(bw, Producer, ProducerToggle, FieldNumber.Producer)
            FieldWrite(bw, Screenwriter, ScreenWriterToggle, FieldNumber.ScreenWriter)
            FieldWrite(bw, Actors, ActorsToggle, FieldNumber.Actors)
            FieldWrite(bw, Cast, CastToggle, FieldNumber.Cast)
            FieldWrite(bw, MovieDate, MovieDateToggle, FieldNumber.MovieDate)
            FieldWrite(bw, Rating, RatingToggle, FieldNumber.Rating)
            FieldWrite(bw, Genre, GenreToggle, FieldNumber.Genre)
            FieldWrite(bw, TVShow, TVShowToggle, FieldNumber.TVShow)
            ' Integer fields are written whenever enabled, even at -1, because the Integer
            ' overload has no empty check.
            FieldWrite(bw, TVSeason, TVSeasonToggle, FieldNumber.TVSeason)
            ' The stored episode value is NameFromFormat("Episode"), which often returns
            ' TVEpisodeID unchanged but can be formatted text. Its Title fallback does not apply
            ' here, since Title is already known to be non-empty.
            FieldWrite(bw, NameFromFormat("Episode"), TVEpisodeIDToggle, FieldNumber.TVEpisodeID)
            FieldWrite(bw, TVEpisode, TVEpisodeToggle, FieldNumber.TVEpisode)
            FieldWrite(bw, TVNetwork, TVNetworkToggle, FieldNumber.TVNetwork)
            FieldWrite(bw, ShortDescription, ShortDescriptionToggle, FieldNumber.ShortDescription)
            FieldWrite(bw, LongDescription, LongDescriptionToggle, FieldNumber.LongDescription)
            FieldWrite(bw, HD, HDToggle, FieldNumber.HD)
            FieldWrite(bw, CNID, CNIDToggle, FieldNumber.CNID)

            ' Movie-library records omit this block, so a reader of such a record keeps its own
            ' values for these fields.
            If movieLib = False Then
                FieldWrite(bw, TVSeriesDescription, TVSeriesDescriptionToggle, FieldNumber.TVSeriesDescription)
                ' ASIN is always enabled, but the String overload still drops it when empty.
                FieldWrite(bw, ASIN, True, FieldNumber.ASIN)
                FieldWrite(bw, CoverArtURL, FeedURLToggle, FieldNumber.FeedURL)
                FieldWrite(bw, EpisodeURL, EpisodeURLToggle, FieldNumber.EpisodeURL)
                FieldWrite(bw, Category, CategoryToggle, FieldNumber.Category)
                FieldWrite(bw, Keyword, KeywordToggle, FieldNumber.Keyword)
                FieldWrite(bw, Advisory, AdvisoryToggle, FieldNumber.Advisory)
                FieldWrite(bw, Podcast, PodcastToggle, FieldNumber.Podcast)
                FieldWrite(bw, Copyright, CopyrightToggle, FieldNumber.Copyright)
                FieldWrite(bw, Tracks, TracksToggle, FieldNumber.Tracks)
                FieldWrite(bw, Disks, DisksToggle, FieldNumber.Disks)
                FieldWrite(bw, Grouping, GroupingToggle, FieldNumber.Grouping)
                FieldWrite(bw, EncodingTool, EncodingToolToggle, FieldNumber.EncodingTool)
                FieldWrite(bw, EncodedBy, EncodedByToggle, FieldNumber.EncodedBy)
                FieldWrite(bw, Comment, CommentToggle, FieldNumber.Comment)
                FieldWrite(bw, Gapless, GaplessToggle, FieldNumber.Gapless)
                FieldWrite(bw, Compilation, CompilationToggle, FieldNumber.Compilation)
                FieldWrite(bw, album, AlbumToggle, FieldNumber.album)
                FieldWrite(bw, albumArtist, AlbumArtistToggle, FieldNumber.albumArtist)
                FieldWrite(bw, SortName, SortNameToggle, FieldNumber.SortName)
                FieldWrite(bw, SortArtist, SortArtistToggle, FieldNumber.SortArtist)
                FieldWrite(bw, SortAlbumArtist, SortAlbumArtistToggle, FieldNumber.SortAlbumArtist)
                FieldWrite(bw, SortAlbum, SortAlbumToggle, FieldNumber.SortAlbum)
                FieldWrite(bw, SortShow, SortShowToggle, FieldNumber.SortShow)
            End If

            ' Chapters are written inline rather than through FieldWrite because each entry has
            ' several values. The layout must match FieldRead's Chapters case exactly.
            If writeAllFields = True OrElse ChaptersToggle = True Then
                If Chapters IsNot Nothing Then
                    bw.Write(FieldNumber.Chapters)
                    bw.Write(Chapters.Length)
                    For Each cd As chapterData In Chapters
                        bw.Write(cd.number)
                        If cd.title IsNot Nothing Then
                            bw.Write(cd.title)
                        Else
                            ' BinaryWriter.Write(String) throws on Nothing, so a missing title is
                            ' stored as the text "blank". FieldRead gets that text back, not
                            ' Nothing.
                            bw.Write("blank")
                        End If
                        ' Only the Hours, Minutes and Seconds components are kept. A 1:02:03.750
                        ' chapter reads back as 1:02:03, and any whole days in the duration are
                        ' dropped.
                        bw.Write(cd.duration.Hours)
                        bw.Write(cd.duration.Minutes)
                        bw.Write(cd.duration.Seconds)
                    Next
                End If
            End If
            ' Same enable rule as FieldWrite, applied by hand because the cover needs a length
            ' prefix.
            If writeAllFields = True OrElse CoverToggle = True Then
                If Cover IsNot Nothing Then
                    ' A cover equal to defaultCoverBytes is never stored, so after a round trip
                    ' such a record has Cover = Nothing.
                    If CompareCovers(Cover, defaultCoverBytes) = False Then
                        bw.Write(FieldNumber.Cover)
                        bw.Write(Cover.Length)
                        bw.Write(Cover, 0, Cover.Length)
                    End If
                End If
            End If
            ' All four values are forced on regardless of writeAll. Filename.Trim throws on a
            ' Nothing Filename, and CUInt throws for an offset outside the UInt32 range. Either
            ' error lands in the Catch after part of the record is already written.
            If movieLib = True Then
                FieldWrite(bw, MLFlag, True, FieldNumber.MLFlag)
                FieldWrite(bw, Filename.Trim, True, FieldNumber.FileName)
                FieldWrite(bw, duration.TotalSeconds, True, FieldNumber.Duration)
                FieldWrite(bw, CUInt(offset), True, FieldNumber.offset)
            Else
                ' The bit numbers below are the storage format, and FieldRead reads the same
                ' positions back. Renumbering one side makes stored records decode into the wrong
                ' toggles.
                bw.Write(FieldNumber.Bitvector)
                bv.SetBit(2, KindToggle)
                bv.SetBit(1, TitleToggle)
                bv.SetBit(6, ActorsToggle)
                bv.SetBit(7, CastToggle)
                bv.SetBit(8, MovieDateToggle)
                bv.SetBit(9, RatingToggle)
                bv.SetBit(10, GenreToggle)
                bv.SetBit(16, ShortDescriptionToggle)
                bv.SetBit(17, LongDescriptionToggle)
                bv.SetBit(19, CoverToggle)
                bv.SetBit(3, DirectorToggle)
                bv.SetBit(11, TVShowToggle)
                bv.SetBit(12, TVSeasonToggle)
                bv.SetBit(13, TVEpisodeIDToggle)
                bv.SetBit(14, TVEpisodeToggle)
                bv.SetBit(15, TVNetworkToggle)
                bv.SetBit(56, TVSeriesDescriptionToggle)
                bv.SetBit(4, ProducerToggle)
                bv.SetBit(5, ScreenWriterToggle)
                bv.SetBit(20, FeedURLToggle)
                bv.SetBit(21, EpisodeURLToggle)
                bv.SetBit(22, CategoryToggle)
                bv.SetBit(23, KeywordToggle)
                bv.SetBit(26, CopyrightToggle)
                bv.SetBit(27, TracksToggle)
                bv.SetBit(28, DisksToggle)
                bv.SetBit(29, GroupingToggle)
                bv.SetBit(30, EncodingToolToggle)
                bv.SetBit(51, EncodedByToggle)
                bv.SetBit(31, CommentToggle)
                bv.SetBit(49, AlbumToggle)
                bv.SetBit(50, AlbumArtistToggle)
                bv.SetBit(34, SortNameToggle)
                bv.SetBit(35, SortArtistToggle)
                bv.SetBit(36, SortAlbumArtistToggle)
                bv.SetBit(37, SortAlbumToggle)
                bv.SetBit(38, SortShowToggle)
                bv.SetBit(39, ChaptersToggle)
                bv.SetBit(24, AdvisoryToggle)
                bv.SetBit(25, PodcastToggle)
                bv.SetBit(32, GaplessToggle)
                bv.SetBit(33, CompilationToggle)
                bv.SetBit(45, HDToggle)
                bv.SetBit(46, CNIDToggle)
                bv.Write(bw)
            End If

            ' endCode ends Read's loop for this record. It is reached only if nothing above threw.
            bw.Write(FieldNumber.endCode)

        Catch ex As Exception
            ' A failure leaves a partly written record without endCode in the stream; the error is
            ' only logged.
            LogError(My.Resources.LA_Strings.LA_String649 & Title & My.Resources.LA_Strings.LA_String8 & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' String overload: besides the toggle test, an empty or Nothing string writes nothing, so Read
    ''' leaves that member at its previous value.
    ''' </summary>
    Friend Sub FieldWrite(bw As BinaryWriter, s As String, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            If s <> "" Then
                bw.Write(fn)
                bw.Write(s)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The numeric overloads have no empty test. When enabled they always write the field number
    ''' followed by the value at its fixed width: 4 bytes for Integer and UInteger, 8 for Double, 1
    ''' for Byte and Boolean.
    ''' </summary>
    Friend Sub FieldWrite(bw As BinaryWriter, i As Integer, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(i)
        End If
    End Sub

    Friend Sub FieldWrite(bw As BinaryWriter, i As UInteger, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(i)
        End If
    End Sub

    Friend Sub FieldWrite(bw As BinaryWriter, d As Double, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(d)
        End If
    End Sub

    Friend Sub FieldWrite(bw As BinaryWriter, b As Byte, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(b)
        End If
    End Sub

    Friend Sub FieldWrite(bw As BinaryWriter, b As Boolean, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(b)
        End If
    End Sub

    ''' <summary>
    ''' Writes index, then total. FieldRead reads them back as two Int16 values.
    ''' </summary>
    Friend Sub FieldWrite(bw As BinaryWriter, dt As trackDisk, toggle As Boolean, fn As FieldNumber)
        If writeAll = True OrElse toggle = True Then
            bw.Write(fn)
            bw.Write(dt.index)
            bw.Write(dt.total)
        End If
    End Sub

    ''' <summary>
    ''' Builds a lower-cased lookup key. TV shows use trimmed title, season and episode; movies use
    ''' trimmed title and MovieDate; other kinds use only the trimmed title. For example, Kind "TV
    ''' Show", Title " Lost ", season 1 and episode 3 give "lost", separator, "1", separator, "3".
    ''' Returns Nothing when Kind or Title is empty, and dataRow passes that straight into its last
    ''' column.
    ''' </summary>
    Private Function GetArchiveKey() As String

        ' The separator keeps numbers from running together, so season 1 episode 12 and season 11
        ' episode 2 give different keys.
        Dim sep As String = ChrW(12)

        If Kind = "" OrElse Title = "" Then Return Nothing

        Dim key As String

        ' Kind matching is case-insensitive under Option Compare Text, so "tv show" takes this
        ' branch too.
        If Kind = "TV Show" Then
            key = Title.Trim & sep & TVSeason & sep & TVEpisode
        ElseIf Kind = "Movie" Then
            key = Title.Trim & sep & MovieDate
        Else
            key = Title.Trim
        End If


        Return key.ToLower
    End Function

    ''' <summary>
    ''' Returns the ASIN as display text; with ASIN Nothing, the call throws NullReferenceException.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ASIN.ToString
    End Function

    ''' <summary>
    ''' Builds one row of 16 display strings in a fixed order ending with the archive key. The order
    ''' is the only contract, so inserting a value shifts every later column.
    ''' </summary>
    Friend Function dataRow() As String()
        Dim tvs As String
        Dim tve As String

        ' Season -1 (unset) shows as blank; any other value, including 0, shows as its digits.
        If TVSeason = -1 Then
            tvs = ""
        Else
            tvs = TVSeason
        End If

        ' For episodes only 0 is blanked, unlike season, where -1 is.
        If TVEpisode = 0 Then
            tve = ""
        Else
            tve = TVEpisode
        End If


        Return {Title, Actors, MovieDate, Rating, Genre, ShortDescription, LongDescription, Director, Producer, Screenwriter, TVShow,
            tvs, TVEpisodeID, tve, TVNetwork, GetArchiveKey}

    End Function

    ''' <summary>
    ''' Copies every field into a new record. Chapter arrays get new arrays via Array.Clone, so
    ''' resizing or replacing entries in the copy leaves the source alone. Cover and iTunesCoverArt
    ''' keep the same array references, which keeps the = operator's cover test true between source
    ''' and copy. With copyFileData False, the file* fields stay Nothing.
    ''' </summary>
    Public Function Clone(Optional _
                          copyFileData As Boolean = True) As MP4Data
        Dim result As New MP4Data

        If copyFileData Then
            result.fileTitle = fileTitle
            result.fileDirector = fileDirector
            result.fileProducer = fileProducer
            result.fileScreenwriter = fileScreenwriter
            result.fileCast = fileCast
            result.fileStudio = fileStudio
        End If


        result.TVSeriesDebut = TVSeriesDebut
        result.IDisTMDB = IDisTMDB
        result.AiredData = AiredData
        result.iTunesCoverArtURL = iTunesCoverArtURL
        result.iTunesCoverArt = iTunesCoverArt
        result.searchTerm = searchTerm
        result.lock = lock
        result.toggle = toggle
        result.Filename = Filename
        result.NewFilename = NewFilename
        result.Kind = Kind
        result.Title = Title
        result.Director = Director
        result.Producer = Producer
        result.Screenwriter = Screenwriter
        result.Cast = Cast
        result.Actors = Actors
        result.MovieDate = MovieDate
        result.Rating = Rating
        result.Genre = Genre
        result.TVShow = TVShow
        result.TVSeason = TVSeason
        result.TVEpisodeID = TVEpisodeID
        result.TVEpisode = TVEpisode
        result.TVNetwork = TVNetwork
        result.TVSeriesDescription = TVSeriesDescription
        result.StarRating = StarRating
        result.ShortDescription = ShortDescription
        result.LongDescription = LongDescription
        result.Cover = Cover
        result.ASIN = ASIN
        result.CoverArtURL = CoverArtURL
        result.EpisodeURL = EpisodeURL
        result.Category = Category
        result.KodiNFO = KodiNFO
        result.Keyword = Keyword
        result.Advisory = Advisory
        result.Podcast = Podcast
        result.Copyright = Copyright
        result.Studio = Studio
        result.Tracks = Tracks
        result.Disks = Disks
        result.Grouping = Grouping
        result.EncodingTool = EncodingTool
        result.EncodedBy = EncodedBy
        result.Comment = Comment
        result.Gapless = Gapless
        result.Compilation = Compilation
        result.album = album
        result.albumArtist = albumArtist
        result.SortName = SortName
        result.SortArtist = SortArtist
        result.SortAlbumArtist = SortAlbumArtist
        result.SortAlbum = SortAlbum
        result.SortShow = SortShow
        result.HD = HD
        result.CNID = CNID
        result.IMDBID = IMDBID
        ' A Nothing chapter list stays Nothing in the copy rather than becoming an empty array.
        If Chapters IsNot Nothing Then
            result.Chapters = DirectCast(Chapters.Clone, chapterData())
        End If
        If origChapters IsNot Nothing Then
            result.origChapters = DirectCast(origChapters.Clone, chapterData())
        End If


        result.KindToggle = KindToggle
        result.TitleToggle = TitleToggle
        result.ActorsToggle = ActorsToggle
        result.CastToggle = CastToggle
        result.MovieDateToggle = MovieDateToggle
        result.RatingToggle = RatingToggle
        result.GenreToggle = GenreToggle
        result.ShortDescriptionToggle = ShortDescriptionToggle
        result.LongDescriptionToggle = LongDescriptionToggle
        result.HDToggle = HDToggle
        result.CNIDToggle = CNIDToggle
        result.IMDBIDToggle = IMDBIDToggle
        result.CoverToggle = CoverToggle
        result.DirectorToggle = DirectorToggle
        result.TVShowToggle = TVShowToggle
        result.TVSeasonToggle = TVSeasonToggle
        result.TVEpisodeIDToggle = TVEpisodeIDToggle
        result.TVEpisodeToggle = TVEpisodeToggle
        result.TVNetworkToggle = TVNetworkToggle
        result.TVSeriesDescriptionToggle = TVSeriesDescriptionToggle
        result.ProducerToggle = ProducerToggle
        result.ScreenWriterToggle = ScreenWriterToggle
        result.FeedURLToggle = FeedURLToggle
        result.EpisodeURLToggle = EpisodeURLToggle
        result.CategoryToggle = CategoryToggle
        result.KodiNFOToggle = KodiNFOToggle
        result.KeywordToggle = KeywordToggle
        result.CopyrightToggle = CopyrightToggle
        result.TracksToggle = TracksToggle
        result.DisksToggle = DisksToggle
        result.StudioToggle = StudioToggle
        result.GroupingToggle = GroupingToggle
        result.EncodingToolToggle = EncodingToolToggle
        result.EncodedByToggle = EncodedByToggle
        result.CommentToggle = CommentToggle
        result.AlbumToggle = AlbumToggle
        result.AlbumArtistToggle = AlbumArtistToggle
        result.SortNameToggle = SortNameToggle
        result.SortArtistToggle = SortArtistToggle
        result.SortAlbumArtistToggle = SortAlbumArtistToggle
        result.SortAlbumToggle = SortAlbumToggle
        result.SortShowToggle = SortShowToggle
        result.ChaptersToggle = ChaptersToggle
        result.AdvisoryToggle = AdvisoryToggle
        result.PodcastToggle = PodcastToggle
        result.GaplessToggle = GaplessToggle
        result.CompilationToggle = CompilationToggle
        result.Filename = Filename
        result.duration = duration


        Return result
    End Function

    ''' <summary>
    ''' Leaves a checked field alone. Otherwise it overwrites dest with src even when src is empty,
    ''' so an empty source clears an unchecked value. The toggle turns on only with setChecked and a
    ''' non-empty src: merging "Alien" with setChecked checks the field, while merging "" does not.
    ''' </summary>
    Private Sub SetStringField(setChecked As Boolean, ByRef toggle As Boolean, src As String, ByRef dest As String)

        If toggle Then Exit Sub
        dest = src
        If setChecked AndAlso src <> "" Then toggle = True
    End Sub

    ''' <summary>
    ''' Same as SetStringField for Integer fields, where only 0 counts as empty.
    ''' </summary>
    Private Sub SetIntegerField(setChecked As Boolean, ByRef toggle As Boolean, src As Integer, ByRef dest As Integer)

        If toggle Then Exit Sub
        dest = src
        If setChecked AndAlso src <> 0 Then toggle = True
    End Sub

    ''' <summary>
    ''' Pulls every unchecked field from srcMpd, so checked fields act as locks. With setChecked,
    ''' each field that received a non-empty value becomes checked too. Cover and chapters follow
    ''' special rules below.
    ''' </summary>
    Friend Sub MergeByToggle(srcMpd As MP4Data, Optional setChecked As Boolean = False)

        toggle = srcMpd.toggle
        ' A Nothing source Kind is skipped, so an unknown kind never clears a known one; an empty
        ' string still overwrites.
        If srcMpd.Kind IsNot Nothing Then
            SetStringField(setChecked, KindToggle, srcMpd.Kind, Kind)
        End If
        SetStringField(setChecked, TitleToggle, srcMpd.Title, Title)
        SetStringField(setChecked, DirectorToggle, srcMpd.Director, Director)
        SetStringField(setChecked, ProducerToggle, srcMpd.Producer, Producer)
        SetStringField(setChecked, ScreenWriterToggle, srcMpd.Screenwriter, Screenwriter)
        SetStringField(setChecked, CastToggle, srcMpd.Cast, Cast)
        SetStringField(setChecked, ActorsToggle, srcMpd.Actors, Actors)
        SetStringField(setChecked, MovieDateToggle, srcMpd.MovieDate, MovieDate)
        SetStringField(setChecked, RatingToggle, srcMpd.Rating, Rating)
        SetStringField(setChecked, GenreToggle, srcMpd.Genre, Genre)
        SetStringField(setChecked, TVShowToggle, srcMpd.TVShow, TVShow)
        SetIntegerField(setChecked, TVSeasonToggle, srcMpd.TVSeason, TVSeason)
        SetStringField(setChecked, TVEpisodeIDToggle, srcMpd.TVEpisodeID, TVEpisodeID)
        SetIntegerField(setChecked, TVEpisodeToggle, srcMpd.TVEpisode, TVEpisode)
        SetIntegerField(setChecked, StarRatingToggle, srcMpd.StarRating, StarRating)
        SetStringField(setChecked, TVNetworkToggle, srcMpd.TVNetwork, TVNetwork)
        SetStringField(setChecked, TVSeriesDescriptionToggle, srcMpd.TVSeriesDescription, TVSeriesDescription)
        SetStringField(setChecked, ShortDescriptionToggle, srcMpd.ShortDescription, ShortDescription)
        SetStringField(setChecked, LongDescriptionToggle, srcMpd.LongDescription, LongDescription)
        ' Captured before the next line, which passes CoverToggle ByRef and turns it on when
        ' setChecked is set and the source has a cover URL.
        Dim coverWasToggled As Boolean = CoverToggle
        SetStringField(setChecked, CoverToggle, srcMpd.CoverArtURL, CoverArtURL)
        SetStringField(setChecked, HDToggle, CStr(srcMpd.HD), CStr(HD))
        ' CNID uses -1 as empty, so it is handled inline rather than by SetIntegerField, whose
        ' empty value is 0.
        If Not CNIDToggle Then
            CNID = srcMpd.CNID
            If setChecked AndAlso srcMpd.CNID <> -1 Then CNIDToggle = True
        End If
        If Not IMDBIDToggle Then
            IMDBID = srcMpd.IMDBID
            If setChecked AndAlso srcMpd.IMDBID <> "" Then IMDBIDToggle = True
        End If
        ' With no cover and no URL in the source, the default cover is installed. A non-default
        ' source cover is taken over. The default cover never turns the toggle on. The URL above may
        ' have turned it on already; only a toggle set before the merge keeps the cover.
        If Not coverWasToggled Then
            Dim defaultCover As Boolean
            If srcMpd.Cover IsNot Nothing Then defaultCover = CompareCovers(srcMpd.Cover, defaultCoverBytes)
            If srcMpd.Cover Is Nothing AndAlso srcMpd.CoverArtURL = "" Then
                Cover = defaultCoverBytes
                defaultCover = True
            ElseIf srcMpd.Cover IsNot Nothing AndAlso defaultCover = False Then
                Cover = srcMpd.Cover
            ElseIf srcMpd.CoverArtURL <> "" Then
                srcMpd.CoverArtURL = CoverArtURL
            End If
            If setChecked AndAlso Cover IsNot Nothing AndAlso defaultCover = False Then CoverToggle = True
        End If
        If Not KodiNFOToggle Then
            KodiNFO = srcMpd.KodiNFO
        End If

        ' These four come from the source with no toggle test, so a merge always replaces them.
        ASIN = srcMpd.ASIN
        TVSeriesDebut = srcMpd.TVSeriesDebut
        IDisTMDB = srcMpd.IDisTMDB
        AiredData = srcMpd.AiredData

        ' CoverArtURL is merged again here under FeedURLToggle, the toggle Write uses for this
        ' value.
        SetStringField(setChecked, FeedURLToggle, srcMpd.CoverArtURL, CoverArtURL)
        SetStringField(setChecked, EpisodeURLToggle, srcMpd.EpisodeURL, EpisodeURL)
        SetStringField(setChecked, CategoryToggle, srcMpd.Category, Category)
        SetStringField(setChecked, KeywordToggle, srcMpd.Keyword, Keyword)
        SetStringField(setChecked, AdvisoryToggle, CStr(srcMpd.Advisory), CStr(Advisory))
        SetStringField(setChecked, PodcastToggle, CStr(srcMpd.Podcast), CStr(Podcast))
        SetStringField(setChecked, CopyrightToggle, srcMpd.Copyright, Copyright)
        SetStringField(setChecked, AlbumToggle, srcMpd.album, album)
        SetStringField(setChecked, AlbumArtistToggle, srcMpd.albumArtist, albumArtist)
        SetStringField(setChecked, StudioToggle, srcMpd.Studio, Studio)
        ' Tracks and disks count as set only when both index and total differ from -1. A source
        ' with 3/-1 is copied but does not become checked.
        If Not TracksToggle Then
            Tracks = srcMpd.Tracks
            If setChecked AndAlso srcMpd.Tracks.index <> -1 AndAlso srcMpd.Tracks.total <> -1 Then TracksToggle = True
        End If
        If Not DisksToggle Then
            Disks = srcMpd.Disks
            If setChecked AndAlso srcMpd.Disks.index <> -1 AndAlso srcMpd.Disks.total <> -1 Then DisksToggle = True
        End If
        SetStringField(setChecked, GroupingToggle, srcMpd.Grouping, Grouping)
        SetStringField(setChecked, EncodingToolToggle, srcMpd.EncodingTool, EncodingTool)
        SetStringField(setChecked, EncodedByToggle, srcMpd.EncodedBy, EncodedBy)
        SetStringField(setChecked, CommentToggle, srcMpd.Comment, Comment)
        SetStringField(setChecked, GaplessToggle, CStr(srcMpd.Gapless), CStr(Gapless))
        SetStringField(setChecked, CompilationToggle, CStr(srcMpd.Compilation), CStr(Compilation))
        SetStringField(setChecked, SortNameToggle, srcMpd.SortName, SortName)
        SetStringField(setChecked, SortArtistToggle, srcMpd.SortArtist, SortArtist)
        SetStringField(setChecked, SortAlbumArtistToggle, srcMpd.SortAlbumArtist, SortAlbumArtist)
        SetStringField(setChecked, SortAlbumToggle, srcMpd.SortAlbum, SortAlbum)
        SetStringField(setChecked, SortShowToggle, srcMpd.SortShow, SortShow)
        ' Only a zero duration is filled from the source; a known duration is never replaced.
        If duration = TimeSpan.Zero Then
            duration = srcMpd.duration
        End If


        If Not ChaptersToggle Then
            ' Chapters are merged only when exactly one queue row is selected. With several rows
            ' selected, the chapter list is left as it was.
            If MainForm.lvQueue.SelectedItems.Count = 1 Then
                If srcMpd.Chapters IsNot Nothing AndAlso Chapters IsNot Nothing Then
                    Dim x As Integer
                    Dim zeroDurationChaps As Boolean
                    ' After this loop, x equals Chapters.Length only if every existing chapter has
                    ' zero duration; an early Exit For leaves x smaller. So zeroDurationChaps ends
                    ' True when some chapter already has a real duration: {0,0,0} gives False,
                    ' while {0,5:00,0} gives True. An empty array leaves it False.
                    For x = 0 To Chapters.Length - 1
                        If Chapters(x).duration <> zeroDuration Then
                            Exit For
                        End If
                    Next
                    If x <> Chapters.Length Then zeroDurationChaps = True
                    If srcMpd.Chapters.Length <> Chapters.Length Then
                        ' During auto-tagging, a length mismatch is left as is and no chapter
                        ' changes; otherwise the user is asked first.
                        If inAutoTag = False Then
                            Dim mb = MyMsgBox(My.Resources.LA_Strings.LA_String651 & Chapters.Length & My.Resources.LA_Strings.LA_String625 & srcMpd.Chapters.Length & My.Resources.LA_Strings.LA_String626, MsgBoxStyle.YesNo, "")
                            If mb = Windows.Forms.DialogResult.Yes Then
                                ' Both branches leave Chapters holding the source's entries at the
                                ' source's length. Growing resizes before copying; shrinking
                                ' copies into the larger array first, then trims.
                                If srcMpd.Chapters.Length > Chapters.Length Then
                                    Array.Resize(Chapters, srcMpd.Chapters.Length)
                                    For x = 0 To Chapters.Length - 1
                                        Chapters(x).number = srcMpd.Chapters(x).number
                                        Chapters(x).title = srcMpd.Chapters(x).title
                                        Chapters(x).duration = srcMpd.Chapters(x).duration
                                    Next
                                Else
                                    For x = 0 To srcMpd.Chapters.Length - 1
                                        Chapters(x).number = srcMpd.Chapters(x).number
                                        Chapters(x).title = srcMpd.Chapters(x).title
                                        Chapters(x).duration = srcMpd.Chapters(x).duration
                                    Next
                                    Array.Resize(Chapters, srcMpd.Chapters.Length)
                                End If
                            End If
                        End If
                    Else
                        ' Same count: titles always come from the source, durations only when
                        ' every existing chapter had zero duration. Chapter numbers are kept.
                        For x = 0 To srcMpd.Chapters.Length - 1
                            Chapters(x).title = srcMpd.Chapters(x).title
                            If zeroDurationChaps = False Then
                                Chapters(x).duration = srcMpd.Chapters(x).duration
                            End If
                        Next
                    End If
                    ' Set whenever both lists exist and setChecked is True, even if the user
                    ' declined the resize or auto-tagging skipped it.
                    If setChecked Then ChaptersToggle = True
                ElseIf srcMpd.Chapters IsNot Nothing Then
                    ' With no local list, the source's array itself is taken rather than a copy,
                    ' so edits through either record show in both. The toggle is not turned on
                    ' here.
                    Chapters = srcMpd.Chapters
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Copies only the fields checked in srcMpd and checks them here too; unchecked source fields
    ''' leave this record untouched. ASIN is copied regardless of any toggle.
    ''' </summary>
    Friend Sub CopyChecked(srcMpd As MP4Data)

        If srcMpd.KindToggle Then Kind = srcMpd.Kind : KindToggle = True
        If srcMpd.TitleToggle Then Title = srcMpd.Title : TitleToggle = True
        If srcMpd.DirectorToggle Then Director = srcMpd.Director : DirectorToggle = True
        If srcMpd.ProducerToggle Then Producer = srcMpd.Producer : ProducerToggle = True
        If srcMpd.ScreenWriterToggle Then Screenwriter = srcMpd.Screenwriter : ScreenWriterToggle = True
        If srcMpd.CastToggle Then Cast = srcMpd.Cast : CastToggle = True
        If srcMpd.ActorsToggle Then
            Actors = srcMpd.Actors : ActorsToggle = True
            ' Runs after the Cast line above, so with forceArtistsActors set the source's Actors
            ' win over a checked source Cast.
            If forceArtistsActors = True Then
                Cast = srcMpd.Actors
                CastToggle = True
            End If
        End If
        If srcMpd.MovieDateToggle Then MovieDate = srcMpd.MovieDate : MovieDateToggle = True
        If srcMpd.RatingToggle Then Rating = srcMpd.Rating : RatingToggle = True
        If srcMpd.GenreToggle Then Genre = srcMpd.Genre : GenreToggle = True
        If srcMpd.TVShowToggle Then TVShow = srcMpd.TVShow : TVShowToggle = True
        If srcMpd.TVSeasonToggle Then TVSeason = srcMpd.TVSeason : TVSeasonToggle = True
        If srcMpd.TVEpisodeIDToggle Then TVEpisodeID = srcMpd.TVEpisodeID : TVEpisodeIDToggle = True
        If srcMpd.TVEpisodeToggle Then TVEpisode = srcMpd.TVEpisode : TVEpisodeToggle = True
        If srcMpd.TVNetworkToggle Then TVNetwork = srcMpd.TVNetwork : TVNetworkToggle = True
        If srcMpd.TVSeriesDescriptionToggle Then TVSeriesDescription = srcMpd.TVSeriesDescription : TVSeriesDescriptionToggle = True
        If srcMpd.StarRatingToggle Then StarRating = srcMpd.StarRating : StarRatingToggle = True
        If srcMpd.ShortDescriptionToggle Then ShortDescription = srcMpd.ShortDescription : ShortDescriptionToggle = True
        If srcMpd.LongDescriptionToggle Then LongDescription = srcMpd.LongDescription : LongDescriptionToggle = True
        If srcMpd.HDToggle Then HD = srcMpd.HD : HDToggle = True
        If srcMpd.CNIDToggle Then CNID = srcMpd.CNID : CNIDToggle = True
        If srcMpd.IMDBIDToggle Then IMDBID = srcMpd.IMDBID : IMDBIDToggle = True
        If srcMpd.CoverToggle Then Cover = srcMpd.Cover : CoverToggle = True
        ASIN = srcMpd.ASIN
        If srcMpd.FeedURLToggle Then CoverArtURL = srcMpd.CoverArtURL : FeedURLToggle = True
        If srcMpd.EpisodeURLToggle Then EpisodeURL = srcMpd.EpisodeURL : EpisodeURLToggle = True
        If srcMpd.CategoryToggle Then Category = srcMpd.Category : CategoryToggle = True
        If srcMpd.KodiNFOToggle Then KodiNFO = srcMpd.KodiNFO : KodiNFOToggle = True
        If srcMpd.KeywordToggle Then Keyword = srcMpd.Keyword : KeywordToggle = True
        If srcMpd.AdvisoryToggle Then Advisory = srcMpd.Advisory : AdvisoryToggle = True
        If srcMpd.PodcastToggle Then Podcast = srcMpd.Podcast : PodcastToggle = True
        If srcMpd.CopyrightToggle Then Copyright = srcMpd.Copyright : CopyrightToggle = True
        If srcMpd.StudioToggle Then Studio = srcMpd.Studio : StudioToggle = True
        If srcMpd.TracksToggle Then Tracks = srcMpd.Tracks : TracksToggle = True
        If srcMpd.DisksToggle Then Disks = srcMpd.Disks : DisksToggle = True
        If srcMpd.GroupingToggle Then Grouping = srcMpd.Grouping : GroupingToggle = True
        If srcMpd.EncodingToolToggle Then EncodingTool = srcMpd.EncodingTool : EncodingToolToggle = True
        If srcMpd.EncodedByToggle Then EncodedBy = srcMpd.EncodedBy : EncodedByToggle = True
        If srcMpd.CommentToggle Then Comment = srcMpd.Comment : CommentToggle = True
        If srcMpd.GaplessToggle Then Gapless = srcMpd.Gapless : GaplessToggle = True
        If srcMpd.CompilationToggle Then Compilation = srcMpd.Compilation : CompilationToggle = True
        ' Album and album artist values are copied without turning their toggles on. Write stores
        ' them only when those toggles are already on here or writeAllFields is True.
        If srcMpd.AlbumArtistToggle Then
            albumArtist = srcMpd.albumArtist
        End If
        If srcMpd.AlbumToggle Then
            album = srcMpd.album
        End If
        If srcMpd.SortNameToggle Then SortName = srcMpd.SortName : SortNameToggle = True
        If srcMpd.SortArtistToggle Then SortArtist = srcMpd.SortArtist : SortArtistToggle = True
        If srcMpd.SortAlbumArtistToggle Then SortAlbumArtist = srcMpd.SortAlbumArtist : SortAlbumArtistToggle = True
        If srcMpd.SortAlbumToggle Then SortAlbum = srcMpd.SortAlbum : SortAlbumToggle = True
        If srcMpd.SortShowToggle Then SortShow = srcMpd.SortShow : SortShowToggle = True

    End Sub


    ''' <summary>
    ''' Reduces this record to the values it shares with srcMpd. Each differing field is reset to
    ''' its unset value (Nothing, -1, 0, 255 or -1/-1), and equal fields stay. Applied with one
    ''' record after another, what remains is common to all of them. A toggle stays on only if it is
    ''' on in both records.
    ''' </summary>
    Friend Sub MergeEquals(srcMpd As MP4Data)
        Dim trackDisk0 As New trackDisk With {.index = -1, .total = -1}

        ' For TV shows with titles on both sides, the search term becomes the show name parsed
        ' from this record's Filename if srcMpd's Filename parses to the same name, and empty text
        ' otherwise.
        If Kind = "TV Show" AndAlso Title <> "" AndAlso srcMpd.Title <> "" Then
            Dim ts = ParseTVShowName(Filename, True)
            If ts = ParseTVShowName(srcMpd.Filename, True) Then searchTerm = ts Else searchTerm = ""

        End If

        ' String tests use VB comparison, so "alien" versus "Alien", or Nothing versus "", count
        ' as equal and are kept.
        If Kind <> srcMpd.Kind Then Kind = Nothing
        If Title <> srcMpd.Title Then Title = Nothing
        If Director <> srcMpd.Director Then Director = Nothing
        If Producer <> srcMpd.Producer Then Producer = Nothing
        If Screenwriter <> srcMpd.Screenwriter Then Screenwriter = Nothing
        If Cast <> srcMpd.Cast Then Cast = Nothing
        If Actors <> srcMpd.Actors Then Actors = Nothing
        If MovieDate <> srcMpd.MovieDate Then MovieDate = Nothing
        If Rating <> srcMpd.Rating Then Rating = Nothing
        If Genre <> srcMpd.Genre Then Genre = Nothing

        ' Flags that differ fall back to False, and the debut date to the default Date.
        If IDisTMDB <> srcMpd.IDisTMDB Then IDisTMDB = False
        If AiredData <> srcMpd.AiredData Then AiredData = False
        If TVSeriesDebut <> srcMpd.TVSeriesDebut Then TVSeriesDebut = Nothing
        If iTunesCoverArtURL <> srcMpd.iTunesCoverArtURL Then iTunesCoverArtURL = Nothing
        If iTunesCoverArt IsNot srcMpd.iTunesCoverArt Then iTunesCoverArt = Nothing
        If TVShow <> srcMpd.TVShow Then TVShow = Nothing
        If TVSeason <> srcMpd.TVSeason Then TVSeason = -1
        If TVEpisodeID <> srcMpd.TVEpisodeID Then TVEpisodeID = Nothing
        If StarRating <> srcMpd.StarRating Then StarRating = 0
        If TVEpisode <> srcMpd.TVEpisode Then TVEpisode = -1
        If TVNetwork <> srcMpd.TVNetwork Then TVNetwork = Nothing
        If TVSeriesDescription <> srcMpd.TVSeriesDescription Then TVSeriesDescription = Nothing
        If ShortDescription <> srcMpd.ShortDescription Then ShortDescription = Nothing
        If LongDescription <> srcMpd.LongDescription Then LongDescription = Nothing
        If HD <> srcMpd.HD Then HD = Nothing
        If CNID <> srcMpd.CNID Then CNID = 0
        If IMDBID <> srcMpd.IMDBID Then IMDBID = Nothing
        ' Covers are compared here with CompareCovers, not by reference as in the = operator.
        If Not CompareCovers(Cover, srcMpd.Cover) Then Cover = Nothing
        If CoverArtURL <> srcMpd.CoverArtURL Then CoverArtURL = Nothing
        If EpisodeURL <> srcMpd.EpisodeURL Then EpisodeURL = Nothing
        If Category <> srcMpd.Category Then Category = Nothing
        If Keyword <> srcMpd.Keyword Then Keyword = Nothing
        If Advisory <> srcMpd.Advisory Then Advisory = 255
        If Podcast <> srcMpd.Podcast Then Podcast = 255
        If Copyright <> srcMpd.Copyright Then Copyright = Nothing
        If Studio <> srcMpd.Studio Then Studio = Nothing
        ' trackDisk0 is the same -1/-1 unset value that New assigns.
        If Tracks.index <> srcMpd.Tracks.index OrElse Tracks.total <> srcMpd.Tracks.total Then Tracks = trackDisk0
        If Disks.index <> srcMpd.Disks.index OrElse Disks.total <> srcMpd.Disks.total Then Disks = trackDisk0
        If Grouping <> srcMpd.Grouping Then Grouping = Nothing
        If EncodingTool <> srcMpd.EncodingTool Then EncodingTool = Nothing
        If EncodedBy <> srcMpd.EncodedBy Then EncodedBy = Nothing
        If Comment <> srcMpd.Comment Then Comment = Nothing
        If Gapless <> srcMpd.Gapless Then Gapless = 255
        If Compilation <> srcMpd.Compilation Then Compilation = 255
        If album <> srcMpd.album Then album = Nothing
        If albumArtist <> srcMpd.albumArtist Then albumArtist = Nothing
        If SortName <> srcMpd.SortName Then SortName = Nothing
        If SortArtist <> srcMpd.SortArtist Then SortArtist = Nothing
        If SortAlbumArtist <> srcMpd.SortAlbumArtist Then SortAlbumArtist = Nothing
        If SortAlbum <> srcMpd.SortAlbum Then SortAlbum = Nothing
        If SortShow <> srcMpd.SortShow Then SortShow = Nothing

        ' Chapters never survive this merge, and ChaptersToggle is cleared at the end to match.
        Chapters = Nothing
        If KindToggle <> srcMpd.KindToggle Then KindToggle = False
        If TitleToggle <> srcMpd.TitleToggle Then TitleToggle = False
        If ActorsToggle <> srcMpd.ActorsToggle Then ActorsToggle = False
        If CastToggle <> srcMpd.CastToggle Then CastToggle = False
        If MovieDateToggle <> srcMpd.MovieDateToggle Then MovieDateToggle = False
        If RatingToggle <> srcMpd.RatingToggle Then RatingToggle = False
        If GenreToggle <> srcMpd.GenreToggle Then GenreToggle = False
        If ShortDescriptionToggle <> srcMpd.ShortDescriptionToggle Then ShortDescriptionToggle = False
        If LongDescriptionToggle <> srcMpd.LongDescriptionToggle Then LongDescriptionToggle = False
        If CoverToggle <> srcMpd.CoverToggle Then CoverToggle = False
        If DirectorToggle <> srcMpd.DirectorToggle Then DirectorToggle = False
        If TVShowToggle <> srcMpd.TVShowToggle Then TVShowToggle = False
        If TVSeasonToggle <> srcMpd.TVSeasonToggle Then TVSeasonToggle = False
        If TVEpisodeIDToggle <> srcMpd.TVEpisodeIDToggle Then TVEpisodeIDToggle = False
        If TVEpisodeToggle <> srcMpd.TVEpisodeToggle Then TVEpisodeToggle = False
        If TVNetworkToggle <> srcMpd.TVNetworkToggle Then TVNetworkToggle = False
        If ProducerToggle <> srcMpd.ProducerToggle Then ProducerToggle = False
        If ScreenWriterToggle <> srcMpd.ScreenWriterToggle Then ScreenWriterToggle = False
        If FeedURLToggle <> srcMpd.FeedURLToggle Then FeedURLToggle = False
        If EpisodeURLToggle <> srcMpd.EpisodeURLToggle Then EpisodeURLToggle = False
        If CategoryToggle <> srcMpd.CategoryToggle Then CategoryToggle = False
        If KeywordToggle <> srcMpd.KeywordToggle Then KeywordToggle = False
        If AdvisoryToggle <> srcMpd.AdvisoryToggle Then AdvisoryToggle = False
        If PodcastToggle <> srcMpd.PodcastToggle Then PodcastToggle = False
        If CopyrightToggle <> srcMpd.CopyrightToggle Then CopyrightToggle = False
        If AlbumToggle <> srcMpd.AlbumToggle Then AlbumToggle = False
        If AlbumArtistToggle <> srcMpd.AlbumArtistToggle Then AlbumArtistToggle = False
        If TracksToggle <> srcMpd.TracksToggle Then TracksToggle = False
        If DisksToggle <> srcMpd.DisksToggle Then DisksToggle = False
        If GroupingToggle <> srcMpd.GroupingToggle Then GroupingToggle = False
        If EncodingToolToggle <> srcMpd.EncodingToolToggle Then EncodingToolToggle = False
        If EncodedByToggle <> srcMpd.EncodedByToggle Then EncodedByToggle = False
        If CommentToggle <> srcMpd.CommentToggle Then CommentToggle = False
        If GaplessToggle <> srcMpd.GaplessToggle Then GaplessToggle = False
        If CompilationToggle <> srcMpd.CompilationToggle Then CompilationToggle = False
        If SortNameToggle <> srcMpd.SortNameToggle Then SortNameToggle = False
        If SortArtistToggle <> srcMpd.SortArtistToggle Then SortArtistToggle = False
        If SortAlbumArtistToggle <> srcMpd.SortAlbumArtistToggle Then SortAlbumArtistToggle = False
        If SortAlbumToggle <> srcMpd.SortAlbumToggle Then SortAlbumToggle = False
        If SortShowToggle <> srcMpd.SortShowToggle Then SortShowToggle = False
        ChaptersToggle = False

    End Sub

    ''' <summary>
    ''' Overlays srcMpd's set values onto this record: a source field that is not Nothing, or not at
    ''' its numeric sentinel, replaces ours. Toggles only ever turn on here, never off, and
    ''' ChaptersToggle is always cleared.
    ''' </summary>
    Friend Sub MergeNotEmpty(srcMpd As MP4Data)

        ' IsNot Nothing is a reference test, so an empty source string still overwrites. The <>
        ' Nothing test on iTunesCoverArtURL below uses VB string comparison, where "" counts as
        ' Nothing and is skipped.
        If srcMpd.Kind IsNot Nothing Then Kind = srcMpd.Kind
        If srcMpd.Title IsNot Nothing Then Title = srcMpd.Title
        If srcMpd.Director IsNot Nothing Then Director = srcMpd.Director
        If srcMpd.Producer IsNot Nothing Then Producer = srcMpd.Producer
        If srcMpd.Screenwriter IsNot Nothing Then Screenwriter = srcMpd.Screenwriter
        If srcMpd.Cast IsNot Nothing Then Cast = srcMpd.Cast
        If srcMpd.Actors IsNot Nothing Then Actors = srcMpd.Actors
        If srcMpd.MovieDate IsNot Nothing Then MovieDate = srcMpd.MovieDate
        If srcMpd.Rating IsNot Nothing Then Rating = srcMpd.Rating

        ' These two flags are copied unconditionally, unlike the fields around them.
        IDisTMDB = srcMpd.IDisTMDB
        AiredData = srcMpd.AiredData

        If srcMpd.Genre IsNot Nothing Then Genre = srcMpd.Genre
        ' For a Date, <> Nothing compares with the default Date, so only a set debut date is
        ' taken.
        If srcMpd.TVSeriesDebut <> Nothing Then TVSeriesDebut = srcMpd.TVSeriesDebut
        If srcMpd.iTunesCoverArtURL <> Nothing Then iTunesCoverArtURL = srcMpd.iTunesCoverArtURL
        If srcMpd.iTunesCoverArt IsNot Nothing Then iTunesCoverArt = srcMpd.iTunesCoverArt
        If srcMpd.TVShow IsNot Nothing Then TVShow = srcMpd.TVShow
        If srcMpd.TVSeason <> 0 Then TVSeason = srcMpd.TVSeason
        If srcMpd.TVSeason <> -1 Then StarRating = srcMpd.StarRating
        If srcMpd.TVEpisodeID IsNot Nothing Then TVEpisodeID = srcMpd.TVEpisodeID
        If srcMpd.TVEpisode <> 0 Then TVEpisode = srcMpd.TVEpisode
        If srcMpd.TVNetwork IsNot Nothing Then TVNetwork = srcMpd.TVNetwork
        If srcMpd.TVSeriesDescription IsNot Nothing Then TVSeriesDescription = srcMpd.TVSeriesDescription
        If srcMpd.ShortDescription IsNot Nothing Then ShortDescription = srcMpd.ShortDescription
        If srcMpd.LongDescription IsNot Nothing Then LongDescription = srcMpd.LongDescription
        If srcMpd.HD <> 0 Then HD = 255
        If srcMpd.CNID <> -1 Then CNID = srcMpd.CNID
        If srcMpd.IMDBID IsNot Nothing Then IMDBID = srcMpd.IMDBID
        If srcMpd.Cover IsNot Nothing Then Cover = srcMpd.Cover
        If srcMpd.KodiNFO.data IsNot Nothing Then KodiNFO = srcMpd.KodiNFO
        If srcMpd.CoverArtURL IsNot Nothing Then CoverArtURL = srcMpd.CoverArtURL
        If srcMpd.EpisodeURL IsNot Nothing Then EpisodeURL = srcMpd.EpisodeURL
        If srcMpd.Category IsNot Nothing Then Category = srcMpd.Category
        If srcMpd.Keyword IsNot Nothing Then Keyword = srcMpd.Keyword
        If srcMpd.Advisory <> -1 Then Advisory = srcMpd.Advisory
        If srcMpd.Podcast <> 0 Then Podcast = srcMpd.Podcast
        If srcMpd.Copyright IsNot Nothing Then Copyright = srcMpd.Copyright
        If srcMpd.album IsNot Nothing Then album = srcMpd.album
        If srcMpd.albumArtist IsNot Nothing Then albumArtist = srcMpd.albumArtist
        If srcMpd.Studio IsNot Nothing Then Studio = srcMpd.Studio
        ' Only a total of 0 is skipped; any other total, including -1, replaces ours.
        If srcMpd.Tracks.total <> 0 Then Tracks = srcMpd.Tracks
        If srcMpd.Disks.total <> 0 Then Disks = srcMpd.Disks
        If srcMpd.Grouping IsNot Nothing Then Grouping = srcMpd.Grouping
        If srcMpd.EncodingTool IsNot Nothing Then EncodingTool = srcMpd.EncodingTool
        If srcMpd.EncodedBy IsNot Nothing Then EncodedBy = srcMpd.EncodedBy
        If srcMpd.Comment IsNot Nothing Then Comment = srcMpd.Comment
        If srcMpd.Gapless <> 0 Then
            Gapless = srcMpd.Gapless
        End If
        If srcMpd.Compilation <> 0 Then Compilation = srcMpd.Compilation
        If srcMpd.SortName IsNot Nothing Then SortName = srcMpd.SortName
        If srcMpd.SortArtist IsNot Nothing Then SortArtist = srcMpd.SortArtist
        If srcMpd.SortAlbumArtist IsNot Nothing Then SortAlbumArtist = srcMpd.SortAlbumArtist
        If srcMpd.SortAlbum IsNot Nothing Then SortAlbum = srcMpd.SortAlbum
        If srcMpd.SortShow IsNot Nothing Then SortShow = srcMpd.SortShow


        If srcMpd.KindToggle Then KindToggle = srcMpd.KindToggle
        If srcMpd.TitleToggle Then TitleToggle = srcMpd.TitleToggle
        If srcMpd.ActorsToggle Then ActorsToggle = srcMpd.ActorsToggle
        If srcMpd.CastToggle Then CastToggle = srcMpd.CastToggle
        If srcMpd.MovieDateToggle Then MovieDateToggle = srcMpd.MovieDateToggle
        If srcMpd.RatingToggle Then RatingToggle = srcMpd.RatingToggle
        If srcMpd.GenreToggle Then GenreToggle = srcMpd.GenreToggle
        If srcMpd.ShortDescriptionToggle Then ShortDescriptionToggle = srcMpd.ShortDescriptionToggle
        If srcMpd.LongDescriptionToggle Then LongDescriptionToggle = srcMpd.LongDescriptionToggle
        If srcMpd.CoverToggle Then CoverToggle = srcMpd.CoverToggle
        If srcMpd.DirectorToggle Then DirectorToggle = srcMpd.DirectorToggle
        If srcMpd.TVShowToggle Then TVShowToggle = srcMpd.TVShowToggle
        If srcMpd.TVSeasonToggle Then TVSeasonToggle = srcMpd.TVSeasonToggle
        If srcMpd.TVEpisodeIDToggle Then TVEpisodeIDToggle = srcMpd.TVEpisodeIDToggle
        If srcMpd.TVEpisodeToggle Then TVEpisodeToggle = srcMpd.TVEpisodeToggle
        If srcMpd.TVNetworkToggle Then TVNetworkToggle = srcMpd.TVNetworkToggle
        If srcMpd.ProducerToggle Then ProducerToggle = srcMpd.ProducerToggle
        If srcMpd.ScreenWriterToggle Then ScreenWriterToggle = srcMpd.ScreenWriterToggle
        If srcMpd.FeedURLToggle Then FeedURLToggle = srcMpd.FeedURLToggle
        If srcMpd.EpisodeURLToggle Then EpisodeURLToggle = srcMpd.EpisodeURLToggle
        If srcMpd.CategoryToggle Then CategoryToggle = srcMpd.CategoryToggle
        If srcMpd.KeywordToggle Then KeywordToggle = srcMpd.KeywordToggle
        If srcMpd.AdvisoryToggle Then AdvisoryToggle = srcMpd.AdvisoryToggle
        If srcMpd.PodcastToggle Then PodcastToggle = srcMpd.PodcastToggle
        If srcMpd.CopyrightToggle Then CopyrightToggle = srcMpd.CopyrightToggle
        If srcMpd.TracksToggle Then TracksToggle = srcMpd.TracksToggle
        If srcMpd.DisksToggle Then DisksToggle = srcMpd.DisksToggle
        If srcMpd.GroupingToggle Then GroupingToggle = srcMpd.GroupingToggle
        If srcMpd.EncodingToolToggle Then EncodingToolToggle = srcMpd.EncodingToolToggle
        If srcMpd.EncodedByToggle Then EncodedByToggle = srcMpd.EncodedByToggle
        If srcMpd.CommentToggle Then CommentToggle = srcMpd.CommentToggle
        If srcMpd.GaplessToggle Then GaplessToggle = srcMpd.GaplessToggle
        If srcMpd.CompilationToggle Then CompilationToggle = srcMpd.CompilationToggle
        If srcMpd.AlbumToggle Then AlbumToggle = srcMpd.AlbumToggle
        If srcMpd.AlbumArtistToggle Then AlbumArtistToggle = srcMpd.AlbumArtistToggle
        If srcMpd.SortNameToggle Then SortNameToggle = srcMpd.SortNameToggle
        If srcMpd.SortArtistToggle Then SortArtistToggle = srcMpd.SortArtistToggle
        If srcMpd.SortAlbumArtistToggle Then SortAlbumArtistToggle = srcMpd.SortAlbumArtistToggle
        If srcMpd.SortAlbumToggle Then SortAlbumToggle = srcMpd.SortAlbumToggle
        If srcMpd.SortShowToggle Then SortShowToggle = srcMpd.SortShowToggle

        ChaptersToggle = False

    End Sub


    ''' <summary>
    ''' Builds a name for type "File" (a full path with a formatted file name), "Title" or "Episode"
    ''' from the user's format strings. Kinds without formatting, or with the relevant setting off,
    ''' return the existing value unchanged. Movie and TV formats have their %-placeholders filled
    ''' from fields, and the result passes through TaggedOrUntagged so an already formatted name is
    ''' not formatted twice.
    ''' </summary>
    Friend Function NameFromFormat(type As String) As String
        Dim tvShowFormat, movieFormat, episodeFormat As String
        Dim isTV As Boolean
        Dim isMovie As Boolean
        Dim f As String
        Dim result As String = ""
        Dim dtx As Date
        Dim year As Integer
        Dim dtx2 As Date


        ' Side effect: an empty Title is replaced by the file name without extension, and the
        ' change persists on the record.
        If Title = "" AndAlso Filename <> "" Then Title = Path.GetFileNameWithoutExtension(Filename)

        If type = "File" Then

            ' These kinds, and movies or TV shows with file tagging off, keep the current file
            ' name. Path.GetFileName drops the directory.
            If Kind = "" OrElse
                Kind = "Music Video" OrElse
                Kind = "Audio Book" OrElse
                Kind = "Home Video" OrElse
                (Kind = "Movie" AndAlso fileTagMovie = False) OrElse
                (Kind = "TV Show" AndAlso fileTagTVShow = False) Then Return Path.GetFileName(Filename)

            ' For files, TaggedOrUntagged compares against the file name without extension, and
            ' the directory of f is put back at the end.
            f = Filename
            Dim nameonly As String = Path.GetFileNameWithoutExtension(f)
            tvShowFormat = fileTagTVShowFormat
            movieFormat = fileTagMovieFormat
            episodeFormat = episodeTagTVShowFormat
            isTV = fileTagTVShow
            isMovie = fileTagMovie

        Else
            If Kind = "" OrElse
                Kind = "Music Video" OrElse
                Kind = "Audio Book" OrElse
                Kind = "Home Video" OrElse
                (Kind = "Movie" AndAlso type = "Title" AndAlso titleTagMovie = False) OrElse
                (Kind = "TV Show" AndAlso type = "Title" AndAlso titleTagTVShow = False) OrElse
                (Kind = "TV Show" AndAlso type = "Episode" AndAlso episodeTagTVShow = False) Then
                ' Title requests return Title. Any other type returns TVEpisodeID, including an
                ' Episode request for one of the kinds listed above.
                If type = "Title" Then Return Title
                Return TVEpisodeID
            End If
            ' Title and episode formatting start from Title, which TaggedOrUntagged later compares
            ' against the formatted text.
            f = Title
            Dim nameonly As String = ""
            tvShowFormat = titleTagTVShowFormat
            episodeFormat = episodeTagTVShowFormat
            movieFormat = titleTagMovieFormat
            isTV = titleTagTVShow
            isMovie = titleTagMovie
        End If

        ' The year comes from a parsed date, or failing that from four leading digits. "1979x"
        ' gives year 1979 and clears dtx, so %9 is left empty. A MovieDate shorter than four
        ' characters that does not parse leaves year at 0.
        If MyDateTryParse(MovieDate, dtx) Then
            year = dtx.Year
        ElseIf MovieDate IsNot Nothing AndAlso MovieDate.Length > 3 AndAlso IsNumeric(MovieDate.Substring(0, 4)) Then
            year = CInt(MovieDate.Substring(0, 4))
            dtx = Nothing
        End If


        If Kind = "Movie" Then

            ' With format "%1 (%2)", Title "Alien" and year 1979, this gives "Alien (1979)". With
            ' year 0, %2 and then "()" are replaced with empty text and the result is trimmed, so
            ' no empty brackets remain.
            result = movieFormat
            SafeReplace(result, "%1", Title)
            SafeReplace(result, "%8", Rating)
            ' dtx is still the default Date when MovieDate did not parse as a full date, and %9
            ' then becomes empty.
            If dtx <> Nothing Then
                SafeReplace(result, "%9", dtx.ToString("yyyy-MM-dd"))
            Else
                SafeReplace(result, "%9", "")
            End If
            If year <> 0 Then
                SafeReplace(result, "%2", year.ToString)
            Else
                SafeReplace(result, "%2", "")
                SafeReplace(result, "()", "")
                result = result.Trim

            End If
            ' HD is a Byte and never negative, so only values past the end of HDStrings give empty
            ' text.
            If HD >= 0 AndAlso HD < HDStrings.Length Then SafeReplace(result, "%7", HDStrings(HD)) Else SafeReplace(result, "%7", "")

        ElseIf Kind = "TV Show" Then
            ' TV titles and file names share the show format; episode names use their own format.
            If type = "Title" OrElse type = "File" Then result = tvShowFormat Else result = episodeFormat
            ' The format is filled only if at least one placeholder it uses has a value. For
            ' example, "%3 - %6" with neither show nor episode ID set yields "", which falls back
            ' to the file name at the end.
            If (result.Contains("%1") AndAlso Title <> "") OrElse
                (result.Contains("%3") AndAlso TVShow <> "") OrElse
                (result.Contains("%4") AndAlso TVSeason <> 0) OrElse
                (result.Contains("%5") AndAlso TVEpisode <> 0) OrElse
                (result.Contains("%6") AndAlso TVEpisodeID <> "") OrElse
                (result.Contains("%7") AndAlso HD <> -1) OrElse
                (result.Contains("%8") AndAlso Rating <> "") Then

                ' %0 is the series debut year, or else the year of a parsable MovieDate, or else
                ' empty.
                If TVSeriesDebut <> Nothing Then
                    SafeReplace(result, "%0", TVSeriesDebut.Year)
                ElseIf MyDateTryParse(MovieDate, dtx2) Then
                    SafeReplace(result, "%0", dtx2.Year)
                Else
                    SafeReplace(result, "%0", "")
                End If

                If year <> 0 Then
                    SafeReplace(result, "%2", year.ToString)
                Else
                    SafeReplace(result, "%2", "")
                    SafeReplace(result, "()", "")
                End If

                SafeReplace(result, "%1", Title)
                If dtx <> Nothing Then
                    SafeReplace(result, "%9", dtx.ToString("yyyy-MM-dd"))
                Else
                    SafeReplace(result, "%9", "")
                End If
                SafeReplace(result, "%8", Rating)
                SafeReplace(result, "%3", TVShow)
                If HD >= 0 AndAlso HD < HDStrings.Length Then SafeReplace(result, "%7", HDStrings(HD)) Else SafeReplace(result, "%7", "")
                ' With twoDigits, season 3 and episode 7 become "03" and "07" through the "#00"
                ' format, and 12 stays "12". oneDigitSeason keeps the season as "3".
                If twoDigits Then
                    If oneDigitSeason Then SafeReplace(result, "%4", TVSeason.ToString) Else SafeReplace(result, "%4", TVSeason.ToString("#00"))
                    SafeReplace(result, "%5", TVEpisode.ToString("#00"))
                Else
                    SafeReplace(result, "%4", TVSeason.ToString)
                    SafeReplace(result, "%5", TVEpisode.ToString)
                End If
                SafeReplace(result, "%6", TVEpisodeID)

            Else
                result = ""
            End If
        End If


        ' A CNID of 603 with IDisTMDB set gives "{tmdb-603}". Otherwise a non-empty IMDBID gives
        ' "{imdb-", that ID and "}", and with neither the token is removed.
        If result.Contains("%I") Then
            If CNID <> -1 AndAlso IDisTMDB Then
                SafeReplace(result, "%I", "{tmdb-" & CNID & "}")
            ElseIf IMDBID <> "" Then
                SafeReplace(result, "%I", "{imdb-" & IMDBID & "}")
            Else
                SafeReplace(result, "%I", "")
            End If
        End If

        If result <> "" Then
            ' File names lose invalid characters, are prefixed with MyGetDirectoryName of the
            ' original path and end with its extension. Only the name part is formatted, so a .m4v
            ' file stays .m4v.
            If type = "File" Then
                result = RemoveFileNameInvalidChars(result)
                Return MyGetDirectoryName(f) & TaggedOrUntagged(Path.GetFileNameWithoutExtension(f), result) & Path.GetExtension(Filename)
            Else
                Return TaggedOrUntagged(f, result)
            End If
        Else
            ' With nothing formatted, File requests return the bare file name and other requests
            ' the file name without extension, not the Title.
            If type = "File" Then
                Return Path.GetFileName(Filename)
            Else
                Return Path.GetFileNameWithoutExtension(Filename)
            End If
        End If

    End Function

    ''' <summary>
    ''' Picks the formatted name unless it only repeats text already in the old name. If the old
    ''' name occurs inside the new one, the leftover is checked for a second occurrence. Old "Alien
    ''' (1979)" with new "Alien (1979) (1979)" leaves " (1979)", which appears twice, so the old
    ''' name is kept. Either side empty returns the other.
    ''' </summary>
    Private Function TaggedOrUntagged(untagged As String, tagged As String) As String

        If tagged = "" Then Return untagged

        If untagged = "" Then Return tagged

        If tagged.Contains(untagged) Then
            ' Replace removes every occurrence of untagged, leaving only the text that formatting
            ' added.
            Dim t = tagged.Replace(untagged, "")

            If OccursMoreThanOnce(tagged, t) Then Return untagged Else Return tagged
        End If
        Return tagged

    End Function

    ''' <summary>
    ''' Looks for a second occurrence starting after the end of the first, so matches cannot
    ''' overlap: "aaa" holds "aa" only once. An empty subString is found at index 0 both times and
    ''' counts as occurring more than once. That is why identical tagged and untagged texts return
    ''' untagged.
    ''' </summary>
    Private Function OccursMoreThanOnce(s As String, subString As String) As Boolean

        Dim start As Integer = s.IndexOf(subString)

        If start = -1 Then Return False

        start = s.Substring(start + subString.Length).IndexOf(subString)

        If start = -1 Then Return False

        Return True

    End Function


End Class
