Option Compare Text

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Newtonsoft.Json

Partial Module [Global]

    ''' <summary>
    ''' The values index Preferences' searches list and the results image list: 2 is the local
    ''' entry, 3 to 6 are the TVDB, TMDB, iTunes and TVMaze logos.
    ''' </summary>
    Friend Enum SearchTypes
        Local = 2
        TVDB = 3
        TMDB = 4
        iTunes = 5
        TVMaze = 6
    End Enum

#Region "Log and messages"
    Private ReadOnly logLock As New Object

    ''' <summary>
    ''' Writes s to the log file, if one is open, and to the status list. Any thread may call it.
    ''' errorFlag makes the log be offered when the program closes.
    ''' </summary>
    Friend Sub LogError(ByVal s As String)
        errorFlag = True
        WriteLogLine(s)
        SetError(s)
    End Sub

    Friend Sub LogStatus(ByVal s As String)
        WriteLogLine(s)
        SetStatus(s)
    End Sub

    Private Sub WriteLogLine(ByVal s As String)
        SyncLock logLock
            Try
                If LogFile IsNot Nothing Then LogFile.WriteLine(s)
            Catch ex As Exception
                ' A log on a vanished drive must not stop the program.
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds the text to the main window's status list and scrolls to it. Worker threads are
    ''' redirected to the form's thread.
    ''' </summary>
    Friend Sub SetStatus(ByRef statusText As String)
        If theForm Is Nothing OrElse theForm.IsDisposed Then Exit Sub
        Try
            If theForm.lbStatus.InvokeRequired Then
                theForm.Invoke(New SetStatusCallback(AddressOf SetStatus), statusText)
            Else
                theForm.lbStatus.Items.Add(statusText)
                theForm.lbStatus.SelectedIndex = theForm.lbStatus.Items.Count - 1
            End If
        Catch ex As InvalidOperationException
            ' The form is closing.
        End Try
    End Sub

    Friend Sub SetError(ByRef errorText As String)
        SetStatus(errorText)
    End Sub

    ''' <summary>
    ''' Asks on the form's thread. With the NoConfirms preference set nothing is shown and the
    ''' question counts as answered Yes (or OK).
    ''' </summary>
    Friend Function MyMsgBox(ByVal s As String, ByVal ms As MsgBoxStyle, ByVal t As String) As DialogResult
        If noConfirms Then
            If (ms And 7) = MsgBoxStyle.YesNo OrElse (ms And 7) = MsgBoxStyle.YesNoCancel Then Return DialogResult.Yes
            Return DialogResult.OK
        End If
        Return SetMyMsgBox(s, ms, t)
    End Function

    Friend Function SetMyMsgBox(ByVal s As String, ByVal ms As MsgBoxStyle, ByVal t As String) As DialogResult
        If theForm IsNot Nothing AndAlso theForm.InvokeRequired Then
            Return CType(theForm.Invoke(New SetMyMsgBoxCallback(AddressOf SetMyMsgBox), s, ms, t), DialogResult)
        End If
        ' MsgBoxResult and DialogResult share their values.
        Return CType(MsgBox(s, ms, t), DialogResult)
    End Function
#End Region

#Region "Strings"
    ''' <summary>
    ''' Composes accented letters (NFC). Unless keepLayout is set, as for the iTunes plist, control
    ''' characters go, line ends become CR LF, runs of blanks become one space and the ends are
    ''' trimmed. Nothing gives "".
    ''' </summary>
    Friend Function NormalizeString(ByVal s As String, ByVal keepLayout As Boolean) As String
        If s Is Nothing Then Return ""
        Try
            s = s.Normalize(NormalizationForm.FormC)
        Catch ex As ArgumentException
            ' A lone surrogate cannot be normalized; the text is kept as it is.
        End Try
        If keepLayout Then Return s
        s = Regex.Replace(s, "[\x00-\x08\x0B\x0C\x0E-\x1F\x7F]", "")
        s = Regex.Replace(s, "[ \t]+", " ")
        s = Regex.Replace(s, " ?(\r\n|\r|\n) ?", vbCrLf)
        Return s.Trim
    End Function

    ''' <summary>
    ''' UTF-8 bytes of s, with no terminator; Nothing gives an empty array.
    ''' </summary>
    Friend Function SafeUTF8GetBytes(ByVal s As String) As Byte()
        If s Is Nothing Then Return New Byte() {}
        Return Encoding.UTF8.GetBytes(s)
    End Function

    ''' <summary>
    ''' The inverse of StringToUTF8: a string holding one ANSI character per UTF-8 byte is decoded.
    ''' Text that is not such a string (a character outside the code page, or bytes that are not
    ''' valid UTF-8) is returned unchanged.
    ''' </summary>
    Friend Function UnicodeToUTF8(ByVal s As String) As String
        If s = "" Then Return s
        Try
            Dim ansi As Encoding = Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.ANSICodePage, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback)
            Dim b() As Byte = ansi.GetBytes(s)
            If b.Length <> s.Length Then Return s
            Return New UTF8Encoding(False, True).GetString(b)
        Catch ex As Exception
            Return s
        End Try
    End Function

    ''' <summary>
    ''' Decodes numeric character references such as "&amp;#8217;" and turns typographic quotes
    ''' and the en dash into their plain forms, as DecodeTags does for the named entities.
    ''' </summary>
    Friend Function FixSpecialCharacters(ByVal s As String) As String
        If s = "" Then Return s
        s = Regex.Replace(s, "&#(x[0-9a-f]+|[0-9]+);", Function(m As Match) HttpUtility.HtmlDecode(m.Value), RegexOptions.IgnoreCase)
        Return s.Replace(ChrW(&H201C), """").Replace(ChrW(&H201D), """").Replace(ChrW(&H2018), "'").Replace(ChrW(&H2019), "'").Replace(ChrW(&H2013), "-")
    End Function

    ''' <summary>
    ''' Escapes "&amp;" for the hand-built plist markup.
    ''' </summary>
    Friend Function ReplaceAmpersand(ByVal s As String) As String
        If s Is Nothing Then Return s
        Return s.Replace("&", "&amp;")
    End Function

    ''' <summary>
    ''' True when s holds only digits, apart from blanks around them, so CInt can read it.
    ''' </summary>
    Friend Function IsNumericOrBlank(ByVal s As String) As Boolean
        If s Is Nothing Then Return False
        Return Regex.IsMatch(s, "^\s*[0-9]+\s*$")
    End Function

    ''' <summary>
    ''' Reads what EditCustomRatings.WriteUnicodeString writes: a byte count, then UTF-16 bytes.
    ''' </summary>
    Friend Function ReadUnicodeString(ByVal br As BinaryReader) As String
        Dim len As Integer = br.ReadInt32
        Return Encoding.Unicode.GetString(br.ReadBytes(len))
    End Function
#End Region

#Region "Paths"
    ' Windows paths are split at "\" whatever system runs the program; "/" counts as well.

    ''' <summary>
    ''' The file name with its extension: "C:\TV\Show.mkv" gives "Show.mkv".
    ''' </summary>
    Friend Function GetBaseName(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Substring(s.LastIndexOfAny({"\"c, "/"c}) + 1)
    End Function

    ''' <summary>
    ''' The folder without a closing separator: "C:\TV\Show.mkv" gives "C:\TV". A bare name gives "".
    ''' </summary>
    Friend Function GetPathname(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim i As Integer = s.LastIndexOfAny({"\"c, "/"c})
        If i = -1 Then Return ""
        Return s.Substring(0, i)
    End Function

    ''' <summary>
    ''' The folder with its closing separator: "C:\TV\Show.mkv" gives "C:\TV\".
    ''' </summary>
    Friend Function MyGetDirectoryName(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.Substring(0, s.LastIndexOfAny({"\"c, "/"c}) + 1)
    End Function
#End Region

#Region "Dates"
    Private ReadOnly isoDateFormats() As String = {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ssK", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK", "yyyy-MM-dd HH:mm:ss"}

    ''' <summary>
    ''' Reads ISO dates ("2010-03-07", "2016-05-18T07:00:00Z" keeps the UTC day) and dates in the
    ''' current culture or the invariant one. A bare number such as "1995" is no date. On failure
    ''' d keeps its value.
    ''' </summary>
    Friend Function MyDateTryParse(ByVal s As String, ByRef d As Date) As Boolean
        Dim r As Date
        If s Is Nothing Then Return False
        s = s.Trim
        If s = "" OrElse Regex.IsMatch(s, "^[0-9]+$") Then Return False
        If Date.TryParseExact(s, isoDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, r) OrElse
           Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, r) OrElse
           Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, r) Then
            d = r
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks the date box: "yyyy", "yyyy-MM" and "yyyy-MM-dd" (with any time after a "T") give
    ''' the parts present, 0 for the rest; other text must be a date MyDateTryParse reads.
    ''' </summary>
    Friend Function DecodeDate(ByVal s As String, ByRef year As Integer, ByRef month As Integer, ByRef day As Integer) As Boolean
        Dim d As Date
        year = 0 : month = 0 : day = 0
        If s Is Nothing Then Return False
        Dim m As Match = Regex.Match(s.Trim, "^(\d{4})(-(\d{1,2})(-(\d{1,2}))?)?(T.*)?$")
        If m.Success Then
            year = CInt(m.Groups(1).Value)
            If m.Groups(3).Success Then month = CInt(m.Groups(3).Value)
            If m.Groups(5).Success Then day = CInt(m.Groups(5).Value)
            If year < 1 OrElse month > 12 OrElse (m.Groups(3).Success AndAlso month < 1) Then Return False
            Return Not m.Groups(5).Success OrElse (day >= 1 AndAlso day <= Date.DaysInMonth(year, month))
        End If
        If Not MyDateTryParse(s, d) Then Return False
        year = d.Year : month = d.Month : day = d.Day
        Return True
    End Function
#End Region

#Region "JSON"
    ' Called with the reader on a property name: the value is passed over whole, so the reader
    ' stops on its closing token (or on the value itself when it is null or a scalar).

    Friend Sub JSONReadToEndOfArray(ByVal reader As JsonTextReader)
        reader.Skip()
    End Sub

    Friend Sub JSONReadToEndOfObject(ByVal reader As JsonTextReader)
        reader.Skip()
    End Sub

    ''' <summary>
    ''' Joins the "name" of each object in the array, e.g. [{"name":"Drama"},{"name":"Comedy"}]
    ''' gives "Drama, Comedy" with "," as peopleSepChar. An empty array or null leaves s unchanged.
    ''' </summary>
    Friend Sub JSONGetStringFromArrayOfObjects(ByVal reader As JsonTextReader, ByRef s As String)
        Dim sb As New StringBuilder
        If reader.TokenType = JsonToken.PropertyName Then reader.Read()
        If reader.TokenType <> JsonToken.StartArray Then
            reader.Skip()
            Exit Sub
        End If
        Dim depth As Integer = reader.Depth
        While reader.Read() AndAlso reader.Depth > depth
            If reader.TokenType = JsonToken.PropertyName AndAlso reader.Depth = depth + 2 AndAlso CStr(reader.Value) = "name" Then
                reader.Read()
                sb.Append(CStr(reader.Value) & peopleSepChar & " ")
            End If
        End While
        If sb.Length > 2 Then s = sb.Remove(sb.Length - 2, 2).ToString
    End Sub
#End Region

#Region "Metadata"
    ''' <summary>
    ''' One description fills both the short and the long one; the short one is cut to length
    ''' when written.
    ''' </summary>
    Friend Sub SetDescriptions(ByVal mpd As MP4Data, ByVal s As String)
        mpd.ShortDescription = s
        mpd.LongDescription = s
    End Sub

    ''' <summary>
    ''' Clears every field toggle, so the entry counts as unchanged.
    ''' </summary>
    Friend Sub ClearToggles(ByVal mpd As MP4Data)
        For Each f As Reflection.FieldInfo In GetType(MP4Data).GetFields()
            If f.FieldType Is GetType(Boolean) AndAlso f.Name.EndsWith("Toggle", StringComparison.Ordinal) Then f.SetValue(mpd, False)
        Next
    End Sub

    ''' <summary>
    ''' The old text form of CountryRatings.dat: the same strings one to a line, i.e. country name,
    ''' abbreviation, then atom and display lines, "EOCountry" after each country and "EndOfFile"
    ''' (or the end of the file) last.
    ''' </summary>
    Friend Sub ReadOldRatings()
        Dim krd As List(Of knownRatingsData)
        Dim cr As CountryRating
        Dim n As String
        Try
            Using sr As New StreamReader(DBPath & RatingsName)
                n = sr.ReadLine
                Do Until n Is Nothing OrElse n = "EndOfFile"
                    krd = New List(Of knownRatingsData)
                    cr = New CountryRating(n, sr.ReadLine, Nothing)
                    n = sr.ReadLine
                    Do Until n Is Nothing OrElse n = "EOCountry" OrElse n = "EndOfFile"
                        krd.Add(New knownRatingsData(n, sr.ReadLine))
                        n = sr.ReadLine
                    Loop
                    cr.ratings = krd.ToArray
                    AddRatings(cr)
                    If n = "EOCountry" Then n = sr.ReadLine
                Loop
            End Using
        Catch ex As Exception
            LogError("Could not read " & DBPath & RatingsName & ", " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Covers and caches"
    ''' <summary>
    ''' Bytes of the cover at an http(s) address or in a file; Nothing (and a log entry) when it
    ''' cannot be had.
    ''' </summary>
    Friend Function GetCoverArt(ByVal s As String) As Byte()
        If s = "" Then Return Nothing
        Try
            If s Like "http*://*" Then
                Using client As New Net.WebClient
                    Return client.DownloadData(s)
                End Using
            End If
            If File.Exists(s) Then Return BitmapByteArrayFromFile(s)
            LogError("Cover art not found: " & s)
        Catch ex As Exception
            LogError("Could not get cover art from " & s & ", " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The inverse of BitmapToByteArray. Nothing, an empty array or bytes that are no image give
    ''' Nothing. The bitmap is a copy, so it does not hold on to the stream.
    ''' </summary>
    Friend Function ByteArrayToBitmap(ByVal b As Byte()) As Bitmap
        If b Is Nothing OrElse b.Length = 0 Then Return Nothing
        Try
            Using ms As New MemoryStream(b), img As Image = Image.FromStream(ms)
                Return New Bitmap(img)
            End Using
        Catch ex As Exception
            LogError("Could not turn a byte array into a bitmap.  " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A scaled copy of img. A height or width of 0 follows from the other one and the aspect
    ''' ratio, e.g. (1000 x 1500, 810, 0) gives 540 x 810.
    ''' </summary>
    Friend Function resizeImage(ByVal img As Image, ByVal newHeight As Integer, ByVal newWidth As Integer) As Image
        If img Is Nothing Then Return Nothing
        If newWidth <= 0 Then newWidth = CInt(img.Width * newHeight / img.Height)
        If newHeight <= 0 Then newHeight = CInt(img.Height * newWidth / img.Width)
        Dim dst As New Bitmap(newWidth, newHeight)
        Using gfx As Graphics = Graphics.FromImage(dst)
            gfx.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gfx.DrawImage(img, 0, 0, newWidth, newHeight)
        End Using
        Return dst
    End Function

    ''' <summary>
    ''' Replaces every search and cover cache with a new, empty one.
    ''' </summary>
    Friend Sub PurgeCache()
        ClearCaches()
        TVDBCachedPosters = New Dictionary(Of Integer, TVDBSeasonAltCovers)
        retrievedCovers = New Dictionary(Of String, RetrievedCover)
        TVDBSeriesCache = New Dictionary(Of Integer, TVDBCachedSeriesData)
        iTunesSeriesCache = New Dictionary(Of String, TVDBCachedSeriesData)
        TMDBSeriesCovers = New Dictionary(Of String, List(Of String))
        TMDBSeriesCache = New Collection
        TVDBSeasonsCache = New Collection
        CoverArtURLCache = New Collection
        TVMazeSeriesCache = New Collection
        TVMazeSeasonsCache = New Collection
    End Sub

    ''' <summary>
    ''' Drops the entry's cover and cover addresses.
    ''' </summary>
    Friend Sub PurgeCovers(ByVal mpd As MP4Data)
        mpd.Cover = Nothing
        mpd.CoverArtURL = ""
        mpd.iTunesCoverArt = Nothing
        mpd.iTunesCoverArtURL = ""
    End Sub
#End Region

End Module
