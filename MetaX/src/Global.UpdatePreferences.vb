' Loads stored preferences into module-level variables and shows them on the options form, and
' separately seeds first-run defaults. UpdatePreferences passes checkbox, flag and setting-name
' sets to UpdateSinglePref, then reads numeric, string, font and list settings with VB's
' GetSetting. On an empty or unparsable entry it either falls back to a fixed value or keeps the
' earlier one. When usingPrefFile is set, the registry-only strings and lists are skipped, and
' values already in memory are resolved against the lookup tables. SetDefaultPreferences fills the
' same variables and saves some of them in the underscore- and comma-joined formats that
' UpdatePreferences parses back. Under Option Compare Text, every =, <> and Select Case string
' test here ignores case.
Option Compare Text

Partial Module [Global]
    ' these are the preferences returned from the options form

    ' non-boolean preferences

    Friend Sub UpdatePreferences(ByVal p As Preferences)

        ' Each call passes a form checkbox, its flag, the name of its stored setting and a
        ' Boolean, which is False up to clearQAfterWrite. Setting names often differ from variable
        ' names, as in cbForceSeasonToDisc, forceSeasonToDisc and "linkSeasonToDisc".
        UpdateSinglePref(p.cbMooWhenDone, mooWhenDone, "mooWhenDone", False)
        UpdateSinglePref(p.cbCheckAll, autoCheckAll, "AutoCheckAll", False)
        UpdateSinglePref(p.cbIncludeCommentInCheckAll, includeCommentInCheckAll, "includeCommentInCheckAll", False)
        UpdateSinglePref(p.cbVMCheck, enableVMCheck, "enableVMCheck", False)
        UpdateSinglePref(p.cbOnlyUseFirstSource, onlyUseFirstSource, "onlyUseFirstSource", False)
        UpdateSinglePref(p.cbDontWriteOnMultiple, dontWriteOnMultiple, "dontWriteOnMultiple", False)
        UpdateSinglePref(p.cbClearQAfterAutotagWrite, clearQAfterAutotagWrite, "clearQAfterAutotagWrite", False)
        UpdateSinglePref(p.cbWriteAfterAutoTag, writeAfterAutoTag, "writeAfterAutoTag", False)
        UpdateSinglePref(p.cbXBMC, XBMC, "XBMC", False)
        UpdateSinglePref(p.cbXBMCOnlyTV, XBMCTVOnly, "XBMCTVOnly", False)
        UpdateSinglePref(p.cbXMBCNoTVDate, XBMCNoTVDate, "XBMCNoTVDate", False)
        ' This flag is a field on the main form's default instance reached through My.Forms, not a
        ' variable in this module.
        UpdateSinglePref(p.cbMinimizeToTray, My.Forms.MainForm.minimizeToTray, "MinimizeToTray", False)
        UpdateSinglePref(p.cbWriteNFO, writeNFOFile, "WriteNFO", False)
        UpdateSinglePref(p.cbWriteVsMeta, writeVsMetaFile, "WriteVsMetaFile", False)
        UpdateSinglePref(p.cbWritePlexHint, createPlexMatchFile, "createPlexMatchFile", False)
        UpdateSinglePref(p.cbWriteKodi, createKodiAttachment, "createKodiAttachment", False)
        UpdateSinglePref(p.cbWriteWDTVXML, writeWDTVXMLFile, "WriteWDTVXML", False)
        UpdateSinglePref(p.cbDontReadData, dontReadData, "dontReadData", False)
        UpdateSinglePref(p.cbDontUpdateTimestamp, dontUpdateTimestamp, "DontUpdateTimestamp", False)
        UpdateSinglePref(p.cbLinkSortTitle, linkTVEpisodeToSortTitle, "LinkTVEpisodeToSortTitle", False)
        UpdateSinglePref(p.cbEpNameToSubtitle, forceEpNameToSubtitle, "forceTVEpNameToSubtitle", False)
        UpdateSinglePref(p.cbEpNameToTitle, forceEpNameToTitle, "forceTVEpNameToTitle", False)
        UpdateSinglePref(p.cbLinkTitletoSortTitle, forceTitleToSortTitle, "forceTitleToSortTitle", False)
        UpdateSinglePref(p.cbDontWriteCatID, dontWriteCatID, "dontWriteCatID", False)
        UpdateSinglePref(p.cbSetCreation, setCreationDate, "SetCreationDate", False)
        UpdateSinglePref(p.cbWarnOnNotSquare, checkForSquareCover, "checkForSquareCover", False)
        UpdateSinglePref(p.cbExitAfterAutoTag, exitOnAutoTag, "ExitAfterAutoTag", False)
        UpdateSinglePref(p.cbDisableArchiving, disableArchive, "disableArchive", False)
        UpdateSinglePref(p.cbLinkArtistsActors, forceArtistsActors, "linkArtistsActors", False)
        UpdateSinglePref(p.cbDontWriteArtists, dontWriteArtists, "dontWriteArtists", False)
        UpdateSinglePref(p.cbForceShowToArtist, forceShownameToArtist, "forceShowToArtist", False)
        UpdateSinglePref(p.cbLinkEpisodetoTrack, forceEpisodeTrack, "linkEpisodeTrack", False)
        UpdateSinglePref(p.cbForceSeasonToDisc, forceSeasonToDisc, "linkSeasonToDisc", False)
        UpdateSinglePref(p.cbShortToLong, linkShortToLong, "linkShortToLong", False)
        UpdateSinglePref(p.cbForceLongToShort, forceLongToShort, "ForceLongToShort", False)
        UpdateSinglePref(p.cbForceTVEpToShort, forceTVEpNameToShort, "ForceTVEpNameToShort", False)
        UpdateSinglePref(p.cbShortToComment, forceShortToComment, "linkShortToComment", False)
        UpdateSinglePref(p.cbForceShortToTVSeriesDesc, forceShortToTVSeriesDesc, "ForceShortToTVDesc", False)
        UpdateSinglePref(p.cbLongToComment, forceLongToComment, "linkLongToComment", False)
        UpdateSinglePref(p.cbForceShortToSubtitle, forceShortToSubtitle, "linkShortToSubtitle", False)
        UpdateSinglePref(p.cbForceLongToSubtitle, forceLongToSubtitle, "linkLongToSubtitle", False)
        UpdateSinglePref(p.cbTrash, originalsInTrash, "originalsInTrash", False)
        UpdateSinglePref(p.cbOriginalsInDeleted, originalsInDeleted, "originalsInDeleted", False)
        UpdateSinglePref(p.cbCamelCase, camelCase, "camelCase", False)
        UpdateSinglePref(p.cbAutoSearch, autoSearch, "AutoSearch", False)
        UpdateSinglePref(p.cbStripInfo, stripInfo, "stripInfo", False)
        UpdateSinglePref(p.cbPreferDateInNFO, preferPremieredInNFO, "preferDateInNFO", False)
        UpdateSinglePref(p.cbUseEpNameOverNumber, useEpisodeNameOverNumber, "useEpisodeNameOverNumber", False)
        UpdateSinglePref(p.cbStripArticlesForSort, stripArticlesForSort, "stripLeadingArticle", False)
        UpdateSinglePref(p.cbUseiTunesCover, useiTunesCoverArt, "UseiTunesCoverArt", False)
        UpdateSinglePref(p.cbFilterSearchOnYear, filterSearchOnYear, "filterSearchOnYear", False)
        UpdateSinglePref(p.cbUseGenericNames, useGenericNames, "UseGenericNames", False)
        UpdateSinglePref(p.cbKodiFilename, kodiImageFilename, "kodiImageFilename", False)
        UpdateSinglePref(p.cbIncludeCharacterName, includeCharacterNameInActors, "includeCharacterNameInActors", False)
        UpdateSinglePref(p.cbSaveCover, saveCoverImage, "SaveCover", False)
        UpdateSinglePref(p.cbSendToITunes, sendToITunes, "SendToITunes", False)
        UpdateSinglePref(p.cbNoiTunesMatchTV, dontMatchTViTunes, "dontMatchiTunes", False)
        UpdateSinglePref(p.cbAiredOverDVD, airedOverDVD, "AiredOverDVD", False)
        UpdateSinglePref(p.cbMovies, fileTagMovie, "tagMovie", False)
        UpdateSinglePref(p.cbTVShow, fileTagTVShow, "tagTVShow", False)
        UpdateSinglePref(p.cbInvalidChars, replaceInvalidFileChars, "replaceInvalidFileChars", False)
        UpdateSinglePref(p.cbTitleMovies, titleTagMovie, "titleTagMovie", False)
        UpdateSinglePref(p.cbTitleTV, titleTagTVShow, "titleTagTVShow", False)
        UpdateSinglePref(p.cbEpisodeTitleTagging, episodeTagTVShow, "episodeTagTVShow", False)
        UpdateSinglePref(p.cbGetiTunes, getiTunes, "GetiTunes", False)
        UpdateSinglePref(p.cbTMDB, getTMDB, "GetTMDB", False)
        UpdateSinglePref(p.cbTVDB, getTVDB, "GetTVDB", False)
        UpdateSinglePref(p.cbTVDBExactMatch, tvdbExactMatch, "TVDBExactMatch", False)
        UpdateSinglePref(p.cbTVMaze, getTVMaze, "GetTVMaze", False)
        UpdateSinglePref(p.cbConfirmations, noConfirms, "NoConfirms", False)
        UpdateSinglePref(p.cbUseEpisodeCover, useEpisodeCoverArt, "useEpisodeCoverArt", False)
        UpdateSinglePref(p.cbCoversInAllLanguages, coversInAllLanguages, "coversInAllLanguages", False)
        UpdateSinglePref(p.cbEllipsize, ellipsize, "Ellipsize", False)
        UpdateSinglePref(p.cbDontEllipActors, dontEllipActors, "DontEllipsizeActors", False)
        UpdateSinglePref(p.cbDontRemoveBrackets, dontRemoveBrackets, "DontRemoveBrackets", False)
        UpdateSinglePref(p.cbNoTracks, noTracks, "NoTracks", False)
        UpdateSinglePref(p.cbiTunesSharing, iTunesSharing, "iTunesSharing", False)
        UpdateSinglePref(p.cbDirectorForiTunes, setDirectorForiTunes, "setDirectorForiTunes", False)
        UpdateSinglePref(p.cbShutdownSystemOnWrite, shutSystemDownOnWrite, "ShutSystemDownOnWrite", False)
        UpdateSinglePref(p.cbShutdownMetaXAfterWrite, shutDownOnWrite, "ShutDownOnWrite", False)
        UpdateSinglePref(p.cbMovieLibrary, syncMovieLibrary, "SyncMovieLibrary", False)
        UpdateSinglePref(p.cbTaggedDirMovie, saveTaggedInDirMovie, "SaveTaggedInDirMovie", False)
        UpdateSinglePref(p.cbTaggedDirTV, saveTaggedInDirTV, "SaveTaggedInDirTV", False)
        UpdateSinglePref(p.cbTagAndDeleteMovie, tagAndDeleteMovie, "TagAndDeleteMovie", False)
        UpdateSinglePref(p.cbTagAndDeleteTV, tagAndDeleteTV, "TagAndDeleteTV", False)
        UpdateSinglePref(p.cbStringSubstitution, stringSubstitution, "StringSubstitution", False)
        UpdateSinglePref(p.cbTwoDigits, twoDigits, "twoDigits", False)
        UpdateSinglePref(p.cbIgnoreTitleInFile, ignoreTitleInFile, "ignoreTitleInFile", False)
        UpdateSinglePref(p.cbRenameSRT, renameSRT, "renameSRT", False)
        UpdateSinglePref(p.cbNetworkStream, enableNetworkStreaming, "enableNetworkStreaming", False)
        UpdateSinglePref(p.cbWaitOnHungThread, waitOnHungThread, "waitOnHungThread", False)
        UpdateSinglePref(p.cbClearQAfterWrite, clearQAfterWrite, "clearQAfterWrite", False)
        ' From here to the end of the list, the ten show… entries are the only ones that pass True
        ' as the last argument.
        UpdateSinglePref(p.cbShowArchive, showArchive, "showArchive", True)
        UpdateSinglePref(p.cbShowAutotag, showAutotag, "showAutotag", True)
        UpdateSinglePref(p.cbShowCheckAll, showCheckAll, "showCheckAll", True)
        UpdateSinglePref(p.cbShowCopy, showCopy, "showCopy", True)
        UpdateSinglePref(p.cbShowFrameGrabber, showFrameGrabber, "showFrameGrabber", True)
        UpdateSinglePref(p.cbShowIMDB, showIMDB, "showIMDB", True)
        UpdateSinglePref(p.cbShowOpenFile, showOpenFile, "showOpenFile", True)
        UpdateSinglePref(p.cbShowPresets, showPresets, "showPresets", True)
        UpdateSinglePref(p.cbShowWatch, showWatch, "showWatch", True)
        UpdateSinglePref(p.cbShowWrite, showWrite, "showWrite", True)

        ' An empty entry leaves menuItemSize at its earlier value. A non-numeric one such as "abc"
        ' makes TryParse write 0, so the reset to 68 is what keeps it from staying 0.
        Dim s As String = GetSetting(sectionName, "menuItemSize")
        If s <> "" Then
            If Not Integer.TryParse(s, menuItemSize) Then
                LogError("Invalid value for menuItemSize in registry: " & s)
                menuItemSize = 68
            End If
        End If
        ' NumericUpDown.Value throws for numbers outside the control's Minimum and Maximum, so
        ' menuItemSize must lie in that range.
        p.nudMenuSize.Value = menuItemSize

        ' Unlike menuItemSize, an empty entry does not keep the earlier value. Both empty and
        ' unparsable entries end as 1280, so "abc" gives 1280 and "1366" gives 1366.
        s = GetSetting(sectionName, "frameWidth720p")
        If s = "" Then
            frameWidth720p = 1280
        Else
            If Not Integer.TryParse(s, frameWidth720p) Then
                LogError("Invalid value for frameWidth720p: " & s)
                frameWidth720p = 1280
            End If
        End If
        p.tbFrameWidth720p.Text = frameWidth720p.ToString

        ' Same rule as the 720p width, with 1920 as the fallback.
        s = GetSetting(sectionName, "frameWidth1280p")
        If s = "" Then
            frameWidth1280p = 1920
        ElseIf s <> "" Then
            If Not Integer.TryParse(s, frameWidth1280p) Then
                LogError("Invalid value for frameWidth1280p: " & s)
                frameWidth1280p = 1920
            End If
        End If
        p.tbFrameWidth1280p.Text = frameWidth1280p.ToString

        Dim tempCountryRating As CountryRating
        ' Registry-only values are read only without a preferences file. Otherwise the search
        ' country and ratings string already in memory are resolved in the Else branch.
        If Not usingPrefFile Then
            TVRegExString = GetSetting(sectionName, "regexEpisode")
            MovieRegExString = GetSetting(sectionName, "MovieRegexEpisode")
            ' The list is replaced rather than appended to, so repeated loads don't accumulate
            ' entries. The stored text joins entries with underscores: "1080p_720p_Blu-ray" gives
            ' three entries, "a__b" gives two because empty pieces are skipped, and an empty
            ' setting gives an empty list.
            TVRemovalStrings = New List(Of String)
            s = GetSetting(sectionName, "TVRemovalString")
            For Each s1 As String In (s.Split("_"c))
                s = s1
                If s <> "" Then TVRemovalStrings.Add(s)
            Next

            ' Same underscore format and empty-piece rule as the TV list.
            MovieRemovalStrings = New List(Of String)
            s = GetSetting(sectionName, "MovieRemovalString")
            For Each s1 As String In (s.Split("_"c))
                s = s1
                If s <> "" Then MovieRemovalStrings.Add(s)
            Next

            ' These take the stored text as is, so a missing entry sets them to an empty string
            ' instead of keeping a prior value.
            taggedDirMovie = GetSetting(sectionName, "TaggedDirMovie")
            taggedDirTV = GetSetting(sectionName, "TaggedDirTV")
            MMDirectory = GetSetting(sectionName, "MMDirectory")
            ' dateString, by contrast, changes only when a non-empty value is stored.
            s = GetSetting(sectionName, "dateString")
            If s <> "" Then dateString = s

            logFileDirectory = GetSetting(sectionName, "LogfileDirectory")
            peopleSepChar = GetSetting(sectionName, "PeopleSepChar")
            ' The comma fallback matches the separator SetDefaultPreferences saves.
            If peopleSepChar = "" Then peopleSepChar = ","

            ' Only values below 256 reach CByte, so a stored 300
            ' is ignored instead of overflowing the Byte. MLFlag keeps its earlier value whenever
            ' the entry is absent, non-numeric or too large. IsNumeric also accepts fractions,
            ' which CInt and CByte round, so "12.6" stores 13.
            s = GetSetting(sectionName, "FlagByte")
            If Not s Is Nothing AndAlso IsNumeric(s) Then
                If CInt(s) < 256 Then MLFlag = CByte(s)
            End If

            ' A stored code goes through GetSearchCountry. With none stored, the first
            ' searchCountries entry is used, the same choice SetDefaultPreferences makes.
            s = GetSetting(sectionName, "Amazon")
            If s <> "" Then
                searchCountry = GetSearchCountry(s)
            Else
                searchCountry = searchCountries(0)
            End If

            ' The entry is a comma-separated list of rating abbreviations. Each one
            ' GetCountryRatings finds is moved from lbRatings to lbChosenRatings, and lookups that
            ' yield no name are skipped. Matching ignores case, so an abbreviation stored in
            ' either case still resolves.
            s = GetSetting(sectionName, "Ratings")
            For Each s1 As String In s.Split(","c)
                s = s1
                tempCountryRating = GetCountryRatings(s)
                If Not tempCountryRating.name Is Nothing Then
                    p.lbChosenRatings.Items.Add(tempCountryRating)
                    p.lbRatings.Items.Remove(tempCountryRating)
                End If
            Next
        Else ' using prefs file
            ' searchCountry already holds a value here. It is replaced by what GetSearchCountry
            ' returns for its own countryAbbr.
            searchCountry = GetSearchCountry(searchCountry.countryAbbr)
            Dim chosenRating As CountryRating
            ' ratings is the comma-separated string held in memory, not a registry entry. Its
            ' entries move between the two lists by the same rule as the registry branch.
            For Each s1 As String In ratings.Split(","c)
                s = s1
                chosenRating = GetCountryRatings(s)
                If Not chosenRating.name Is Nothing Then
                    p.lbChosenRatings.Items.Add(chosenRating)
                    p.lbRatings.Items.Remove(chosenRating)
                End If
            Next
        End If

        ' Only a non-empty stored value replaces the current replacement text.
        s = GetSetting(sectionName, "invalidFileCharReplacement")
        If s <> "" Then invalidFileCharReplacement = s

        s = GetSetting(sectionName, "formFont")
        If s <> "" Then
            ' The entry holds a font family and a point size separated by a colon, so "name:9.5"
            ' builds a 9.5-point font of that family.
            Dim ff() As String = s.Split(":"c)
            Dim tempSingle As Single

            ' An unparsable size is only logged, and formFont keeps its earlier value. A size
            ' under 5, such as "name:4", is logged and its stored entry deleted so it is not read
            ' again. Sizes of 5 or more build the new font.
            If Not Single.TryParse(ff(1), tempSingle) Then
                LogError(ff(1) & " is not a valid single.")
            ElseIf tempSingle < 5 Then
                LogError(CStr(tempSingle) & " is too small a value, ignored.")
                DeleteSetting(sectionName, "formfont")
            Else
                formFont = New Font(ff(0), tempSingle)
            End If
        End If

        s = GetSetting(sectionName, "checkDays")
        ' A missing or non-numeric entry keeps the current checkForUpdatesDays. A fraction is
        ' rounded by CInt, so "7.4" gives 7.
        If s <> "" AndAlso IsNumeric(s) Then checkForUpdatesDays = CInt(s)

        defaultFileType = GetSetting(sectionName, "defaultFileType")
        ' A missing entry means "Prompt". Because comparison ignores case, "movie" still selects
        ' the Movie button. A value matching none of the five cases leaves the radio buttons
        ' untouched, while defaultFileType keeps the unmatched text.
        If defaultFileType = "" Then defaultFileType = "Prompt"
        Select Case defaultFileType
            Case "Prompt" : p.rbtnPrompt.Checked = True
            Case "Movie" : p.rbtnMovie.Checked = True
            Case "TV Show" : p.rbtnTV.Checked = True
            Case "Home Video" : p.rbtnHomeVideo.Checked = True
            Case "Music Video" : p.rbtnMusic.Checked = True
        End Select

    End Sub

    ''' <summary>
    ''' Linear search of countryRatings by abbreviation, ignoring case. If abbreviations repeat, the
    ''' first match wins. With no match it returns Nothing, which the callers above detect by
    ''' testing name.
    ''' </summary>
    Friend Function GetCountryRatings(s As String) As CountryRating
        For Each country As CountryRating In countryRatings
            If country.abbr = s Then Return country
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Seeds first-run values in memory and writes some of them to the registry section. getiTunes,
    ''' getTVMaze and airedOverDVD are set only in memory, with no matching SaveSetting below.
    ''' </summary>
    Friend Sub SetDefaultPreferences()

        ' default preference values
        checkForUpdates = True
        checkForUpdatesDays = 7
        disableArchive = True
        getTMDB = True
        getTVDB = True
        getiTunes = True
        getTVMaze = True
        airedOverDVD = True
        searchCountry = searchCountries(0)
        peopleSepChar = ","
        autoCheckAll = True
        ' lastDir takes the process's working directory at the time of the call, and that path is
        ' saved under "lastDir" below.
        lastDir = Environment.CurrentDirectory
        ' Add appends to the existing lists, so both must already be created, and each call adds
        ' another three entries.
        TVRemovalStrings.Add("1080p")
        TVRemovalStrings.Add("720p")
        TVRemovalStrings.Add("Blu-ray")
        ' The TV string holds three underscore-separated forms, each capturing season and episode
        ' digits: S1E2 or S01E12 style, a bracketed [01x02], and a bare 01x02. The movie string
        ' pairs a four-digit year in parentheses with one in square brackets.
        TVRegExString = "[Ss](\d\d*)[Ee](\d\d*)_\[(\d\d)x(\d\d)\]_(\d\d)x(\d\d)"
        MovieRegExString = "\(\d\d\d\d\)_\[\d\d\d\d\]"

        MovieRemovalStrings.Add("1080p")
        MovieRemovalStrings.Add("720p")
        MovieRemovalStrings.Add("Blu-ray")

        ' save settings chosen
        SaveSetting(sectionName, "FirstRun", "No")
        SaveSetting(sectionName, "donateRequested", "True")
        SaveSetting(sectionName, "CheckForUpdates", "True")
        ' checkDays is saved as "7", which UpdatePreferences reads back through IsNumeric and
        ' CInt.
        SaveSetting(sectionName, "checkDays", checkForUpdatesDays.ToString)
        SaveSetting(sectionName, "disableArchive", "True")
        SaveSetting(sectionName, "GetTMDB", "True")
        SaveSetting(sectionName, "GetTVDB", "True")
        ' This code is what GetSearchCountry receives on the next registry load.
        SaveSetting(sectionName, "Amazon", "US")
        SaveSetting(sectionName, "PeopleSepChar", peopleSepChar)
        SaveSetting(sectionName, "AutoCheckAll", "True")
        SaveSetting(sectionName, "lastDir", lastDir)
        SaveSetting(sectionName, "regexEpisode", TVRegExString)
        SaveSetting(sectionName, "MovieRegexEpisode", MovieRegExString)
        ' The removal lists are saved as underscore-joined text, which UpdatePreferences splits
        ' back into the same three entries each.
        SaveSetting(sectionName, "TVRemovalString", "1080p_720p_Blu-ray")
        SaveSetting(sectionName, "MovieRemovalString", "1080p_720p_Blu-ray")
    End Sub

End Module
