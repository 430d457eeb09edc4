' Reads a comma-separated preferences file line by line and copies each recognised setting into
' the shared module-level fields, plus a few objects such as MainForm, the font and the language
' record. Each line is split on commas; the first field picks a Select Case branch, and the second
' field is converted with CBool, CInt, TryParse or a custom split. Option Compare Text makes those
' key matches case-insensitive, so "CheckForUpdates" and "checkforupdates" both hit the same
' branch. When import is True, a fresh Preferences object is passed to ProcessPreferences after
' the whole file has been read.
Option Compare Text

Imports System.IO

Partial Module [Global]
    ''' <summary>
    ''' fn is the path of the preferences file. import relaxes the per-line field-count check and
    ''' triggers the ProcessPreferences call after the loop; when it is False, only settings fields
    ''' change.
    ''' </summary>
    Friend Sub ImportPreferences(ByVal fn As String, Optional ByVal import As Boolean = False)
        Dim preferences As String()
        Dim line As String
        ' Holds the parsed font size for the formFont branch; it is only meaningful after a
        ' successful Single.TryParse.
        Dim floatVal As Single ' Used by formfont override in *TESTING*
        Dim SRReader As StreamReader
        Dim FStream As Stream

        Try
            ' FileShare.ReadWrite lets the file be opened even while another handle has it open
            ' for writing. If opening fails, the method logs the error and returns before the
            ' loop, so no setting is changed.
            FStream = New FileStream(fn, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            SRReader = New StreamReader(FStream)
        Catch ex As Exception
            LogError("Could not open preference file: " & fn & ex.Message)
            Return
        End Try

        ' Declared outside the loop and never reset. Once one invalidFileCharReplacement value is
        ' rejected, any later line with that key in the same file is also rejected.
        Dim foundBadChar As Boolean
        Try
            While Not SRReader.EndOfStream
                line = SRReader.ReadLine
                preferences = line.Split(",")
                ' Outside import mode, a line must split into exactly two fields, so "key,value"
                ' passes and "key" or "key,a,b" is logged and skipped. Ratings lines are exempt
                ' from this check. In import mode no count is checked, so a one-field line that
                ' reaches a branch reading preferences(1) throws, and the outer Catch ends the
                ' read.
                If Not import AndAlso preferences(0) <> "Ratings" AndAlso preferences.Length <> 2 Then
                    LogStatus("Invalid line in preference file: " & line)
                    Continue While
                End If

                ' Keys with no matching Case fall through without effect. When a key appears twice
                ' in the file, the later line overwrites the earlier value because lines are
                ' applied in file order.
                Select Case preferences(0)
                    Case "checkForUpdates"
                        ' CBool accepts "True"/"False" text or numbers (zero is False). Any other
                        ' text throws an InvalidCastException, which jumps to the outer Catch and
                        ' stops processing all remaining lines.
                        checkForUpdates = CBool(preferences(1))
                    Case "mooWhenDone"
                        mooWhenDone = CBool(preferences(1))
                    Case "disableArchive"
                        disableArchive = CBool(preferences(1))
                    Case "formFont"
                        '*TESTING* Override for form Font
                        preferences = preferences(1).Split(":")
                        ' A size that does not parse is logged and the line is skipped, which
                        ' keeps the previous formFont.
                        If Not Single.TryParse(preferences(1), floatVal) Then
                            LogStatus(preferences(1) & " is not a valid single.")
                            Continue While
                        End If
                        formFont = New Font(preferences(0), floatVal)
                    Case "noConfirms"
                        noConfirms = CBool(preferences(1))
                    Case "shutSystemDownOnWrite"
                        shutSystemDownOnWrite = CBool(preferences(1))
                    Case "shutDownOnWrite"
                        shutDownOnWrite = CBool(preferences(1))
                    Case "autoCheckAll"
                        autoCheckAll = CBool(preferences(1))
                    Case "includeCommentInCheckAll"
                        includeCommentInCheckAll = CBool(preferences(1))
                    Case "enableVMCheck"
                        enableVMCheck = CBool(preferences(1))
                    Case "peopleSepChar"
                        ' A literal comma cannot be stored in the file because every line is split
                        ' on commas, so Chr(8) stands in for it. Any other value is used as the
                        ' separator as written.
                        If preferences(1) = Chr(8) Then
                            peopleSepChar = ","
                        Else
                            peopleSepChar = preferences(1)
                        End If
                    Case "ellipsize"
                        ellipsize = CBool(preferences(1))
                    Case "dontEllipActors"
                        dontEllipActors = CBool(preferences(1))
                    Case "dontRemoveBrackets"
                        dontRemoveBrackets = CBool(preferences(1))
                    Case "iTunesSharing"
                        iTunesSharing = CBool(preferences(1))
                    Case "noTracks"
                        noTracks = CBool(preferences(1))
                    Case "dontUpdateTimestamp"
                        dontUpdateTimestamp = CBool(preferences(1))
                    Case "setCreationDate"
                        setCreationDate = CBool(preferences(1))
                    Case "MinimizeToTray"
                        ' This setting is stored on MainForm rather than in a module field, so
                        ' MainForm must be usable when preferences are read.
                        MainForm.minimizeToTray = CBool(preferences(1))
                    Case "WaitOnLongWrite"
                        waitOnHungThread = CBool(preferences(1))
                    Case "clearQAfterWrite"
                        clearQAfterWrite = CBool(preferences(1))
                    Case "dontReadDataFromFile"
                        ' The keys "dontReadDataFromFile" and the later "dontReadData" both set
                        ' the same field, so either spelling in the file is honoured.
                        dontReadData = CBool(preferences(1))
                    Case "FileType"
                        defaultFileType = preferences(1)
                    Case "originalsInTrash"
                        originalsInTrash = CBool(preferences(1))
                    Case "originalsInDeleted"
                        originalsInDeleted = CBool(preferences(1))
                    Case "taggedDirTV"
                        ' Directory values pass through DirEndsInSlash before they are stored; the
                        ' same happens for MMDirectory and LogfileDirectory.
                        taggedDirTV = DirEndsInSlash(preferences(1))
                    Case "taggedDirMovie"
                        taggedDirMovie = DirEndsInSlash(preferences(1))
                    Case "tagAndDeleteMovie"
                        tagAndDeleteMovie = CBool(preferences(1))
                    Case "tagAndDeleteTV"
                        tagAndDeleteTV = CBool(preferences(1))
                    Case "saveTaggedInDirMovie"
                        saveTaggedInDirMovie = CBool(preferences(1))
                    Case "saveTaggedInDirTV"
                        saveTaggedInDirTV = CBool(preferences(1))
                    Case "writeNFOFile"
                        writeNFOFile = CBool(preferences(1))
                    Case "writeVsMetaFile"
                        writeVsMetaFile = CBool(preferences(1))
                    Case "writeWDTVXML"
                        writeWDTVXMLFile = CBool(preferences(1))
                    Case "createPlexMatchFile"
                        createPlexMatchFile = CBool(preferences(1))
                    Case "camelCase"
                        camelCase = CBool(preferences(1))
                    Case "renameSRT"
                        renameSRT = CBool(preferences(1))
                    Case "setDirectorForiTunes"
                        setDirectorForiTunes = CBool(preferences(1))
                    Case "enableNetworkStreaming"
                        enableNetworkStreaming = CBool(preferences(1))
                    Case "XBMC"
                        XBMC = CBool(preferences(1))
                    Case "XBMCTVOnly"
                        XBMCTVOnly = CBool(preferences(1))
                    Case "XBMCNoTVDate"
                        XBMCNoTVDate = CBool(preferences(1))
                    Case "twoDigits"
                        twoDigits = CBool(preferences(1))
                    Case "ignoreTitleInFile"
                        ignoreTitleInFile = CBool(preferences(1))
                    Case "createKodiAttachment"
                        createKodiAttachment = CBool(preferences(1))
                    Case "TVRegExString"
                        TVRegExString = preferences(1)
                    Case "MovieRegExString"
                        MovieRegExString = preferences(1)
                    Case "invalidFileCharReplacement"
                        Dim newChar As String = preferences(1)
                        ' Each character of the candidate is tested against the platform's invalid
                        ' file-name characters. For example, "_" is accepted, while a value
                        ' containing "/" or "?" is rejected on Windows. An empty value contains
                        ' none of them and is accepted.
                        Dim InvalidChars() As Char = System.IO.Path.GetInvalidFileNameChars()
                        Dim test As String = newChar
                        For Each invalidChar As Char In InvalidChars
                            If test.Contains(invalidChar) Then
                                LogStatus(test & " is not a valid character for use in a filename.")
                                foundBadChar = True
                                Exit For
                            End If
                        Next
                        ' On rejection the earlier replacement value stays in place.
                        If Not foundBadChar Then
                            invalidFileCharReplacement = test
                        End If

                    Case "dontWriteCatID"
                        dontWriteCatID = CBool(preferences(1))
                    Case "dontReadData"
                        dontReadData = CBool(preferences(1))
                    Case "fileTagMovieFormat"
                        fileTagMovieFormat = preferences(1)
                    Case "fileTagTVShowFormat"
                        fileTagTVShowFormat = preferences(1)
                    Case "titleTagMovieFormat"
                        titleTagMovieFormat = preferences(1)
                    Case "titleTagTVShowFormat"
                        titleTagTVShowFormat = preferences(1)
                    Case "episodeTagTVShowFormat"
                        episodeTagTVShowFormat = preferences(1)
                    Case "fileTagMovie"
                        fileTagMovie = CBool(preferences(1))
                    Case "fileTagTVShow"
                        fileTagTVShow = CBool(preferences(1))
                    Case "titleTagMovie"
                        titleTagMovie = CBool(preferences(1))
                    Case "titleTagTVShow"
                        titleTagTVShow = CBool(preferences(1))
                    Case "episodeTagTVShow"
                        episodeTagTVShow = CBool(preferences(1))
                    Case "StringSubstitution"
                        stringSubstitution = CBool(preferences(1))
                    Case "ReplacementStrings"
                        ' An empty value leaves the existing replacementStrings table untouched.
                        ' Otherwise the table is rebuilt from scratch, so entries not in the file
                        ' are dropped.
                        If preferences(1) <> "" Then
                            ' Chr(12) separates pairs and Chr(11) separates a pair's search text
                            ' from its replacement. For example, "a"+Chr(11)+"b"+Chr(12)+"c"
                            ' yields {a→b, c→""}, because a pair with no Chr(11) maps to an empty
                            ' string. Hashtable.Add throws on a repeated search text, which ends
                            ' the read through the outer Catch.
                            preferences = preferences(1).Split(Chr(12))
                            replacementStrings = New Hashtable
                            For Each item As String In preferences
                                Dim subArray() As String = item.Split(Chr(11))
                                If subArray.Length = 1 Then
                                    replacementStrings.Add(subArray(0), "")
                                Else
                                    replacementStrings.Add(subArray(0), subArray(1))
                                End If
                            Next
                        End If
                    Case "linkShortToLong"
                        linkShortToLong = CBool(preferences(1))
                    Case "linkSeasonToDisc"
                        ' Several file keys map to differently named fields, such as
                        ' linkSeasonToDisc to forceSeasonToDisc and WaitOnLongWrite to
                        ' waitOnHungThread. The file key and the field must be kept apart when
                        ' renaming either one.
                        forceSeasonToDisc = CBool(preferences(1))
                    Case "forceLongToShort"
                        forceLongToShort = CBool(preferences(1))
                    Case "forceArtistsActors"
                        forceArtistsActors = CBool(preferences(1))
                    Case "dontWriteArtists"
                        dontWriteArtists = CBool(preferences(1))
                    Case "forceEpisodeTrack"
                        forceEpisodeTrack = CBool(preferences(1))
                    Case "forceShortToComment"
                        forceShortToComment = CBool(preferences(1))
                    Case "forceLongToComment"
                        forceLongToComment = CBool(preferences(1))
                    Case "forceTVEpNameToSubtitle"
                        forceEpNameToSubtitle = CBool(preferences(1))
                    Case "forceTVEpNameToTitle"
                        forceEpNameToTitle = CBool(preferences(1))
                    Case "forceTVEpNameToShort"
                        forceTVEpNameToShort = CBool(preferences(1))
                    Case "forceShortToSubtitle"
                        forceShortToSubtitle = CBool(preferences(1))
                    Case "forceLongToSubtitle"
                        forceLongToSubtitle = CBool(preferences(1))
                    Case "forceShortToTVDesc"
                        forceShortToTVSeriesDesc = CBool(preferences(1))
                    Case "linkTVEpisodeToSortTitle"
                        linkTVEpisodeToSortTitle = CBool(preferences(1))
                    Case "forceTitleToSortTitle"
                        forceTitleToSortTitle = CBool(preferences(1))
                    Case "forceShownameToArtist"
                        forceShownameToArtist = CBool(preferences(1))
                    Case "TVRegExString"
                        TVRegExString = preferences(1)
                    Case "MovieRegExString"
                        MovieRegExString = preferences(1)
                    Case "TVRemovalString"
                        ' The list is rebuilt on each such line, and its entries are the value
                        ' split on "_". For example, "720p_x264" gives two entries, and an empty
                        ' value gives a single empty entry. The loop reuses the line variable,
                        ' which is harmless because the next iteration reads a fresh line into it.
                        TVRemovalStrings = New List(Of String)
                        Dim splitters() As String = preferences(1).Split("_")
                        For Each line In splitters
                            TVRemovalStrings.Add(line)
                        Next
                    Case "MovieRemovalString"
                        MovieRemovalStrings = New List(Of String)
                        Dim splitters() As String = preferences(1).Split("_")
                        For Each line In splitters
                            MovieRemovalStrings.Add(line)
                        Next
                    Case "stripInfo"
                        stripInfo = CBool(preferences(1))
                    Case "RemoveLeadingArticle"
                        stripArticlesForSort = CBool(preferences(1))
                    Case "useEpisodeNameOverNumber"
                        useEpisodeNameOverNumber = CBool(preferences(1))
                    Case "frameWidth720p"
                        ' When parsing fails, the previous setting is kept.
                        Dim width720 As Integer
                        If Integer.TryParse(preferences(1), width720) Then
                            frameWidth720p = width720
                        Else
                            LogError("Invalid value for frameWidth720p: " & preferences(1))
                        End If
                    Case "frameWidth1280p"
                        ' Follows the same rule as frameWidth720p: unparsable text is logged and
                        ' the previous width is kept.
                        Dim width1280 As Integer
                        If Integer.TryParse(preferences(1), width1280) Then
                            frameWidth1280p = width1280
                        Else
                            LogError("Invalid value for frameWidth1280p: " & preferences(1))
                        End If
                    Case "autoSearch"
                        autoSearch = CBool(preferences(1))
                    Case "syncMovieLibrary"
                        syncMovieLibrary = CBool(preferences(1))
                    Case "airedOverDVD"
                        airedOverDVD = CBool(preferences(1))
                    Case "getTVDB"
                        getTVDB = CBool(preferences(1))
                    Case "TVDBExactMatch"
                        tvdbExactMatch = CBool(preferences(1))
                    Case "getTMDB"
                        getTMDB = CBool(preferences(1))
                    Case "getiTunes"
                        getiTunes = CBool(preferences(1))
                    Case "dontMatchTViTunes"
                        dontMatchTViTunes = CBool(preferences(1))
                    Case "getTVMaze"
                        getTVMaze = CBool(preferences(1))
                    Case "sendToITunes"
                        ' AttachToITunes runs only on a change from off to on, and it runs before
                        ' the flag is updated. A value of True read while sendToITunes is already
                        ' True does not attach again.
                        If Not sendToITunes AndAlso CBool(preferences(1)) Then AttachToITunes()
                        sendToITunes = CBool(preferences(1))
                    Case "dateString"
                        dateString = preferences(1)
                    Case "filterSearchOnYear"
                        filterSearchOnYear = CBool(preferences(1))
                    Case "preferDateInNFO"
                        preferPremieredInNFO = CBool(preferences(1))
                    Case "includeCharacterNameInActors"
                        includeCharacterNameInActors = CBool(preferences(1))
                    Case "kodiImageFilename"
                        kodiImageFilename = CBool(preferences(1))
                    Case "MMDirectory"
                        MMDirectory = DirEndsInSlash(preferences(1))
                    Case "LogfileDirectory"
                        logFileDirectory = DirEndsInSlash(preferences(1))
                    Case "searchOrder"
                        ' Entries are separated by ";". Their count must equal the length of the
                        ' existing searchOrder array, otherwise the whole line is ignored.
                        Dim orderString() As String = preferences(1).Split(";") 'Split to save to searchOrder
                        If orderString.Length <> searchOrder.Length Then
                            LogStatus("More searchorder item in preferences than expected.")
                            Continue While
                        End If
                        ' j tracks the next slot to fill, separately from i, so non-numeric
                        ' entries are skipped without leaving gaps. For example, with three slots,
                        ' "2;x;1" sets searchOrder(0)=2 and searchOrder(1)=1, and slot 2 keeps its
                        ' previous value.
                        Dim j As Integer
                        For i = 0 To orderString.Length - 1
                            If Not IsNumeric(orderString(i)) Then
                                LogStatus("Bad value in searchorder = " & orderString(i))
                                Continue For
                            End If
                            searchOrder(j) = CInt(orderString(i))
                            j += 1
                        Next
                    Case "resizeCover"
                        prefResizeCover = CBool(preferences(1))
                    Case "resizeCoverByPercentage"
                        prefResizeCoverByPercentage = CBool(preferences(1))
                    Case "resizeCoverPercentage"
                        ' CInt throws on non-numeric text here and in the next two cases. Unlike
                        ' the frameWidth branches, this ends the read through the outer Catch
                        ' instead of skipping one line.
                        prefResizeCoverPercentage = CInt(preferences(1))
                    Case "resizeCoverHeight"
                        prefResizeCoverHeight = CInt(preferences(1))
                    Case "resizeCoverWidth"
                        prefResizeCoverWidth = CInt(preferences(1))
                    Case "resizeCoverMaintainAspectRatio"
                        prefResizeCoverMaintainAspectRatio = CBool(preferences(1))
                    Case "useEpisodeCoverArt"
                        useEpisodeCoverArt = CBool(preferences(1))
                    Case "coversInAllLanguages"
                        coversInAllLanguages = CBool(preferences(1))
                    Case "saveCoverImage"
                        saveCoverImage = CBool(preferences(1))
                    Case "useGenericNames"
                        useGenericNames = CBool(preferences(1))
                    Case "useiTunesCoverArt"
                        useiTunesCoverArt = CBool(preferences(1))
                    Case "checkForSquareCover"
                        checkForSquareCover = CBool(preferences(1))
                    Case "Country"
                        ' Only the abbreviation is replaced; the rest of the searchCountry record
                        ' is left as it was.
                        searchCountry.countryAbbr = preferences(1)
                    Case "Language"
                        ' The language is looked up by its display name in LanguageCodes, and its
                        ' code is copied only when a name matches. The name and Code6292 are
                        ' always set from the value after the loop, so an unmatched name still
                        ' changes those two fields but keeps the old code.
                        For Each code As ISOCode In LanguageCodes
                            If code.name = preferences(1) Then
                                TVDBDefaultLanguage.code = code.code
                                TVDBDefaultLanguage.Code6292 = NameTo6292Code(TVDBDefaultLanguage.name)
                                Exit For
                            End If
                        Next
                        TVDBDefaultLanguage.name = preferences(1)
                        TVDBDefaultLanguage.Code6292 = NameTo6292Code(preferences(1))
                    Case "Ratings"
                        ' Semicolons in the stored value become commas, since commas cannot appear
                        ' inside a field of this comma-split file.
                        ratings = preferences(1).Replace(";", ",")
                    Case "onlyUseFirstSource"
                        onlyUseFirstSource = CBool(preferences(1))
                    Case "dontWriteOnMultiple"
                        dontWriteOnMultiple = CBool(preferences(1))
                    Case "clearQAfterAutotagWrite"
                        clearQAfterAutotagWrite = CBool(preferences(1))
                    Case "writeAfterAutoTag"
                        writeAfterAutoTag = CBool(preferences(1))
                    Case "exitOnAutoTag"
                        exitOnAutoTag = CBool(preferences(1))
                End Select
            End While

            ' This runs only after every line has been applied, so ProcessPreferences receives a
            ' new Preferences instance once the module fields already hold the imported values.
            If import Then
                Dim p As New Preferences
                ProcessPreferences(p, True)
            End If

        Catch ex As Exception
            ' Any conversion or parsing exception inside the loop lands here. Settings applied
            ' before the failing line remain in effect, and later lines are not read.
            LogStatus(My.Resources.LA_Strings.LA_String119 & fn & ex.Message)
        Finally
            ' Closing the StreamReader also closes the FileStream beneath it, so the file handle
            ' is released on both the success path and the error path.
            SRReader.Close()
        End Try

    End Sub

End Module
