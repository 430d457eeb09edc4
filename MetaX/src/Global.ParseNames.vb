' Parses movie and TV file names with user-set regular expressions and fills the passed MP4Data;
' it also loads and compares cover images, spreads a font through a control tree, and exports
' every preference as text. Each pattern list is one string split on underscores, and the patterns
' are tried in order against the file name without its extension. The first pattern that fits
' decides the title or show name, season, episode, year and trailing episode ID. The TV removal
' strings are applied before matching, and the movie removal strings after it. Option Compare Text
' makes every "=" and "<>" string test here case-insensitive, while the .NET Contains and Replace
' calls stay case-sensitive.
Option Compare Text
Imports System.IO.Path
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.Text
Imports MetaX.MP4File
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.JsonConvert
Imports Microsoft.Win32
Imports Big_Mission
Imports HtmlAgilityPack
Imports System.Data.OleDb
Imports System.Media
Imports System.Threading.Thread
Partial Module [Global]
    ''' <summary>
    ''' Splits on both bracket characters, so even indexes hold the text outside brackets and odd
    ''' indexes the text inside. For example, "Title [720p] Extra" becomes "Title ", "720p" and "
    ''' Extra", and the kept pieces are trimmed and joined with no separator, giving "TitleExtra".
    ''' This is skipped when dontRemoveBrackets is set.
    ''' </summary>
    Private Function RemoveThumb(ByVal s As String) As String
        If dontRemoveBrackets = False AndAlso s.Contains("[") Then
            Dim sb = New Text.StringBuilder
            Dim sa As String()
            sa = s.Split("[]".ToCharArray)
            For x = 0 To sa.Length - 1 Step 2
                sb.Append(sa(x).Trim())
            Next
            Return sb.ToString
        Else
            Return s
        End If
    End Function
    ''' <summary>
    ''' Leaves a disabled check box in its current state, so options the user cannot change keep
    ''' their value.
    ''' </summary>
    Private Sub SetCheckBox(cb As CheckBox, ByVal toggle As Boolean)
        If cb.Enabled Then cb.Checked = toggle
    End Sub
    ''' <summary>
    ''' Returns True when any movie pattern matches the file name, and then marks the data as a
    ''' Movie. When the title did not come from the file, or ignoreTitleInFile is set, the title
    ''' becomes the text before the match. Any exception is logged, and the value of found at that
    ''' point is returned.
    ''' </summary>
    Friend Function ParseMovie(ByVal mpd As MP4Data, ByVal titleFoundInFile As Boolean, Optional ByVal quiet As Boolean = False) As Boolean
        Dim found As Boolean
        Dim start As Integer
        Dim theMatch As Match
        theMatch = Nothing
        Dim x As Regex
        Dim rs As String
        Dim regstrings As String()
        Try
            Dim fn As String = GetFileNameWithoutExtension(mpd.Filename)
            If MovieRegExString <> "" AndAlso fn <> "" Then
                regstrings = MovieRegExString.Split("_")   'multiple regular expressions are search for, separated by underscores
                For Each rs In regstrings
                    Try
                        ' A pattern that fails to compile is logged and skipped, and the remaining
                        ' patterns are still tried.
                        x = New Regex(rs)
                    Catch AE As ArgumentException
                        LogError("Movie Parsing regular expression " & rs & " is invalid.")
                        Continue For
                    Catch Ex As Exception
                        LogError("Movie Parsing regular expression " & rs & " is invalid.")
                        Continue For
                    End Try
                    ' The first pattern that succeeds wins, so the order inside MovieRegExString
                    ' sets the priority.
                    theMatch = x.Match(fn)
                    If theMatch.Success Then
                        found = True
                        mpd.Kind = "Movie"
                        Exit For
                    End If
                Next

                If found = False Then
                    If quiet = False Then LogStatus(My.Resources.LA_Strings.LA_String111 & MovieRegExString & My.Resources.LA_Strings.LA_String112)
                ElseIf theMatch IsNot Nothing AndAlso theMatch.Captures IsNot Nothing AndAlso theMatch.Captures.Count <> 0 Then  'get the title
                    ' Captures(0) of a Match is the whole matched text, so start is where the
                    ' match begins in the file name.
                    start = theMatch.Captures(0).Index
                    If titleFoundInFile = False OrElse ignoreTitleInFile Then   'title not found in file or we want to ignore it
                        ' For example, "Alien (1979)" matched by \(\d{4}\) gives start 6 and the
                        ' title "Alien". A match at index 0 leaves nothing before it, so the whole
                        ' name is used instead.
                        If start = 0 Then mpd.Title = fn Else mpd.Title = fn.Substring(0, start).Trim
                    End If
                    If mpd.MovieDate = "" Then
                        ' Scans every group, including group 0, after removing parentheses and
                        ' hyphens. Each numeric group overwrites the last, so the last numeric
                        ' group decides the year. For example, the text "(1979)" becomes "1979"
                        ' and is stored as the date.
                        For n = 0 To theMatch.Groups.Count - 1
                            rs = theMatch.Groups(n).Value.Replace("(", "").Replace(")", "").Replace("-", "")
                            If IsNumeric(rs) Then
                                start = CInt(rs)
                                mpd.MovieDate = start.ToString
                            End If
                        Next
                    End If
                End If
            End If

            ' This cleanup runs even when no pattern matched; in that case it works on whatever
            ' title the data already held.
            If Not titleFoundInFile Then
                mpd.Title = getStrippedTitle(ProcessRemovalStrings(mpd.Title))
                If mpd.Title <> "" Then
                    ' One Replace pass only halves runs of spaces, so four spaces become two.
                    If mpd.Title.Contains("  ") Then mpd.Title = mpd.Title.Replace("  ", " ")
                    ' Only one trailing space is removed. The earlier non-empty check keeps
                    ' Substring from failing on an empty title.
                    If mpd.Title.Substring(mpd.Title.Length - 1, 1) = " " AndAlso mpd.Title.Length > 1 Then mpd.Title = mpd.Title.Substring(0, mpd.Title.Length - 1)
                End If
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String113 & ex.Message & ex.StackTrace)
        End Try
        Return found
    End Function
    ''' <summary>
    ''' Removes every occurrence of each removal string, in list order, matching case exactly. A
    ''' removal can join text that a later entry then matches.
    ''' </summary>
    Friend Function ProcessRemovalStrings(ByVal title As String) As String
        If MovieRemovalStrings.Count > 0 AndAlso title <> "" Then
            For Each rs As String In MovieRemovalStrings
                If title.Contains(rs) Then title = title.Replace(rs, "")
            Next
        End If
        Return title
    End Function
    ''' <summary>
    ''' Returns True when the season and episode are already known or a TV pattern with capture
    ''' groups matches. Fields that already hold a value other than -1 are left alone.
    ''' </summary>
    Friend Function ParseTVEpisode(ByVal mpd As MP4Data, Optional ByVal quiet As Boolean = False) As Boolean
        Dim found As Boolean
        Dim start As Integer
        Dim theMatch As Match = Nothing
        Dim myArray As Char()
        Dim rs As String
        Dim regstrings As String()
        ' Removal strings are stripped before matching, so match positions refer to the cleaned
        ' name and not the raw file name.
        Dim fn As String = StripTVRemovalStrings(GetFileNameWithoutExtension(mpd.Filename))
        If stripInfo Then fn = getStrippedTitle(fn)
        ' With no patterns or an empty name there is nothing to parse, so the method reports this
        ' and returns False.
        If TVRegExString = "" OrElse fn = "" Then
            LogStatus(My.Resources.LA_Strings.LA_String114)
            Return False
        End If
        ' -1 means not set. When both values are present, matching is skipped and only a missing
        ' show name is filled in.
        If mpd.TVEpisode <> -1 AndAlso mpd.TVSeason <> -1 Then  'season and episode filled.
            LogStatus(My.Resources.LA_Strings.LA_String115)
            If mpd.TVShow = "" Then mpd.TVShow = ParseTVShowName(fn)
            Return True
        End If

        regstrings = TVRegExString.Split("_")
        Dim x As Regex
        For Each rs In regstrings    'multiple regexps are separated by underscores
            Try
                x = New Regex(rs)
            Catch AE As ArgumentException
                LogError("TV Parsing regular expression " & rs & " is invalid.")
                Continue For
            Catch Ex As Exception
                LogError("TV Parsing regular expression " & rs & " is invalid.")
                Continue For
            End Try
            theMatch = x.Match(fn)
            ' A match is accepted only if it has at least one capture group, because group 1 is
            ' read as the season.
            If theMatch.Success AndAlso theMatch.Groups.Count > 1 Then
                found = True
                Exit For
            End If
        Next

        If found = False Then
            If quiet = False Then LogStatus(My.Resources.LA_Strings.LA_String111 & TVRegExString & My.Resources.LA_Strings.LA_String116)
            Return False
        ElseIf theMatch IsNot Nothing AndAlso theMatch.Captures.Count <> 0 Then
            start = theMatch.Captures(0).Index  'where the match starts
            Dim lastSpaceBeforeMatch As Integer = -1
            myArray = fn.ToCharArray
            If start > 0 AndAlso myArray(start - 1) = " " AndAlso fn.ToCharArray()(start) <> " "c Then lastSpaceBeforeMatch = fn.Substring(0, start).LastIndexOf(" ") 'if preceding character is a space but the match isn't, then we match has ended in spaces, e.g. Show Name 1999 101
            ' For example, "Show Name S04E07" with the pattern S(\d+)E(\d+) gives start 10 and the
            ' show "Show Name".
            If lastSpaceBeforeMatch <> -1 Then mpd.TVShow = fn.Substring(0, lastSpaceBeforeMatch).Trim Else mpd.TVShow = fn.Substring(0, start).Trim  'Get the Show name
            ' Group 1 holds the season and group 2 the episode. If either is not numeric, nothing
            ' is stored for them, but the method still returns True with the show name set.
            Dim seasonText As String = theMatch.Groups(1).ToString()  'ie 04
            If IsNumeric(seasonText) AndAlso IsNumeric(theMatch.Groups(2).ToString) Then    'get season and episode
                ' The string converts to Integer implicitly; IsNumeric above guards the
                ' conversion.
                Dim s As Integer = seasonText
                Dim e As Integer = CInt(theMatch.Groups(2).ToString)  'ie 07.  This is the episode assuming a regular expression of "show name 1999 101"
                ' A group number beyond the pattern's groups returns an empty, unsuccessful group,
                ' which is not numeric, so MovieDate is set only when a third group really
                ' captured digits.
                If (theMatch.Groups.Count > 2) AndAlso IsNumeric(theMatch.Groups(3).ToString) Then mpd.MovieDate = theMatch.Groups(3).ToString()    'if there was a date (1999) got in the strings, set it in the result
                ' Parsed values only fill fields that are still -1, so values set earlier take
                ' priority.
                If mpd.TVSeason = -1 Then mpd.TVSeason = s
                If mpd.TVEpisode = -1 Then mpd.TVEpisode = e
                ' Text after the match becomes the episode ID. For example, "Show S04E07 Pilot"
                ' gives "Pilot".
                If fn.Length > (theMatch.Captures(0).Index + theMatch.Captures(0).Length) Then    'see if there is a tv show id after the match
                    rs = fn.Substring(theMatch.Captures(0).Index + theMatch.Captures(0).Length).Trim()
                    If rs <> "" Then mpd.TVEpisodeID = rs
                End If
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Unlike ParseTVEpisode, any successful match is accepted here, even one without groups. The
    ''' TV removal strings are applied after the name is cut, and also when there are no patterns.
    ''' </summary>
    Friend Function ParseTVShowName(ByVal s As String, Optional ByVal quiet As Boolean = False) As String
        Dim found As Boolean
        Dim start As Integer
        Dim theMatch As Match = Nothing
        If TVRegExString = "" OrElse s = "" Then Return StripTVRemovalStrings(s)
        ' The part after the last dot is dropped as an extension, even when the caller has already
        ' removed the real one. For example, "Show.Name.S01" becomes "Show.Name".
        s = GetFileNameWithoutExtension(s)
        Dim regstrings As String() = TVRegExString.Split("_")
        For Each rs As String In regstrings    'multiple regexps are separated by underscores
            Dim x As Regex
            Try
                x = New Regex(rs)
            Catch Ex As Exception
                LogError("TV Parsing regular expression " & rs & " is invalid.")
                Continue For
            End Try
            theMatch = x.Match(s)
            If theMatch.Success Then
                found = True
                Exit For
            End If
        Next

        If found = False AndAlso quiet = False Then
            LogStatus(My.Resources.LA_Strings.LA_String111 & TVRegExString & My.Resources.LA_Strings.LA_String116)
        ElseIf theMatch IsNot Nothing AndAlso theMatch.Captures.Count <> 0 Then
            start = theMatch.Captures(0).Index  'where the match starts
            ' A match at index 0 leaves an empty show name.
            s = s.Substring(0, start).Trim       'Get the Show name
        End If
        Return StripTVRemovalStrings(s)
    End Function
    ''' <summary>
    ''' Removes every TV removal string, then halves double spaces once and drops one trailing
    ''' space.
    ''' </summary>
    Friend Function StripTVRemovalStrings(ByVal title As String) As String
        If title <> "" Then
            If TVRemovalStrings.Count > 0 Then
                For Each rs As String In TVRemovalStrings
                    title = title.Replace(rs, "")
                Next
            End If
            ' The name is checked again because the removals may have emptied it, and Substring
            ' would fail on an empty string.
            If title <> "" Then
                title = title.Replace("  ", " ")
                If title.Substring(title.Length - 1, 1) = " " AndAlso title.Length > 1 Then title = title.Substring(0, title.Length - 1)
            End If
        End If
        Return title
    End Function
    ''' <summary>
    ''' A missing file only produces a status message. Otherwise the image is shown, its check box
    ''' is ticked, and the image is passed on through SaveMpdFieldToTags.
    ''' </summary>
    Public Sub GetCoverFromFile(ByVal s As String)
        Try
            If File.Exists(s) = False Then
                LogStatus(s & My.Resources.LA_Strings.LA_String27)
                Return
            End If
            ' BitmapFromFile returns Nothing on failure, so the picture box can end up empty while
            ' the box below is still ticked.
            theForm.pbCover.Image = BitmapFromFile(s)
            theForm.cbCover.Checked = True
            SaveMpdFieldToTags(FieldNumber.Cover, theForm.pbCover.Image, True)
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String117 & s & My.Resources.LA_Strings.LA_String118 & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Assigns the font to the control and, recursively, to every child. The regular, italic, bold
    ''' and underline variants are rebuilt at every level of the recursion. When no font is given,
    ''' controls are left alone and the variants are built from the long-description box's font.
    ''' </summary>
    Friend Sub SetFont(ByVal c As Control, ByVal f As Font)
        If f IsNot Nothing Then
            c.Font = f
            rfont = New Font(f, FontStyle.Regular)
            ifont = New Font(f, FontStyle.Italic)
            bfont = New Font(f, FontStyle.Bold)
            lfont = New Font(f, FontStyle.Underline)
            For Each x As Control In c.Controls
                x.Font = f
                SetFont(x, f)
            Next
        Else
            rfont = New Font(theForm.tbLongDescription.Font, FontStyle.Regular)
            ifont = New Font(theForm.tbLongDescription.Font, FontStyle.Italic)
            bfont = New Font(theForm.tbLongDescription.Font, FontStyle.Bold)
            lfont = New Font(theForm.tbLongDescription.Font, FontStyle.Underline)
        End If
    End Sub
    ''' <summary>
    ''' Copies the loaded image into a second Bitmap and disposes the first. GDI+ keeps the source
    ''' file locked while a bitmap loaded from it is alive, so disposing the first copy releases the
    ''' file. Returns Nothing on failure.
    ''' </summary>
    Private Function BitmapFromFile(ByVal path As String) As Bitmap
        Dim bmp1 As Bitmap = Nothing
        Dim bmp2 As Bitmap = Nothing
        Try
            bmp1 = New Bitmap(path)
            bmp2 = New Bitmap(bmp1)
            bmp1.Dispose()
        Catch e As Exception
            LogError("Could not create bitmap from " & path & ".  " & e.Message)
        End Try
        Return bmp2
    End Function
    ''' <summary>
    ''' Checks byte-for-byte equality. Two Nothing arrays count as equal, exactly one Nothing counts
    ''' as different, and arrays of different lengths are different without comparing any bytes.
    ''' </summary>
    Friend Function CompareCovers(ByVal cover1 As Byte(), ByVal cover2 As Byte()) As Boolean
        If cover1 Is Nothing AndAlso cover2 Is Nothing Then Return True
        If cover1 IsNot Nothing AndAlso cover2 IsNot Nothing Then
            If cover1.Length = cover2.Length Then
                For j = 0 To cover1.Length - 1
                    If cover1(j) <> cover2(j) Then Return False
                Next
            Else
                Return False
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads the whole file into a new array. If anything fails, the error is logged and the
    ''' one-element array allocated at the start is returned instead of Nothing.
    ''' </summary>
    Friend Function BitmapByteArrayFromFile(ByVal path As String) As Byte()
        Dim rs(0) As Byte
        Try
            Dim fs As New FileStream(path, FileMode.Open, FileAccess.Read)
            Dim binaryReader As New BinaryReader(fs)
            Array.Resize(rs, binaryReader.BaseStream.Length)
            ' ReadBytes returns a fresh array, so the result of the resize above is replaced. The
            ' Long length converts to Integer, and a length too large for that throws and is
            ' caught below.
            rs = binaryReader.ReadBytes(binaryReader.BaseStream.Length)
            binaryReader.Close()
            fs.Close()
            Return rs
        Catch e As Exception
            LogError("Failed turning " & path & " to a byte array.  " & e.Message)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' Trims the path and adds a trailing backslash if it is missing, so callers can append file
    ''' names directly. An empty string is returned unchanged.
    ''' </summary>
    Private Function DirEndsInSlash(ByVal s As String) As String
        If s = "" Then Return s
        s = s.Trim
        If s.Substring(s.Length - 1) <> "\" Then s = s & "\"
        Return s
    End Function
    ''' <summary>
    ''' Writes one "name,value" line per setting to the given file, which is created or overwritten.
    ''' With no file name it writes to the open log instead, and it does nothing if no log is open.
    ''' </summary>
    Friend Sub ExportPreferences(Optional ByVal fn As String = "")
        Dim LogWriter As StreamWriter
        If fn <> "" Then LogWriter = New StreamWriter(fn) Else If logfile Is Nothing Then Exit Sub Else LogWriter = logfile
        LogWriter.WriteLine("Running version " & MajVersion & "." & MinVersion)
        LogWriter.WriteLine("checkForUpdates," & checkForUpdates.ToString)
        LogWriter.WriteLine("mooWhenDone," & mooWhenDone.ToString)
        LogWriter.WriteLine("disableArchive," & disableArchive.ToString)
        If formFont IsNot Nothing Then LogWriter.WriteLine("formFont, " & formFont.FontFamily.Name & ":" & formFont.Size)
        LogWriter.WriteLine("noConfirms," & noConfirms.ToString)
        LogWriter.WriteLine("shutSystemDownOnWrite," & shutSystemDownOnWrite.ToString)
        LogWriter.WriteLine("shutDownOnWrite," & shutDownOnWrite.ToString)
        LogWriter.WriteLine("autoCheckAll," & autoCheckAll.ToString)
        LogWriter.WriteLine("includeCommentInCheckAll," & includeCommentInCheckAll.ToString)
        LogWriter.WriteLine("enableVMCheck," & enableVMCheck.ToString)
        ' A comma separator is written as a backspace character, so the value does not clash with
        ' the comma that separates name from value.
        If peopleSepChar = "," Then LogWriter.WriteLine("peopleSepChar," & ControlChars.Back) Else LogWriter.WriteLine("peopleSepChar," & peopleSepChar)
        LogWriter.WriteLine("ellipsize," & ellipsize.ToString)
        LogWriter.WriteLine("dontEllipActors," & dontEllipActors.ToString)
        LogWriter.WriteLine("dontRemoveBrackets," & dontRemoveBrackets.ToString)
        LogWriter.WriteLine("iTunesSharing," & iTunesSharing.ToString)
        LogWriter.WriteLine("noTracks," & noTracks.ToString)
        LogWriter.WriteLine("dontUpdateTimestamp," & dontUpdateTimestamp.ToString)
        LogWriter.WriteLine("setCreationDate," & setCreationDate.ToString)
        LogWriter.WriteLine("minimizeToTray," & MainForm.minimizeToTray.ToString)
        LogWriter.WriteLine("WaitOnLongWrite," & waitOnHungThread.ToString)
        LogWriter.WriteLine("FileType," & defaultFileType)
        LogWriter.WriteLine("originalsInTrash," & originalsInTrash.ToString)
        LogWriter.WriteLine("originalsInDeleted," & originalsInDeleted.ToString)
        LogWriter.WriteLine("taggedDirTV," & taggedDirTV)
        LogWriter.WriteLine("taggedDirMovie," & taggedDirMovie)
        LogWriter.WriteLine("tagAndDeleteMovie," & tagAndDeleteMovie.ToString)
        LogWriter.WriteLine("tagAndDeleteTV," & tagAndDeleteTV.ToString)
        LogWriter.WriteLine("saveTaggedInDirMovie," & saveTaggedInDirMovie.ToString)
        LogWriter.WriteLine("saveTaggedInDirTV," & saveTaggedInDirTV.ToString)
        LogWriter.WriteLine("writeNFOFile," & writeNFOFile.ToString)
        LogWriter.WriteLine("writeVsMetaFile," & writeVsMetaFile.ToString)
        LogWriter.WriteLine("writeWDTVXML," & writeWDTVXMLFile.ToString)
        LogWriter.WriteLine("createPlexMatchFile," & createPlexMatchFile.ToString)
        LogWriter.WriteLine("camelCase," & camelCase.ToString)
        LogWriter.WriteLine("renameSRT," & renameSRT.ToString)
        LogWriter.WriteLine("setDirectorForiTunes," & setDirectorForiTunes.ToString)
        LogWriter.WriteLine("enableNetworkStreaming," & enableNetworkStreaming.ToString)
        LogWriter.WriteLine("XBMC," & XBMC.ToString)
        LogWriter.WriteLine("XBMCTVOnly," & XBMCTVOnly.ToString)
        LogWriter.WriteLine("XBMCNoTVDate," & XBMCNoTVDate.ToString)
        LogWriter.WriteLine("twoDigits," & twoDigits.ToString)
        LogWriter.WriteLine("ignoreTitleInFile," & ignoreTitleInFile.ToString)
        LogWriter.WriteLine("createKodiAttachment," & createKodiAttachment.ToString)
        LogWriter.WriteLine("replaceInvalidFileChars," & replaceInvalidFileChars.ToString)
        LogWriter.WriteLine("invalidFileCharReplacement," & invalidFileCharReplacement)
        LogWriter.WriteLine("clearQAfterWrite," & clearQAfterWrite)
        LogWriter.WriteLine("dontWriteCatID," & dontWriteCatID)
        LogWriter.WriteLine("dontReadData," & dontReadData)
        LogWriter.WriteLine("fileTagMovieFormat," & fileTagMovieFormat)
        LogWriter.WriteLine("fileTagTVShowFormat," & fileTagTVShowFormat)
        LogWriter.WriteLine("titleTagMovieFormat," & titleTagMovieFormat)
        LogWriter.WriteLine("titleTagTVShowFormat," & titleTagTVShowFormat)
        LogWriter.WriteLine("episodeTagTVShowFormat," & episodeTagTVShowFormat)
        LogWriter.WriteLine("fileTagMovie," & fileTagMovie.ToString)
        LogWriter.WriteLine("fileTagTVShow," & fileTagTVShow.ToString)
        LogWriter.WriteLine("titleTagMovie," & titleTagMovie.ToString)
        LogWriter.WriteLine("titleTagTVShow," & titleTagTVShow.ToString)
        LogWriter.WriteLine("episodeTagTVShow," & episodeTagTVShow)
        LogWriter.WriteLine("StringSubstitution," & stringSubstitution.ToString)
        ' Each replacement is written as key, vertical tab, value, and entries are separated by
        ' form feeds. A key whose replacement is empty is written alone.
        Dim sb = New Text.StringBuilder
        For Each s As String In replacementStrings.Keys
            If CStr(replacementStrings(s)) = "" Then
                sb.Append(s)
            Else
                sb.Append(s & ControlChars.VerticalTab & CStr(replacementStrings(s)))
            End If
            sb.Append(ControlChars.FormFeed)
        Next
        ' Removes the final form feed. If the builder is too short, a single space is written so
        ' the value is never empty.
        If sb.Length > 1 Then sb.Remove(sb.Length - 1, 1) Else sb.Append(" ")  'just in case it got emptied
        LogWriter.WriteLine("ReplacementStrings," & sb.ToString)
        LogWriter.WriteLine("linkShortToLong," & linkShortToLong.ToString)
        LogWriter.WriteLine("linkSeasonToDisc," & forceSeasonToDisc.ToString)
        LogWriter.WriteLine("forceLongToShort," & forceLongToShort.ToString)
        LogWriter.WriteLine("forceArtistsActors," & forceArtistsActors.ToString)
        LogWriter.WriteLine("dontWriteArtists," & dontWriteArtists.ToString)
        LogWriter.WriteLine("forceEpisodeTrack," & forceEpisodeTrack.ToString)
        LogWriter.WriteLine("forceShortToComment," & forceShortToComment.ToString)
        LogWriter.WriteLine("forceLongToComment," & forceLongToComment.ToString)
        LogWriter.WriteLine("forceLongToSubtitle," & forceLongToSubtitle.ToString)
        LogWriter.WriteLine("forceTVEpNameToSubtitle," & forceEpNameToSubtitle.ToString)
        LogWriter.WriteLine("forceTVEpNameToTitle," & forceEpNameToTitle.ToString)
        LogWriter.WriteLine("forceTVEpNameToShort," & forceTVEpNameToShort.ToString)
        LogWriter.WriteLine("forceShortToSubtitle," & forceShortToSubtitle.ToString)
        LogWriter.WriteLine("forceLongToSubtitle," & forceLongToSubtitle)
        LogWriter.WriteLine("forceShortToTVDesc," & forceShortToTVSeriesDesc.ToString)
        LogWriter.WriteLine("linkTVEpisodeToSortTitle," & linkTVEpisodeToSortTitle.ToString)
        LogWriter.WriteLine("forceTitleToSortTitle," & forceTitleToSortTitle.ToString)
        LogWriter.WriteLine("forceShownameToArtist," & forceShownameToArtist.ToString)
        LogWriter.WriteLine("TVRegExString," & TVRegExString)
        LogWriter.WriteLine("MovieRegExString," & MovieRegExString)
        sb = New Text.StringBuilder
        ' Removal strings are joined with underscores, the same separator used for the pattern
        ' lists.
        For Each s As String In TVRemovalStrings
            sb.Append(s & "_")
        Next
        ' Removes the trailing underscore. An empty list still writes its name with an empty
        ' value.
        If sb.Length > 1 Then LogWriter.WriteLine("TVRemovalString," & sb.Remove(sb.Length - 1, 1).ToString) Else LogWriter.WriteLine("TVRemovalString,")
        sb = New Text.StringBuilder
        For Each s As String In MovieRemovalStrings
            sb.Append(s & "_")
        Next
        If sb.Length > 1 Then LogWriter.WriteLine("MovieRemovalString," & sb.Remove(sb.Length - 1, 1).ToString) Else LogWriter.WriteLine("MovieRemovalString,")
        LogWriter.WriteLine("RemoveLeadingArticle," & stripArticlesForSort)
        LogWriter.WriteLine("stripInfo," & stripInfo.ToString)
        LogWriter.WriteLine("frameWidth720p," & frameWidth720p.ToString)
        LogWriter.WriteLine("frameWidth1280p," & frameWidth1280p.ToString)
        LogWriter.WriteLine("autoSearch," & autoSearch.ToString)
        LogWriter.WriteLine("syncMovieLibrary," & syncMovieLibrary.ToString)
        LogWriter.WriteLine("airedOverDVD," & airedOverDVD.ToString)
        LogWriter.WriteLine("getTVDB," & getTVDB.ToString)
        LogWriter.WriteLine("TVDBExactMatch," & tvdbExactMatch.ToString)
        LogWriter.WriteLine("getTMDB," & getTMDB.ToString)
        LogWriter.WriteLine("getiTunes," & getiTunes.ToString)
        LogWriter.WriteLine("dontMatchTViTunes," & dontMatchTViTunes.ToString)
        LogWriter.WriteLine("getTVMaze," & getTVMaze.ToString)
        LogWriter.WriteLine("sendToITunes," & sendToITunes.ToString)
        LogWriter.WriteLine("dateString," & dateString)
        LogWriter.WriteLine("filterSearchOnYear," & filterSearchOnYear.ToString)
        LogWriter.WriteLine("preferDateInNFO," & preferPremieredInNFO.ToString)
        LogWriter.WriteLine("kodiImageFilename," & kodiImageFilename.ToString)
        LogWriter.WriteLine("includeCharacterNameInActors," & includeCharacterNameInActors.ToString)
        ' The search order goes on one line with semicolons between entries, so the comma stays
        ' the only name/value separator.
        LogWriter.Write("searchOrder,")
        For x = 0 To searchOrder.Length - 1
            If x <> 0 Then LogWriter.Write(";")
            LogWriter.Write(searchOrder(x))
        Next
        LogWriter.WriteLine("")
        LogWriter.WriteLine("MMDirectory," & MMDirectory)
        LogWriter.WriteLine("LogfileDirectory," & logFileDirectory)
        LogWriter.WriteLine("resizeCover," & prefResizeCover.ToString)
        LogWriter.WriteLine("resizeCoverByPercentage," & prefResizeCoverByPercentage.ToString)
        LogWriter.WriteLine("resizeCoverPercentage," & prefResizeCoverPercentage.ToString)
        LogWriter.WriteLine("resizeCoverHeight," & prefResizeCoverHeight.ToString)
        LogWriter.WriteLine("resizeCoverWidth," & prefResizeCoverWidth.ToString)
        LogWriter.WriteLine("resizeCoverMaintainAspectRatio," & prefResizeCoverMaintainAspectRatio.ToString)
        LogWriter.WriteLine("useiTunesCoverArt," & useiTunesCoverArt.ToString)
        LogWriter.WriteLine("useGenericNames," & useGenericNames.ToString)
        LogWriter.WriteLine("useEpisodeCoverArt," & useEpisodeCoverArt.ToString)
        LogWriter.WriteLine("coversInAllLanguages," & coversInAllLanguages.ToString)
        LogWriter.WriteLine("checkForSquareCover," & checkForSquareCover.ToString)
        LogWriter.WriteLine("saveCoverImage," & saveCoverImage.ToString)
        LogWriter.WriteLine("Country," & searchCountry.countryAbbr)
        LogWriter.WriteLine("Language," & TVDBDefaultLanguage.name)
        ' Commas inside the ratings are changed to semicolons for the same reason.
        LogWriter.WriteLine("Ratings," & ratings.Replace(",", ";"))
        LogWriter.WriteLine("onlyUseFirstSource," & onlyUseFirstSource.ToString)
        LogWriter.WriteLine("dontWriteOnMultiple," & dontWriteOnMultiple.ToString)
        LogWriter.WriteLine("clearQAfterAUtotagWrite," & clearQAfterAutotagWrite.ToString)
        LogWriter.WriteLine("writeAfterAutoTag," & writeAfterAutoTag.ToString)
        LogWriter.WriteLine("exitOnAutoTag," & exitOnAutoTag.ToString)
        LogWriter.WriteLine("dontReplaceSearch," & dontReplaceSearch.ToString)
        LogWriter.WriteLine("enableDebug," & enableDebug.ToString)
        LogWriter.WriteLine("dontCreateChapter," & dontCreateChapter.ToString)
        LogWriter.WriteLine("iTunesSearchStarted," & iTunesSearchStarted.ToString)
        ' A blank line and a row of asterisks close the block, which marks where it ends when it
        ' is written into the log.
        LogWriter.WriteLine("")
        LogWriter.WriteLine("*******************************")
        ' Only a writer this method opened is closed; the shared log writer stays open for later
        ' logging.
        If fn <> "" Then LogWriter.Close()
    End Sub
End Module
