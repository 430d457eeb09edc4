' Loads the user's saved settings from the registry section named by sectionName into module-level
' globals, and holds the small lookups that loading relies on. ReadPreferences first runs the
' first-run defaults, then reads each flag, number and packed string, validates it, and falls back
' to a built-in value where one is coded. Some later reads depend on earlier ones: the search
' country must be resolved before the ratings default, and the replacement-character read can
' switch off a flag set earlier. The remaining functions detect .NET 4, fetch hardware identifiers
' through WMI, and parse billboard lines. Option Compare Text makes every "=" and "<>" string
' comparison here case-insensitive.
Option Compare Text

Imports Microsoft.Win32
Imports Newtonsoft
Imports System.IO
Imports System.Xml.Serialization
Imports System.Configuration
Imports System.Web
Imports System.Security.Cryptography

Partial Module [Global]

    ''' <summary>
    ''' Every value comes from VB's GetSetting, which returns "" for a missing key. So a missing key
    ''' either leaves the global as it was or triggers the fallback coded beside it.
    ''' </summary>
    Friend Sub ReadPreferences(p As Preferences)
        Dim tempStr As String
        Dim i As Integer

        ' An empty FirstRun value runs SetDefaultPreferences before any other key is read, so all
        ' the reads below see whatever that routine saved.
        tempStr = GetSetting(sectionName, "FirstRun")
        If tempStr = "" Then
            SetDefaultPreferences()
        End If

        userName = GetSetting(sectionName, GetText(txt2))

        UpdateSinglePref(Nothing, checkForUpdates, "checkForUpdates", False)
        UpdateSinglePref(Nothing, XBMC, "XBMC", False)
        UpdateSinglePref(Nothing, XBMCTVOnly, "XBMCTVOnly", False)
        UpdateSinglePref(Nothing, XBMCNoTVDate, "XBMCNoTVDate", False)
        UpdateSinglePref(Nothing, writeNFOFile, "WriteNFO", False)
        UpdateSinglePref(Nothing, writeVsMetaFile, "WriteVsMetaFile", False)
        UpdateSinglePref(Nothing, createPlexMatchFile, "createPlexMatchFile", False)
        UpdateSinglePref(Nothing, createKodiAttachment, "createKodiAttachment", False)
        UpdateSinglePref(Nothing, writeWDTVXMLFile, "WriteWDTVXML", False)
        UpdateSinglePref(Nothing, dontUpdateTimestamp, "DontUpdateTimestamp", False)
        UpdateSinglePref(Nothing, setCreationDate, "setCreationDate", False)
        UpdateSinglePref(Nothing, linkTVEpisodeToSortTitle, "LinkTVEpisodeToSortTitle", False)
        UpdateSinglePref(Nothing, forceEpNameToSubtitle, "forceTVEpNameToSubtitle", False)
        UpdateSinglePref(Nothing, forceEpNameToTitle, "forceTVEpNameToTitle", False)
        UpdateSinglePref(Nothing, dontReadData, "dontReadData", False)
        UpdateSinglePref(Nothing, forceTitleToSortTitle, "forceTitleToSortTitle", False)
        UpdateSinglePref(Nothing, My.Forms.MainForm.minimizeToTray, "MinimizeToTray", False)
        UpdateSinglePref(Nothing, mooWhenDone, "mooWhenDone", False)
        UpdateSinglePref(Nothing, checkForSquareCover, "checkForSquareCover", False)
        UpdateSinglePref(Nothing, shutDownOnWrite, "shutDownOnWrite", False)
        UpdateSinglePref(Nothing, dontWriteCatID, "dontWriteCatID", False)
        UpdateSinglePref(Nothing, shutSystemDownOnWrite, "shutSystemDownOnWrite", False)
        UpdateSinglePref(Nothing, autoCheckAll, "AutoCheckAll", False)
        UpdateSinglePref(Nothing, includeCommentInCheckAll, "includeCommentInCheckAll", False)
        UpdateSinglePref(Nothing, enableVMCheck, "enableVMCheck", False)
        UpdateSinglePref(Nothing, disableArchive, "disableArchive", False)
        UpdateSinglePref(Nothing, archiveOnly, "archiveOnly", False)
        UpdateSinglePref(Nothing, forceArtistsActors, "linkArtistsActors", False)
        UpdateSinglePref(Nothing, dontWriteArtists, "dontWriteArtists", False)
        UpdateSinglePref(Nothing, forceShownameToArtist, "forceShowToArtist", False)
        UpdateSinglePref(Nothing, forceEpisodeTrack, "linkEpisodeTrack", False)
        UpdateSinglePref(Nothing, forceTVEpNameToShort, "ForceTVEpNameToShort", False)
        UpdateSinglePref(Nothing, linkShortToLong, "linkShortToLong", False)
        UpdateSinglePref(Nothing, forceSeasonToDisc, "linkSeasonToDisc", False)
        UpdateSinglePref(Nothing, forceLongToShort, "ForceLongToShort", False)
        UpdateSinglePref(Nothing, forceShortToTVSeriesDesc, "forceShortToTVDesc", False)
        UpdateSinglePref(Nothing, forceShortToComment, "linkShortToComment", False)
        UpdateSinglePref(Nothing, forceLongToComment, "linkLongToComment", False)
        UpdateSinglePref(Nothing, forceShortToSubtitle, "linkShortToSubtitle", False)
        UpdateSinglePref(Nothing, forceLongToSubtitle, "linkLongToSubtitle", False)
        UpdateSinglePref(Nothing, originalsInTrash, "originalsInTrash", False)
        UpdateSinglePref(Nothing, originalsInDeleted, "originalsInDeleted", False)
        UpdateSinglePref(Nothing, camelCase, "camelCase", False)
        UpdateSinglePref(Nothing, onlyUseFirstSource, "onlyUseFirstSource", False)
        UpdateSinglePref(Nothing, dontWriteOnMultiple, "dontWriteOnMultiple", False)
        UpdateSinglePref(Nothing, clearQAfterAutotagWrite, "clearQAfterAutotagWrite", False)
        UpdateSinglePref(Nothing, writeAfterAutoTag, "writeAfterAutoTag", False)
        UpdateSinglePref(Nothing, exitOnAutoTag, "ExitAfterAutoTag", False)
        UpdateSinglePref(Nothing, autoSearch, "AutoSearch", False)
        UpdateSinglePref(Nothing, stripInfo, "stripInfo", False)
        UpdateSinglePref(Nothing, preferPremieredInNFO, "preferDateInNFO", False)
        UpdateSinglePref(Nothing, useEpisodeNameOverNumber, "useEpisodeNameOverNumber", False)
        UpdateSinglePref(Nothing, stripArticlesForSort, "stripLeadingArticle", False)
        UpdateSinglePref(Nothing, saveCoverImage, "SaveCover", False)
        UpdateSinglePref(Nothing, useiTunesCoverArt, "UseiTunesCoverArt", False)
        UpdateSinglePref(Nothing, filterSearchOnYear, "filterSearchOnYear", False)
        UpdateSinglePref(Nothing, useGenericNames, "UseGenericNames", False)
        UpdateSinglePref(Nothing, kodiImageFilename, "kodiImageFilename", False)
        UpdateSinglePref(Nothing, includeCharacterNameInActors, "includeCharacterNameInActors", False)
        UpdateSinglePref(Nothing, getTMDB, "GetTMDB", True)
        UpdateSinglePref(Nothing, getTVDB, "GetTVDB", True)
        UpdateSinglePref(Nothing, tvdbExactMatch, "TVDBExactMatch", True)
        UpdateSinglePref(Nothing, getTVMaze, "GetTVMaze", True)
        UpdateSinglePref(Nothing, getiTunes, "GetiTunes", True)
        UpdateSinglePref(Nothing, useEpisodeCoverArt, "useEpisodeCoverArt", False)
        UpdateSinglePref(Nothing, coversInAllLanguages, "coversInAllLanguages", False)
        UpdateSinglePref(Nothing, replaceInvalidFileChars, "replaceInvalidFileChars", False)
        UpdateSinglePref(Nothing, noTracks, "NoTracks", False)
        UpdateSinglePref(Nothing, airedOverDVD, "AiredOverDVD", True)
        UpdateSinglePref(Nothing, sendToITunes, "SendToITunes", False)
        UpdateSinglePref(Nothing, dontMatchTViTunes, "dontMatchiTunes", False)
        UpdateSinglePref(Nothing, appleTVSync, "AppleTVSync", False)
        UpdateSinglePref(Nothing, noConfirms, "NoConfirms", False)
        UpdateSinglePref(Nothing, ellipsize, "Ellipsize", False)
        UpdateSinglePref(Nothing, dontEllipActors, "DontEllipsizeActors", False)
        UpdateSinglePref(Nothing, dontRemoveBrackets, "DontRemoveBrackets", False)
        UpdateSinglePref(Nothing, iTunesSharing, "iTunesSharing", False)
        UpdateSinglePref(Nothing, setDirectorForiTunes, "setDirectorForiTunes", False)
        UpdateSinglePref(Nothing, syncMovieLibrary, "SyncMovieLibrary", False)
        UpdateSinglePref(Nothing, stringSubstitution, "StringSubstitution", False)
        UpdateSinglePref(Nothing, saveTaggedInDirMovie, "SaveTaggedInDirMovie", False)
        UpdateSinglePref(Nothing, saveTaggedInDirTV, "SaveTaggedInDirTV", False)
        UpdateSinglePref(Nothing, clearQAfterWrite, "clearQAfterWrite", False)
        UpdateSinglePref(Nothing, tagAndDeleteMovie, "TagAndDeleteMovie", False)
        UpdateSinglePref(Nothing, tagAndDeleteTV, "TagAndDeleteTV", False)
        UpdateSinglePref(Nothing, twoDigits, "twoDigits", False)
        UpdateSinglePref(Nothing, ignoreTitleInFile, "ignoreTitleInFile", False)
        UpdateSinglePref(Nothing, renameSRT, "renameSRT", False)

        taggedDirMovie = GetSetting(sectionName, "TaggedDirMovie")
        taggedDirTV = GetSetting(sectionName, "TaggedDirTV")
        UpdateSinglePref(Nothing, fileTagMovie, "tagMovie", False)
        UpdateSinglePref(Nothing, fileTagTVShow, "tagTVShow", False)
        UpdateSinglePref(Nothing, titleTagMovie, "titleTagMovie", False)
        UpdateSinglePref(Nothing, titleTagTVShow, "titleTagTVShow", False)
        UpdateSinglePref(Nothing, episodeTagTVShow, "episodeTagTVShow", False)
        UpdateSinglePref(Nothing, enableNetworkStreaming, "enableNetworkStreaming", False)

        UpdateSinglePref(Nothing, prefResizeCover, "resizeCover", False)
        ' These integer reads use the other UpdateSinglePref overload, which takes no leading
        ' Nothing argument.
        UpdateSinglePref(prefResizeCoverHeight, "resizeCoverHeight", 0)
        UpdateSinglePref(prefResizeCoverWidth, "resizeCoverWidth", 0)
        UpdateSinglePref(Nothing, prefResizeCoverMaintainAspectRatio, "resizeCoverMaintainAspectRatio", False)
        UpdateSinglePref(Nothing, prefResizeCoverByPercentage, "resizeCoverByPercentage", False)
        UpdateSinglePref(prefResizeCoverPercentage, "resizeCoverPercentage", 100)

        UpdateSinglePref(Nothing, showArchive, "showArchive", True)
        UpdateSinglePref(Nothing, showAutotag, "showAutotag", True)
        UpdateSinglePref(Nothing, showCheckAll, "showCheckAll", True)
        UpdateSinglePref(Nothing, showCopy, "showCopy", True)
        UpdateSinglePref(Nothing, showFrameGrabber, "showFrameGrabber", True)
        UpdateSinglePref(Nothing, showIMDB, "showIMDB", True)
        UpdateSinglePref(Nothing, showOpenFile, "showOpenFile", True)
        UpdateSinglePref(Nothing, showPresets, "showPresets", True)
        UpdateSinglePref(Nothing, showWatch, "showWatch", True)
        UpdateSinglePref(Nothing, showWrite, "showWrite", True)

        tempStr = GetSetting(sectionName, "menuItemSize")
        If tempStr <> "" Then
            ' When TryParse fails it leaves menuItemSize at 0. Unlike the frame widths below, no
            ' fallback value is restored.
            If Not Integer.TryParse(tempStr, menuItemSize) Then
                LogError("Invalid value for menuItemSize: " & tempStr)
            End If
        End If

        tempStr = GetSetting(sectionName, "frameWidth720p")
        If tempStr <> "" Then
            ' A missing key keeps the current width. An unparsable one is reset to 1280 here, or
            ' to 1920 for the next key.
            If Not Integer.TryParse(tempStr, frameWidth720p) Then
                LogError("Invalid value for frameWidth720p: " & tempStr)
                frameWidth720p = 1280
            End If
        End If

        tempStr = GetSetting(sectionName, "frameWidth1280p")
        If tempStr <> "" Then
            If Not Integer.TryParse(tempStr, frameWidth1280p) Then
                LogError("Invalid value for frameWidth180p: " & tempStr)
                frameWidth1280p = 1920
            End If
        End If

        tempStr = GetSetting(sectionName, "invalidFileCharReplacement")
        If tempStr <> "" Then
            invalidFileCharReplacement = tempStr
        Else
            ' Without a replacement character, the replaceInvalidFileChars flag read earlier is
            ' forced off. This step must stay after that read.
            replaceInvalidFileChars = False
        End If

        tempStr = GetSetting(sectionName, "BillboardVersion")
        If tempStr = "" Then
            lastBillboardVersion = 0
        ElseIf IsNumeric(tempStr) Then
            ' CInt rounds rather than truncates, so "4.6" is stored as 5. A non-numeric value is
            ' logged and leaves lastBillboardVersion as it was.
            lastBillboardVersion = CInt(tempStr)
        Else
            LogError("Invalid value for BillboardVersion in registry: " & tempStr)
        End If

        TVRegExString = GetSetting(sectionName, "regexEpisode")
        MovieRegExString = GetSetting(sectionName, "MovieRegexEpisode")

        peopleSepChar = GetSetting(sectionName, "PeopleSepChar")
        If peopleSepChar = "" Then
            ' A comma is the default people separator when none is saved.
            peopleSepChar = ","
        End If

        fileTagMovieFormat = GetSetting(sectionName, "tagMovieFormat")
        fileTagTVShowFormat = GetSetting(sectionName, "tagTVShowFormat")
        titleTagMovieFormat = GetSetting(sectionName, "titleTagMovieFormat")
        titleTagTVShowFormat = GetSetting(sectionName, "titleTagTVShowFormat")
        episodeTagTVShowFormat = GetSetting(sectionName, "episodeTagTVShowFormat")

        tempStr = GetSetting(sectionName, "replacementStrings")
        If tempStr <> "" Then
            ' Entries are separated by form feeds, and each entry is split by a vertical tab into
            ' a key and its replacement. For example, "a{VT}b{FF}c{VT}d" adds a→b and c→d.
            Dim arrayStr As String() = tempStr.Split(vbFormFeed)
            For Each field As String In arrayStr
                tempStr = field
                Dim pairStr As String() = tempStr.Split(vbVerticalTab)
                ' An entry with no tab, or with more than one, is skipped. The log line quotes the
                ' whole stored setting, not just the bad entry.
                If pairStr.Length <> 2 Then
                    LogError(GetSetting(sectionName, "replacementStrings") & " is not a valid replacement string.")
                Else
                    replacementStrings.Add(pairStr(0), pairStr(1))
                End If
            Next
        End If

        ArtPath = GetSetting(sectionName, "ArtPath")
        tempStr = GetSetting(sectionName, "FlagByte")

        Try
            ' A non-numeric value is left alone. An overflow in CInt or CByte is caught and
            ' logged, leaving MLFlag unchanged. Values of 256 or more are
            ' ignored without a log entry.
            If Not tempStr Is Nothing Then
                If IsNumeric(tempStr) Then
                    i = CInt(tempStr)
                    If i < 256 Then
                        ' For example, "255.4" gives i = 255 and stores 255, while "255.6" rounds
                        ' to 256 and is skipped. A value like "-1" passes the check, but CByte
                        ' then throws, and the catch handles it.
                        MLFlag = CByte(tempStr)
                    End If
                End If
            End If
        Catch ex As Exception
            LogStatus("Non-numeric value for FlagByte in registry: " & tempStr)
        End Try

        MMDirectory = GetSetting(sectionName, "MMDirectory")

        logFileDirectory = GetSetting(sectionName, "LogfileDirectory")

        tempStr = GetSetting(sectionName, "dateString")
        ' dateString keeps its current value unless a non-empty one is saved.
        If tempStr <> "" Then dateString = tempStr

        defaultFileType = GetSetting(sectionName, "defaultFileType")
        If defaultFileType = "" Then defaultFileType = "Prompt"

        ' When no country matches, GetSearchCountry reaches the end without a Return and hands
        ' back the type's default value. The check below relies on that default having countryAbbr
        ' set to Nothing. The match on the abbreviation ignores case.
        searchCountry = GetSearchCountry(GetSetting(sectionName, "Amazon"))

        If searchCountry.countryAbbr Is Nothing Then
            searchCountry = searchCountries(0)
        End If
        theForm.cmbRating.Items.Clear()
        ratings = GetSetting(sectionName, "Ratings")
        If ratings = "" Then
            ' With no saved ratings, the lower-cased country abbreviation is used and saved back
            ' at once. This is why searchCountry must be settled first.
            ratings = searchCountry.countryAbbr.ToLower
            SaveSetting(sectionName, "Ratings", ratings)
        End If

        tempStr = GetSetting(sectionName, "formFont")
        If tempStr <> "" Then
            ' The font is stored as "name:size". For example, "Arial:9" gives a 9-point Arial
            ' font.
            Dim arrayStr As String() = tempStr.Split(":")
            Dim fs As Single

            If Not Single.TryParse(arrayStr(1), fs) Then
                LogError(arrayStr(1) & " is not a valid single.")
            ElseIf fs < 5 Then
                LogError(fs & " is too small a value ignored.")
                ' A size under 5 removes the saved font entry. Registry value names ignore case,
                ' so "formfont" matches the "formFont" key read above.
                DeleteSetting(sectionName, "formfont")
            Else
                formFont = New Font(arrayStr(0), fs)
            End If
        End If

        tempStr = GetSetting(sectionName, "defaultLanguage")
        If tempStr = "" Then
            ' With no saved language, the first LanguageCodes entry becomes the default, and its
            ' ISO 639-2 code is derived from its name.
            TVDBDefaultLanguage = LanguageCodes(0)
            TVDBDefaultLanguage.Code6292 = NameTo6292Code(TVDBDefaultLanguage.name)
        Else
            ' The saved code is kept even if no LanguageCodes entry matches it. In that case name
            ' keeps its previous value, and the ISO 639-2 code is derived from that name.
            TVDBDefaultLanguage.code = tempStr
            For Each field As ISOCode In LanguageCodes
                If field.code = tempStr Then
                    TVDBDefaultLanguage.name = field.name
                    Exit For
                End If
            Next
            TVDBDefaultLanguage.Code6292 = NameTo6292Code(TVDBDefaultLanguage.name)
        End If

        useCount = GetCount()

        tempStr = GetSetting(sectionName, "checkDays")
        Try
            If IsNumeric(tempStr) Then
                ' checkDays is capped at 30 with no lower bound. A non-numeric value leaves
                ' checkForUpdatesDays unchanged, and an overflowing one is caught and logged.
                checkForUpdatesDays = CInt(tempStr)
                If checkForUpdatesDays > 30 Then checkForUpdatesDays = 30
            End If
        Catch ex As Exception
            LogStatus("Bad value for checkDays in registry: " & tempStr)
        End Try

        TVRemovalStrings = New List(Of String)
        tempStr = GetSetting(sectionName, "TVRemovalString")
        ' Removal strings are separated by underscores, and empty pieces are dropped. So "a__b_"
        ' yields ["a","b"], and a missing key yields an empty list.
        Dim arrayStr1() As String = tempStr.Split("_"c)
        For Each field As String In arrayStr1
            tempStr = field
            If tempStr <> "" Then
                TVRemovalStrings.Add(tempStr)
            End If
        Next

        MovieRemovalStrings = New List(Of String)
        tempStr = GetSetting(sectionName, "MovieRemovalString")
        Dim arrayStr2() As String = tempStr.Split("_"c)
        For Each field As String In arrayStr2
            tempStr = field
            If tempStr <> "" Then
                MovieRemovalStrings.Add(tempStr)
            End If
        Next
        tempStr = GetSetting(sectionName, "SearchOrder")
        If tempStr <> "" Then
            For k As Integer = 0 To searchOrder.Length - 1
                ' Every slot is reset to -1 first, so slots that no accepted value fills stay at
                ' -1.
                searchOrder(k) = -1
            Next

            Dim arrayStr3() As String = tempStr.Split(","c)

            i = 0
            For Each field As String In arrayStr3
                tempStr = field
                tempStr = tempStr.Trim
                If Not IsNumeric(tempStr) Then
                    LogError(My.Resources.LA_Strings.LA_String160 & GetSetting(sectionName, "SearchOrder"))
                    ' The first non-numeric field ends parsing. Values accepted before it are
                    ' kept.
                    Exit For
                Else
                    ' Fields of 0 or -1, repeats, and anything past the last slot are skipped
                    ' without a log entry. For example, "2, 3, 2, 0, 4" fills the slots with 2, 3,
                    ' 4 and leaves the rest at -1.
                    If tempStr <> "0" AndAlso tempStr <> "-1" AndAlso Not SearchOrderContains(tempStr) AndAlso i < searchOrder.Length Then
                        Try
                            If IsNumeric(tempStr) Then
                                searchOrder(i) = CInt(tempStr)
                                i += 1
                                If i > searchOrder.Length Then
                                    LogError(My.Resources.LA_Strings.LA_String160 & GetSetting(sectionName, "SearchOrder"))
                                    Exit For
                                End If
                            Else
                                LogStatus("Invalid value for search order: " & tempStr)
                            End If
                        Catch ex As Exception
                            LogStatus("Bad value for search order in registry: " & tempStr)
                        End Try
                    End If
                End If
            Next

            ' This counts raw fields, not accepted ones, so "3,3" still counts as two. When there
            ' are fewer fields than slots, the last slot is forced to TVMaze and overwrites whatever
            ' the loop put there.
            If arrayStr3.Length < searchOrder.Length Then
                searchOrder(searchOrder.Length - 1) = SearchTypes.TVMaze
            End If
        End If


        ' AttachToITunes is called here only when the saved SendToITunes flag is on.
        If sendToITunes Then AttachToITunes()

        lastDir = GetSetting(sectionName, "lastDir")
        Try
            ' GetPathRoot is called only to see whether it throws on a malformed path. Its result
            ' is discarded.
            tempStr = System.IO.Path.GetPathRoot(lastDir)
        Catch ex As Exception
            LogStatus("Value of lastDir in registry was corrupt, setting to current directory.")
            ' A corrupt path is replaced by the current directory and written back, so the next
            ' start reads a usable value.
            lastDir = System.Environment.CurrentDirectory
            SaveSetting(sectionName, "lastDir", lastDir)
        End Try

        For i = 0 To 3
            ' Slots 0 to 3 come from the keys tag1Text to tag4Text.
            tagText(i) = GetSetting(sectionName, "tag" & CStr(i + 1) & "Text")
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the .NET Framework 4 "Full" setup key exists under HKEY_LOCAL_MACHINE.
    ''' Only the key's presence is checked; none of its values are read.
    ''' </summary>
    Friend Function IsNetV4Installed() As Boolean
        Dim key As RegistryKey
        Using baseKey As RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(
            Microsoft.Win32.RegistryHive.LocalMachine, "")
            key = baseKey.OpenSubKey(
            "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
        End Using
        If key Is Nothing Then Return False
        key.Close()
        Return True
    End Function 'IsNetV4Installed
    ''' <summary>
    ''' The argument is converted with CInt. If that fails, the failure is logged and i stays 0, so
    ''' the loop then looks for 0. ReadPreferences passes only numeric strings that are neither "0"
    ''' nor "-1", so the slots it has reset to -1 never match.
    ''' </summary>
    Public Function SearchOrderContains(s As String) As Boolean
        Dim i As Integer

        Try
            i = CInt(s)
        Catch ex As Exception
            LogStatus("SearchOrderContains non-numeric parm: " & s)
        End Try
        For Each o As Integer In searchOrder
            If o = i Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the code of the first Language6292Codes entry whose name matches s, ignoring case.
    ''' When no entry matches, it returns "eng".
    ''' </summary>
    Friend Function NameTo6292Code(s As String) As String
        NameTo6292Code = "eng"
        For Each field As ISOCode In Language6292Codes
            If field.name = s Then
                Return field.code
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns the first entry in searchCountries whose abbreviation equals countryCode, ignoring
    ''' case. If none matches, the function returns the type's default value.
    ''' </summary>
    Public Function GetSearchCountry(countryCode As String) As searchCountryStruct
        For Each ci As searchCountryStruct In searchCountries
            If countryCode = ci.countryAbbr Then Return ci
        Next
    End Function

    ''' <summary>
    ''' Queries WMI for network adapter configurations and returns the MAC address of the first
    ''' adapter with IPEnabled set.
    ''' </summary>
    Public Function getMacAddress() As String
        Dim mc As System.Management.ManagementClass
        ' Create Management class object
        getMacAddress = ""
        Try
            mc = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
            ' Create ManagementObjectCollection to loop over all network adapters
            Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
            For Each mo As System.Management.ManagementObject In moc

                ' Once an address is found, later adapters are still enumerated but ignored.
                If getMacAddress = "" Then
                    ' Only consider adapter with IPEnabled equal to True
                    If Not mo.Properties Is Nothing Then
                        If mo.Properties("IPEnabled").Value Then
                            getMacAddress = mo.Properties("MacAddress").Value.ToString
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            ' Any WMI failure gives "NoNic", while finding no IP-enabled adapter leaves "".
            ' Callers can therefore tell the two cases apart.
            getMacAddress = "NoNic"
        End Try


    End Function
    ''' <summary>
    ''' Returns the ProcessorId of the first processor that reports one, read through WMI.
    ''' </summary>
    Public Function getCPU_ID() As String
        Dim mc As System.Management.ManagementClass
        ' Create Management class object
        getCPU_ID = ""
        Try
            mc = New System.Management.ManagementClass("Win32_Processor")
            ' Create ManagementObjectCollection to loop over all processors
            Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
            For Each mo As System.Management.ManagementObject In moc

                If getCPU_ID = "" Then
                    If Not mo.Properties Is Nothing AndAlso Not mo.Properties("ProcessorId").Value Is Nothing Then
                        getCPU_ID = mo.Properties("ProcessorId").Value.ToString
                    End If
                End If

            Next
        Catch ex As Exception
            getCPU_ID = "Nothing"
        End Try

        ' Both a WMI failure and a missing ProcessorId produce the string "Nothing", so callers
        ' never receive "".
        If getCPU_ID = "" Then getCPU_ID = "Nothing"

    End Function
    ''' <summary>
    ''' Parses one billboard line of four tab-separated fields: level, number, date and message. For
    ''' example, "2{TAB}17{TAB}&lt;date&gt;{TAB}Hi" gives level 2, number 17 and message "Hi". Every
    ''' failure path returns an item whose itemMessage is "", which callers can test for.
    ''' </summary>
    Friend Function ParseBillboard(s As String) As BillboardItem
        Dim arrayStr() As String
        Dim i As BillboardItem
        i = New BillboardItem
        i.itemMessage = ""
        Try
            If s = "" Then
                ParseBillboard = i
                Exit Function
            End If

            arrayStr = s.Split(vbTab)

            ' A line is rejected unless it splits into exactly four fields. That means the message
            ' itself cannot contain a tab.
            If arrayStr.Length <> 4 OrElse Not IsNumeric(arrayStr(0)) OrElse Not IsNumeric(arrayStr(1)) OrElse Not IsDate(arrayStr(2)) Then
                LogStatus(My.Resources.LA_Strings.LA_String161 & s)
                ParseBillboard = i
                Exit Function
            End If

            i.itemLevel = CInt(arrayStr(0))
            i.itemNumber = CInt(arrayStr(1))
            i.itemDate = CDate(arrayStr(2))
            i.itemMessage = arrayStr(3)
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String162 & s)
            ' If CInt or CDate throws partway through, the fields assigned before the failure keep
            ' their values. Only the message is cleared.
            i.itemMessage = ""
        End Try
        Return i
    End Function

End Module
