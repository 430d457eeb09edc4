' Moves preference values between a preferences dialog, module-level flags and persisted settings
' stored under sectionName, and also applies some of those flags to tag data. ProcessPreferences
' saves every preference. It either reads the dialog into the globals first or, when exporting,
' saves the globals as they already are. UpdateSinglePref does the reverse: it loads single values
' and writes defaults back when they are missing. CreateLongDescription and CreateShortDescription
' read linkShortToLong and forceLongToShort, so they reflect whatever ProcessPreferences last
' stored in those flags. PutChapterData and StringToUTF8 turn chapter data into titles and
' millisecond times for the MP4V2Wrapper calls. Option Compare Text makes every "=" and "<>"
' string comparison here case-insensitive.
Option Compare Text
Imports System.Text
Imports HtmlAgilityPack
Imports System.Web
Imports Newtonsoft.Json

Partial Module [Global]

#Region "Preferences Methods"
    ''' <summary>
    ''' Uses the long description if it has one. Otherwise it borrows the short description, but
    ''' only when linkShortToLong is set. For example, with an empty long description, a short
    ''' description of "Pilot" and the flag set, the result is "Pilot" after normalizing and
    ''' capping. With the flag clear, it returns "" without normalizing anything.
    ''' </summary>
    Function CreateLongDescription(ByVal mpd As MP4Data) As String
        Dim LongDesc As String
        ' In VB a Nothing string compares equal to "", so a missing description takes the same
        ' path as an empty one.
        If mpd.LongDescription = "" Then
            If linkShortToLong Then
                LongDesc = mpd.ShortDescription
            Else
                Return ""
            End If
        Else
            LongDesc = mpd.LongDescription
        End If
        ' Normalizing happens before the length cap, so the cap measures the text that is actually
        ' returned.
        Return EllipsizeString(NormalizeString(LongDesc, False), maxLongDescLength)
    End Function

    ''' <summary>
    ''' Priority order: a non-empty long description wins whenever forceLongToShort is set, even
    ''' over an existing short description. Next comes the short description itself. Last comes the
    ''' long description, if linkShortToLong is set. For example, short "A", long "B" and
    ''' forceLongToShort True gives "B". With both empty, the result is "".
    ''' </summary>
    Function CreateShortDescription(ByVal mpd As MP4Data) As String
        Dim ShortDesc As String
        If forceLongToShort AndAlso mpd.LongDescription <> "" Then
            ShortDesc = mpd.LongDescription
        ElseIf mpd.ShortDescription = "" Then
            If linkShortToLong AndAlso mpd.LongDescription <> "" Then
                ShortDesc = mpd.LongDescription
            Else
                Return ""
            End If
        Else
            ShortDesc = mpd.ShortDescription
        End If
        ' The short description is always capped at maxShortDescLength (255) after normalizing.
        ' The long one uses maxLongDescLength instead.
        Return EllipsizeString(NormalizeString(ShortDesc, False), maxShortDescLength)
    End Function

    ''' <summary>
    ''' Leaves b equal to cb.Checked and saves it in both branches. The guarded assignments only
    ''' skip writing a value b already holds. CStr of a Boolean gives "True" or "False", which
    ''' UpdateSinglePref later reads back with Boolean.TryParse.
    ''' </summary>
    Sub ProcessSinglePref(ByVal cb As CheckBox, ByRef b As Boolean, ByVal s As String)
        If cb.Checked Then
            If Not b Then b = True
            saveSetting(sectionName, s, CStr(b))
        Else
            If b Then b = False
            saveSetting(sectionName, s, CStr(b))
        End If
    End Sub

    ''' <summary>
    ''' Has the same signature as ProcessSinglePref so that it can bind to
    ''' UpdatePreferencesCallback. It ignores the checkbox and saves the flag's current value
    ''' unchanged.
    ''' </summary>
    Sub UpdateRegsitryForSinglePref(ByVal dummy As CheckBox, ByRef b As Boolean, ByVal s As String)
        SaveSetting(sectionName, s, CStr(b))
    End Sub

    ''' <summary>
    ''' Saves all preferences. With export False, dialog controls overwrite the globals before
    ''' saving. With export True, most globals are saved as they stand. Even when exporting, p must
    ''' not be Nothing: every callback call dereferences its checkbox fields, and the menu size and
    ''' frame widths are always read from p.
    ''' </summary>
    Sub ProcessPreferences(ByVal p As Preferences, Optional ByVal export As Boolean = False)
        Dim i As Integer
        Dim sb As New StringBuilder
        Dim callback As UpdatePreferencesCallback

        ' Selecting the delegate once lets one list of calls serve both modes.
        If export Then
            callback = New UpdatePreferencesCallback(AddressOf UpdateRegsitryForSinglePref)
        Else
            callback = New UpdatePreferencesCallback(AddressOf ProcessSinglePref)
        End If
        ' Each call pairs a checkbox, the global it controls (passed ByRef so ProcessSinglePref
        ' can update it) and the setting key. Several keys differ from their variable names
        ' (forceArtistsActors is stored as "linkArtistsActors", for example). Any loading code
        ' must use the exact key strings written here.
        callback(p.cbMooWhenDone, mooWhenDone, "mooWhenDone")
        callback(p.cbCheckAll, autoCheckAll, "AutoCheckAll")
        callback(p.cbIncludeCommentInCheckAll, includeCommentInCheckAll, "includeCommentInCheckAll")
        callback(p.cbVMCheck, enableVMCheck, "enableVMCheck")
        callback(p.cbOnlyUseFirstSource, onlyUseFirstSource, "onlyUseFirstSource")
        callback(p.cbDontWriteOnMultiple, dontWriteOnMultiple, "dontWriteOnMultiple")
        callback(p.cbClearQAfterAutotagWrite, clearQAfterAutotagWrite, "clearQAfterAutotagWrite")
        callback(p.cbWriteAfterAutoTag, writeAfterAutoTag, "writeAfterAutoTag")
        callback(p.cbExitAfterAutoTag, exitOnAutoTag, "ExitAfterAutoTag")
        callback(p.cbDisableArchiving, disableArchive, "disableArchive")
        callback(p.cbWarnOnNotSquare, checkForSquareCover, "checkForSquareCover")
        callback(p.cbXBMC, XBMC, "XBMC")
        callback(p.cbXBMCOnlyTV, XBMCTVOnly, "XBMCTVOnly")
        callback(p.cbXMBCNoTVDate, XBMCNoTVDate, "XBMCNoTVDate")
        callback(p.cbMinimizeToTray, MainForm.minimizeToTray, "MinimizeToTray")
        callback(p.cbWritePlexHint, createPlexMatchFile, "createPlexMatchFile")
        callback(p.cbWriteNFO, writeNFOFile, "WriteNFO")
        callback(p.cbWriteVsMeta, writeVsMetaFile, "WriteVsMetaFile")
        callback(p.cbWriteKodi, createKodiAttachment, "createKodiAttachment")
        callback(p.cbWriteWDTVXML, writeWDTVXMLFile, "WriteWDTVXML")
        callback(p.cbDontUpdateTimestamp, dontUpdateTimestamp, "DontUpdateTimeStamp")
        callback(p.cbLinkSortTitle, linkTVEpisodeToSortTitle, "LinkTVEpisodeToSortTitle")
        callback(p.cbLinkTitletoSortTitle, forceTitleToSortTitle, "forceTitleToSortTitle")
        callback(p.cbDontWriteArtists, dontWriteArtists, "dontWriteArtists")
        callback(p.cbForceShowToArtist, forceShownameToArtist, "forceShowToArtist")
        callback(p.cbSetCreation, setCreationDate, "SetCreationDate")
        callback(p.cbLinkArtistsActors, forceArtistsActors, "linkArtistsActors")
        callback(p.cbShortToLong, linkShortToLong, "linkShortToLong")
        callback(p.cbForceLongToShort, forceLongToShort, "ForceLongToShort")
        callback(p.cbShortToComment, forceShortToComment, "linkShortToComment")
        callback(p.cbLongToComment, forceLongToComment, "linkLongToComment")
        callback(p.cbForceShortToSubtitle, forceShortToSubtitle, "linkShortToSubtitle")
        callback(p.cbForceShortToTVSeriesDesc, forceShortToTVSeriesDesc, "forceShortToTVDesc")
        callback(p.cbForceLongToSubtitle, forceLongToSubtitle, "linkLongToSubtitle")
        callback(p.cbEpNameToSubtitle, forceEpNameToSubtitle, "forceTVEpNameToSubtitle")
        callback(p.cbForceTVEpToShort, forceTVEpNameToShort, "ForceTVEpNameToShort")
        callback(p.cbEpNameToTitle, forceEpNameToTitle, "forceTVEpNameToTitle")
        callback(p.cbLinkEpisodetoTrack, forceEpisodeTrack, "linkEpisodeTrack")
        callback(p.cbForceSeasonToDisc, forceSeasonToDisc, "linkSeasonToDisc")
        callback(p.cbTrash, originalsInTrash, "originalsInTrash")
        callback(p.cbDontReadData, dontReadData, "dontReadData")
        callback(p.cbOriginalsInDeleted, originalsInDeleted, "originalsInDeleted")
        callback(p.cbCamelCase, camelCase, "camelCase")
        callback(p.cbAutoSearch, autoSearch, "AutoSearch")
        callback(p.cbDontWriteCatID, dontWriteCatID, "dontWriteCatID")
        callback(p.cbStripInfo, stripInfo, "stripInfo")
        callback(p.cbUseEpNameOverNumber, useEpisodeNameOverNumber, "useEpisodeNameOverNumber")
        callback(p.cbPreferDateInNFO, preferPremieredInNFO, "preferDateInNFO")
        callback(p.cbStripArticlesForSort, stripArticlesForSort, "stripLeadingArticle")
        callback(p.cbUseiTunesCover, useiTunesCoverArt, "UseiTunesCoverArt")
        callback(p.cbFilterSearchOnYear, filterSearchOnYear, "filterSearchOnYear")
        callback(p.cbUseGenericNames, useGenericNames, "UseGenericNames")
        callback(p.cbKodiFilename, kodiImageFilename, "kodiImageFilename")
        callback(p.cbIncludeCharacterName, includeCharacterNameInActors, "includeCharacterNameInActors")
        callback(p.cbSaveCover, saveCoverImage, "SaveCover")
        callback(p.cbAiredOverDVD, airedOverDVD, "AiredOverDVD")
        callback(p.cbGetiTunes, getiTunes, "GetiTunes")
        callback(p.cbTMDB, getTMDB, "GetTMDB")
        callback(p.cbTVDB, getTVDB, "GetTVDB")
        callback(p.cbTVDBExactMatch, tvdbExactMatch, "TVDBExactMatch")
        callback(p.cbTVMaze, getTVMaze, "GetTVMaze")
        callback(p.cbUseEpisodeCover, useEpisodeCoverArt, "useEpisodeCoverArt")
        callback(p.cbCoversInAllLanguages, coversInAllLanguages, "coversInAllLanguages")
        callback(p.cbSendToITunes, sendToITunes, "SendToITunes")
        callback(p.cbNoiTunesMatchTV, dontMatchTViTunes, "dontMatchiTunes")
        callback(p.cbDontRemoveBrackets, dontRemoveBrackets, "dontRemoveBrackets")
        callback(p.cbConfirmations, noConfirms, "NoConfirms")
        callback(p.cbEllipsize, ellipsize, "Ellipsize")
        callback(p.cbDontEllipActors, dontEllipActors, "DontEllipsizeActors")
        callback(p.cbNoTracks, noTracks, "NoTracks")
        callback(p.cbiTunesSharing, iTunesSharing, "iTunesSharing")
        callback(p.cbDirectorForiTunes, setDirectorForiTunes, "setDirectorForiTunes")
        callback(p.cbShutdownSystemOnWrite, shutSystemDownOnWrite, "ShutSystemDownOnWrite")
        callback(p.cbShutdownMetaXAfterWrite, shutDownOnWrite, "ShutDownOnWrite")
        callback(p.cbMovieLibrary, syncMovieLibrary, "SyncMovieLibrary")
        callback(p.cbTaggedDirMovie, saveTaggedInDirMovie, "SaveTaggedInDirMovie")
        callback(p.cbStringSubstitution, stringSubstitution, "StringSubstitution")
        callback(p.cbTaggedDirTV, saveTaggedInDirTV, "SaveTaggedInDirTV")
        callback(p.cbTagAndDeleteMovie, tagAndDeleteMovie, "TagAndDeleteMovie")
        callback(p.cbTagAndDeleteTV, tagAndDeleteTV, "TagAndDeleteTV")
        callback(p.cbMovies, fileTagMovie, "tagMovie")
        callback(p.cbTVShow, fileTagTVShow, "tagTVShow")
        callback(p.cbTitleMovies, titleTagMovie, "titleTagMovie")
        callback(p.cbEpisodeTitleTagging, episodeTagTVShow, "episodeTagTVShow")
        callback(p.cbTitleTV, titleTagTVShow, "titleTagTVShow")
        callback(p.cbInvalidChars, replaceInvalidFileChars, "replaceInvalidFileChars")
        callback(p.cbTwoDigits, twoDigits, "twoDigits")
        callback(p.cbIgnoreTitleInFile, ignoreTitleInFile, "ignoreTitleInFile")
        callback(p.cbRenameSRT, renameSRT, "renameSRT")
        callback(p.cbNetworkStream, enableNetworkStreaming, "enableNetworkStreaming")
        callback(p.cbWaitOnHungThread, waitOnHungThread, "waitOnHungThread")
        callback(p.cbClearQAfterWrite, clearQAfterWrite, "clearQAfterWrite")
        callback(p.cbShowArchive, showArchive, "showArchive")
        callback(p.cbShowAutotag, showAutotag, "showAutotag")
        callback(p.cbShowCheckAll, showCheckAll, "showCheckAll")
        callback(p.cbShowCopy, showCopy, "showCopy")
        callback(p.cbShowFrameGrabber, showFrameGrabber, "showFrameGrabber")
        callback(p.cbShowIMDB, showIMDB, "showIMDB")
        callback(p.cbShowOpenFile, showOpenFile, "showOpenFile")
        callback(p.cbShowPresets, showPresets, "showPresets")
        callback(p.cbShowWatch, showWatch, "showWatch")
        callback(p.cbShowWrite, showWrite, "showWrite")
        ' The menu size comes from the numeric control even when exporting, so the export saves
        ' the dialog's value rather than the current global.
        menuItemSize = CInt(p.nudMenuSize.Value)
        SaveSetting(sectionName, "menuItemSize", menuItemSize.ToString)
        ' An empty box gives the default of 1280. If TryParse fails, it sets frameWidth720p to 0,
        ' so the value is reset to 1280 after logging. For example, "abc" is logged and saved as
        ' 1280, while "1366" is saved as 1366.
        If (p.tbFrameWidth720p.Text = "") Then
            frameWidth720p = 1280
        Else
            If Not Integer.TryParse(p.tbFrameWidth720p.Text, frameWidth720p) Then
                LogError("Invalid value for frameWidth720p")
                frameWidth720p = 1280
            End If
        End If
        SaveSetting(sectionName, "frameWidth720p", frameWidth720p.ToString)

        ' Same rule as the 720p width, with 1920 as the fallback for empty or non-integer text.
        If (p.tbFrameWidth1280p.Text = "") Then
            frameWidth1280p = 1920
        Else
            If Not Integer.TryParse(p.tbFrameWidth1280p.Text, frameWidth1280p) Then
                LogError("Invalid value for frameWidth1280p")
                frameWidth1280p = 1920
            End If
        End If

        SaveSetting(sectionName, "frameWidth1280p", frameWidth1280p.ToString)

        If TVRegExString IsNot Nothing Then
            SaveSetting(sectionName, "regexEpisode", TVRegExString)
        End If
        If MovieRegExString IsNot Nothing Then
            SaveSetting(sectionName, "MovieRegexEpisode", MovieRegExString)
        End If
        ' Joins the removal strings with "_" and drops the final separator. For example,
        ' {"HDTV","x264"} becomes "HDTV_x264". An empty list deletes the key instead of storing
        ' "".
        sb = New StringBuilder
        For Each s As String In TVRemovalStrings
            sb.Append(s & "_")
        Next
        If sb.Length > 0 Then
            SaveSetting(sectionName, "TVRemovalString", sb.Remove(sb.Length - 1, 1).ToString)
        Else
            DeleteSetting(sectionName, "TVRemovalString")
        End If
        sb = New StringBuilder
        For Each s As String In MovieRemovalStrings
            sb.Append(s & "_")
        Next
        If sb.Length > 0 Then
            SaveSetting(sectionName, "MovieRemovalString", sb.Remove(sb.Length - 1, 1).ToString)
        Else
            DeleteSetting(sectionName, "MovieRemovalString")
        End If
        ' These values are saved only while their feature is enabled. When a feature is off,
        ' whatever was stored earlier stays in the settings.
        If saveTaggedInDirMovie Then
            SaveSetting(sectionName, "TaggedDirMovie", taggedDirMovie)
        End If
        If saveTaggedInDirTV Then
            SaveSetting(sectionName, "TaggedDirTV", taggedDirTV)
        End If
        If fileTagMovie Then
            SaveSetting(sectionName, "tagMovieFormat", fileTagMovieFormat)
        End If
        If fileTagTVShow Then
            SaveSetting(sectionName, "tagTVShowFormat", fileTagTVShowFormat)
        End If
        If titleTagMovie Then
            SaveSetting(sectionName, "titleTagMovieFormat", titleTagMovieFormat)
        End If
        If titleTagTVShow Then
            SaveSetting(sectionName, "titleTagTVShowFormat", titleTagTVShowFormat)
        End If
        If episodeTagTVShow Then
            SaveSetting(sectionName, "episodeTagTVShowFormat", episodeTagTVShowFormat)
        End If
        If syncMovieLibrary Then
            SaveSetting(sectionName, "FlagByte", CStr(MLFlag))
        End If

        ' Set the default people Seperator if our people seperator char is set to empty
        If peopleSepChar = "" Then
            peopleSepChar = ","
        End If

        ' The font is stored as family name and size joined by ":", for example "Arial:10". With
        ' no font, the key is deleted.
        If formFont Is Nothing Then
            DeleteSetting(sectionName, "formFont")
        Else
            SaveSetting(sectionName, "formFont", formFont.FontFamily.Name & ":" & formFont.Size)
        End If

        ' Save the People Seperator char to the registry
        SaveSetting(sectionName, "PeopleSepChar", peopleSepChar)

        ' Serializes the substitution pairs as key, vertical tab, value, with a form feed after
        ' each entry. For example, pairs ("&","and") and ("x", empty) are saved as "&", VT, "and",
        ' FF, "x", VT from the dialog. On export the same pairs give "&", VT, "and", FF, "x": an
        ' empty value adds no vertical tab, and entries follow the Hashtable's key order.
        If export Then
            Dim s1 As String

            sb = New StringBuilder
            For Each s1 In replacementStrings.Keys
                If CStr(replacementStrings(s1)) = "" Then
                    sb.Append(s1)
                Else
                    sb.Append(s1 & vbVerticalTab & CStr(replacementStrings(s1)))
                End If
                sb.Append(ControlChars.FormFeed)
            Next
        Else
            Dim r As DataGridViewRow
            sb = New StringBuilder
            ' Rebuilds the table from the grid and skips rows whose first cell is Nothing, such as
            ' the grid's blank new-row line. Hashtable.Add throws ArgumentException if two rows
            ' share the same first-cell text.
            replacementStrings = New Hashtable
            For Each r In p.dgvSubstitutions.Rows
                If r.Cells(0).Value IsNot Nothing Then
                    If r.Cells(1).Value Is Nothing Then
                        sb.Append(r.Cells(0).Value.ToString & vbVerticalTab & vbFormFeed)
                        replacementStrings.Add(r.Cells(0).Value.ToString, "")
                    Else
                        sb.Append(r.Cells(0).Value.ToString & vbVerticalTab & r.Cells(1).Value.ToString & vbFormFeed)
                        replacementStrings.Add(r.Cells(0).Value.ToString, r.Cells(1).Value.ToString)
                    End If
                End If
            Next
        End If
        ' Only the last form feed is removed, so entries stay separated and no empty entry follows
        ' the last one.
        If sb.Length > 0 Then
            sb.Remove(sb.Length - 1, 1)
        End If
        SaveSetting(sectionName, "replacementStrings", sb.ToString)

        If Not export Then
            ' With nothing selected, the first entry of searchCountries is used. Its countryAbbr
            ' is what gets stored under "Amazon".
            If p.cbSearchCountries.SelectedIndex <> -1 Then
                searchCountry = CType(p.cbSearchCountries.SelectedItem, searchCountryStruct)
            Else
                searchCountry = searchCountries(0)
            End If
        End If
        SaveSetting(sectionName, "Amazon", searchCountry.countryAbbr)

        ' Joins the search order with ", " and removes the trailing separator. For example, two
        ' entries "A" and "B" give "A, B". An empty array stores "".
        sb = New StringBuilder
        For i = 0 To searchOrder.Length - 1
            sb.Append(searchOrder(i) & ", ")
        Next
        If sb.Length > 2 Then sb.Remove(sb.Length - 2, 2)
        SaveSetting(sectionName, "SearchOrder", sb.ToString)

        SaveSetting(sectionName, "MMDirectory", MMDirectory)
        SaveSetting(sectionName, "LogfileDirectory", logFileDirectory)
        SaveSetting(sectionName, "regexEpisode", TVRegExString)
        SaveSetting(sectionName, "MovieRegexEpisode", MovieRegExString)
        SaveSetting(sectionName, "dateString", dateString)
        ' An empty replacement character is not saved, which keeps any previously stored value.
        If invalidFileCharReplacement <> "" Then
            SaveSetting(sectionName, "invalidFileCharReplacement", invalidFileCharReplacement)
        End If
        ' Rebuilds the main form's rating list from the chosen countries and then restores the
        ' previous selection. If no country is chosen, the first available entry is added so the
        ' list is never empty. ratings becomes lowercase abbreviations joined by commas. For
        ' example, "us," has length 3 and is trimmed to "us".
        Dim selectedRating As knownRatingsData
        If Not export Then
            selectedRating = CType(theForm.cmbRating.SelectedItem, knownRatingsData)
            theForm.cmbRating.Items.Clear()
            ratings = ""
            If p.lbChosenRatings.Items.Count = 0 Then
                p.lbChosenRatings.Items.Add(p.lbRatings.Items(0))
            End If
            Dim selectedCountryRating As CountryRating
            For Each selectedCountryRating In p.lbChosenRatings.Items
                fillRatings(theForm.cmbRating, selectedCountryRating.abbr)
                ratings = ratings & selectedCountryRating.abbr.ToLower & ","
            Next
            If ratings.Length > 2 Then ratings = ratings.Substring(0, ratings.Length - 1).ToLower
            theForm.cmbRating.SelectedItem = selectedRating
        End If
        SaveSetting(sectionName, "Ratings", ratings)
        ' If no radio button is checked, the default type is "Prompt".
        If Not export Then
            If p.rbtnMovie.Checked Then
                defaultFileType = "Movie"
            ElseIf p.rbtnTV.Checked Then
                defaultFileType = "TV Show"
            ElseIf p.rbtnMusic.Checked Then
                defaultFileType = "Music Video"
            ElseIf p.rbtnHomeVideo.Checked Then
                defaultFileType = "Home Video"
            Else
                defaultFileType = "Prompt"
            End If
        End If
        SaveSetting(sectionName, "defaultFileType", defaultFileType)
        ' When exporting, the current value is saved. From the dialog, only numeric text is
        ' accepted. CInt rounds it, so "3.6" is stored as 4. Non-numeric text leaves both the
        ' global and the stored value unchanged.
        If export Then
            SaveSetting(sectionName, "checkDays", CStr(checkForUpdatesDays))
        Else
            If IsNumeric(p.tbCheckDays.Text) Then
                checkForUpdatesDays = CInt(p.tbCheckDays.Text)
                SaveSetting(sectionName, "checkDays", CStr(checkForUpdatesDays))
            End If
        End If
        ' All four tag texts are saved only when the first is non-empty, and tagText must have at
        ' least four elements.
        If tagText(0) <> "" Then
            SaveSetting(sectionName, "tag1Text", tagText(0))
            SaveSetting(sectionName, "tag2Text", tagText(1))
            SaveSetting(sectionName, "tag3Text", tagText(2))
            SaveSetting(sectionName, "tag4Text", tagText(3))
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Calls the wrapper's allocate, fetch and free in that order inside one Try. Any exception
    ''' they raise is shown in a message box as the resource text followed by the exception message.
    ''' </summary>
    Sub OpenStartupFile()
        Dim p As IntPtr
        Dim mp4Tags As MP4V2Wrapper.VBMP4Tags

        Dim a As IntPtr
        mp4Tags = New MP4V2Wrapper.VBMP4Tags

        Try

            p = MP4V2Wrapper.VBMP4TagsAlloc
            MP4V2Wrapper.VBMP4TagsFetch(mp4Tags, a)
            MP4V2Wrapper.VBMP4TagsFree(mp4Tags)
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String153 & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes chapter titles and times to the open MP4 behind filePtr. If every chapter has zero
    ''' duration, the file's chapter duration is split evenly among them. Otherwise each chapter's
    ''' own duration in milliseconds is used, and a zero duration becomes 1.
    ''' </summary>
    Sub PutChapterData(ByVal filePtr As IntPtr, ByVal mpd As MP4Data)
        Dim warnedOfDuration As Boolean
        Dim newDuration As TimeSpan
        Dim evenlyDistributed As Boolean = True
        Dim cd As chapterData
        Dim convertCount As Integer
        Dim chapterTitles() As String = Nothing
        Dim chapterTimes() As Long = Nothing
        Dim ci As New MP4V2Wrapper.VBChapterInfo

        ' The Nothing check must come before the loop, because For Each over Nothing would throw.
        If mpd.Chapters Is Nothing Then
            SetError(My.Resources.LA_Strings.LA_String158)
            Exit Sub
        End If
        ' Logs the missing-duration warning at most once. Any chapter with a real duration turns
        ' off even distribution.
        For Each cd In mpd.Chapters
            If cd.duration = TimeSpan.Zero Then
                If Not warnedOfDuration Then
                    LogStatus(My.Resources.LA_Strings.LA_String154 & My.Resources.LA_Strings.LA_String155 & My.Resources.LA_Strings.LA_String156 & My.Resources.LA_Strings.LA_String157)
                    warnedOfDuration = True
                End If
            Else
                evenlyDistributed = False
            End If
        Next
        ' An empty array passes the loop above with evenlyDistributed still True, so it is
        ' rejected here before any file data is read.
        If mpd.Chapters.Length = 0 Then
            SetError(My.Resources.LA_Strings.LA_String158)
            Exit Sub
        End If
        ' For example, a reported duration of 3600 with 4 chapters gives CLng(3600 * 1000 / 4) =
        ' 900000 for each chapter. If the file reports 0, per-chapter mode is used instead, and
        ' every all-zero chapter gets 1.
        If evenlyDistributed Then
            MP4V2Wrapper.VBMP4GetChapterInfo(filePtr, ci)
            If ci.duration = 0 OrElse mpd.Chapters Is Nothing OrElse mpd.Chapters.Length = 0 Then
                evenlyDistributed = False
            Else
                ci.duration = CLng(ci.duration * 1000 / mpd.Chapters.Length)
            End If
        End If
        ' The user can cancel when the chapters add up to more than the media duration. In evenly
        ' distributed mode the sum is zero, so this prompt never appears there.
        For Each cd In mpd.Chapters
            newDuration += cd.duration
        Next
        If newDuration > mpd.duration Then
            If SetMyMsgBox(My.Resources.LA_Strings.LA_String159, MsgBoxStyle.YesNo, "MetaX Error") = DialogResult.No Then Exit Sub
        End If
        ' ReDim Preserve on the Nothing arrays simply allocates one slot per chapter, with indexes
        ' from 0 to Length - 1.
        ReDim Preserve chapterTitles(mpd.Chapters.Length - 1)
        ReDim Preserve chapterTimes(mpd.Chapters.Length - 1)
        For Each cd In mpd.Chapters
            ' Titles go through StringToUTF8 so that each Char carries one UTF-8 byte for the
            ' wrapper.
            chapterTitles(convertCount) = StringToUTF8(cd.title)
            If evenlyDistributed Then
                chapterTimes(convertCount) = ci.duration
            Else
                If cd.duration = TimeSpan.Zero Then
                    chapterTimes(convertCount) = 1
                Else
                    chapterTimes(convertCount) = CLng(cd.duration.TotalMilliseconds)
                End If
            End If
            convertCount += 1
        Next
        MP4V2Wrapper.VBMP4SetChapterData(filePtr, chapterTitles, chapterTimes, chapterTitles.Length)
    End Sub

    ''' <summary>
    ''' Turns each UTF-8 byte into one Char with Chr, so the result's length equals the byte count.
    ''' For example, "é" encodes to two bytes and so comes back as two characters.
    ''' </summary>
    Function StringToUTF8(ByVal s As String) As String
        Dim ba As Byte()
        Dim sb As New StringBuilder

        ba = SafeUTF8GetBytes(s)
        For Each b As Byte In ba
            sb.Append(Chr(b))
        Next
        Return sb.ToString
    End Function


    ''' <summary>
    ''' Unless usingPrefFile is set, loads the flag from settings. A missing value, or one
    ''' Boolean.TryParse rejects, falls back to def and is written back so the next load finds it.
    ''' For example, a stored "yes" becomes def and is saved as "False" when def is False. The
    ''' checkbox, if one is given, always ends up showing b.
    ''' </summary>
    Sub UpdateSinglePref(ByVal cb As CheckBox, ByRef b As Boolean, ByVal s As String, Optional ByVal def As Boolean = False)
        ' st is only scratch space and is assigned before every read, so keeping it Static does
        ' not carry state between calls.
        Static st As String

        If Not usingPrefFile Then
            st = GetSetting(sectionName, s)
            If st = "" OrElse Not Boolean.TryParse(st, b) Then
                b = def
                SaveSetting(sectionName, s, b.ToString)
            End If
        End If
        If cb IsNot Nothing Then
            cb.Checked = b
        End If
    End Sub

    ''' <summary>
    ''' Integer version of the same load-or-default rule, with no control to update. For example, a
    ''' stored "abc" with def 0 sets i to 0 and writes "0" back.
    ''' </summary>
    Sub UpdateSinglePref(ByRef i As Integer, ByVal s As String, Optional ByVal def As Integer = 0)
        Static st As String

        If Not usingPrefFile Then
            st = GetSetting(sectionName, s)
            If st = "" OrElse Not Integer.TryParse(st, i) Then
                i = def
                SaveSetting(sectionName, s, i.ToString)
            End If
        End If
    End Sub

End Module
