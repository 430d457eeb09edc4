' Parses the command line for the main form and handles the queue's open, copy and preset toolbar
' actions. ProcessArgs reads every slash switch into form-level flags and paths, collecting all
' other arguments as file names. It then checks switches that conflict, and either starts folder
' watching or opens the collected files. Watching connects up to three FileSystemWatchers to
' FileAdded, which waits until a new file can be read, stops all watchers and passes control to
' the auto-tag timer through autoTagState. Option Compare Text makes every `=` and Select Case
' string comparison below case-insensitive, so "/tvdbalternateorder=Streaming" and "/VE" vs "/ve"
' behave alike.
Option Compare Text

Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Web.HttpUtility

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when the session should not continue: help was shown, a required value is
    ''' missing, a switch is unknown, or modes conflict. It returns True otherwise. A switch that
    ''' takes a value reads it from the next argument and advances argIndex, so the value is not
    ''' collected as a file. Example: "/D lib.db movie.mp4" sets MLDBName to "lib.db" and queues
    ''' only "movie.mp4".
    ''' </summary>
    Private Function ProcessArgs() As Boolean

        'Parse arguments

        Dim args As String()
        Dim argIndex As Integer
        Dim exeNameIndex As Integer
        Dim k As Integer
        Dim defaultLanguage As ISOCode
        Dim fileList As New List(Of String)

        ' args(0) is the executable path, and ExePath keeps everything before "MetaX.exe". For
        ' example, "C:\Apps\MetaX.exe" gives "C:\Apps\". IndexOf is case-sensitive despite Option
        ' Compare Text, and on -1 ExePath is left as it was.
        args = Environment.GetCommandLineArgs()
        exeNameIndex = args(0).IndexOf("MetaX.exe")
        If exeNameIndex <> -1 Then
            ExePath = args(0).Substring(0, exeNameIndex)
        End If

        For argIndex = 1 To args.Length - 1
            ' An empty argument ends parsing here; testing the length first also keeps
            ' ToCharArray()(0) below from indexing an empty array.
            If args(argIndex).Length < 1 Then
                LogError("Parameter " & args(argIndex) & " not valid")
                Return False
            End If

            ' Anything not starting with "/", or naming an existing file or folder (an absolute
            ' path under Mono), is a file name. Files are opened only after every switch has been
            ' read, so switches apply wherever they appear.
            Dim firstChar As Char = args(argIndex).ToCharArray()(0)
            If firstChar = "/" AndAlso Not IO.File.Exists(args(argIndex)) AndAlso Not IO.Directory.Exists(args(argIndex)) Then

                ' Dispatch uses only the upper-cased second character, so "/d" equals "/D". Longer
                ' forms such as /AT, /NR, /VE, /WM and /XP are told apart inside each case by the
                ' argument's length or its later characters.
                Select Case Char.ToUpper(args(argIndex).ToCharArray()(1))
                    Case "?", "H"
                        Usage()
                        'Need to call this here or Main will start a session
                        Return False

                    ' "/A path" sets autoTagPath and "/AT path" sets autoTagDirectory. Any other
                    ' third letter, a longer switch, or no following argument logs an error and
                    ' stops parsing.
                    Case "A"
                        If argIndex < args.Length - 1 Then
                            If args(argIndex).Length = 2 Then
                                argIndex += 1
                                autoTagPath = args(argIndex)
                            ElseIf args(argIndex).Length = 3 Then
                                If args(argIndex).Substring(2).ToLower = "t" Then
                                    argIndex += 1
                                    autoTagDirectory = args(argIndex)
                                Else
                                    LogError(args(argIndex) & My.Resources.LA_Strings.LA_String496)
                                    Usage()
                                    Return False
                                End If
                            Else
                                LogError(args(argIndex) & My.Resources.LA_Strings.LA_String496)
                                Usage()
                                Return False
                            End If
                        Else
                            LogError(My.Resources.LA_Strings.LA_String497)
                            Return False
                        End If

                    ' Batch tagging turns autoSearch off. Otherwise the search at the end of
                    ' ProcessArgs could fire when exactly one queued item is selected.
                    Case "B"
                        batchTag = True
                        If autoSearch Then
                            autoSearch = False
                            LogStatus(My.Resources.LA_Strings.LA_String498)
                        End If

                    Case "C"
                        exitOnAutoTag = True

                    Case "D" 'database
                        If argIndex < args.Length - 1 Then
                            argIndex += 1
                            MLDBName = args(argIndex)
                        Else
                            LogError(My.Resources.LA_Strings.LA_String499)
                            Return False
                        End If

                    Case "E"
                        'pointless flag

                    Case "F"
                        If args(argIndex).ToLower = "/fi" Then
                            If Not dumpTagDataDirectory = "" Then
                                LogError("Can only have one of /FI /FO at a time")
                            Else
                                If argIndex < args.Length - 1 Then
                                    argIndex += 1
                                    readTagDataFilename = args(argIndex)
                                Else
                                    LogError("/F must be followed by a directory name.")
                                End If
                            End If
                        ElseIf args(argIndex).ToLower = "/fo" Then
                            If Not readTagDataFilename = "" Then
                                LogError("Can only have one of /FI /FO at a time")
                            Else
                                If argIndex < args.Length - 1 Then
                                    argIndex += 1
                                    dumpTagDataDirectory = args(argIndex)
                                Else
                                    LogError("/F must be followed by a directory name.")
                                End If
                            End If
                        Else
                            LogError("/F must be either /FI or /FO")
                            Return False
                        End If

                    Case "G"
                        fixPlex = True
                        LogStatus("fixPlex set to true.")

                    ' /I given as the last argument is ignored without any message.
                    Case "I"
                        If argIndex < args.Length - 1 Then
                            argIndex += 1
                            coverArtFilename = args(argIndex)
                            LogStatus("coverArtFilename = " & args(argIndex))
                        End If

                    Case "J"
                        catIDtoKeyword = True
                        LogStatus("catIDtoKeyword set to true.")

                    Case "K"
                        chapNoCopy = True
                        LogStatus("chapNoCopy set tot true.")

                    ' The current language is saved and then cleared. The code is set from the
                    ' next argument, and the name and Code6292 are filled from the first
                    ' LanguageCodes entry whose code matches, ignoring case. If nothing matches,
                    ' the name stays empty and the saved language is restored. For example, "/L
                    ' zz" with no such entry keeps the previous language and logs an error.
                    Case "L"
                        defaultLanguage = TVDBDefaultLanguage
                        TVDBDefaultLanguage = Nothing
                        If argIndex < args.Length - 1 Then
                            argIndex += 1
                            TVDBDefaultLanguage.code = args(argIndex)
                            For Each l As ISOCode In LanguageCodes
                                If l.code = args(argIndex) Then
                                    TVDBDefaultLanguage.name = l.name
                                    TVDBDefaultLanguage.Code6292 = NameTo6292Code(TVDBDefaultLanguage.name)
                                    Exit For
                                End If
                            Next
                            If TVDBDefaultLanguage.name = "" Then
                                TVDBDefaultLanguage = defaultLanguage
                                LogError(args(argIndex) & My.Resources.LA_Strings.LA_String500)
                            End If
                        Else
                            LogError(My.Resources.LA_Strings.LA_String501)
                            Return False
                        End If

                    Case "M"
                        startMinimized = True

                    ' "/N" alone sets oneDigitSeason and "/NR" sets dontRename. Any other third
                    ' character is accepted silently and changes nothing.
                    Case "N"
                        If args(argIndex).Length > 2 Then
                            If Char.ToLower(args(argIndex).ToCharArray()(2)) = "r" Then
                                dontRename = True
                                LogStatus("dontRename set to true.")
                            End If
                        Else
                            LogStatus("oneDigitSeason set to true.")
                            oneDigitSeason = True
                        End If

                    Case "O"
                        runOffline = True
                        LogStatus("runOffline set to true.")

                    ' With a following argument, each comma-separated name is passed to
                    ' ImportPreferences in order, e.g. "a.xml,b.xml". Because that argument is
                    ' always consumed, a file placed right after /P is imported rather than
                    ' queued. When /P is the last argument it instead enables adult titles.
                    Case "P"
                        If argIndex < args.Length - 1 Then
                            argIndex += 1
                            For Each s As String In args(argIndex).Split(",")
                                ImportPreferences(s, False)
                            Next
                            usingPrefFile = True
                        Else
                            returnAdultTitles = True
                        End If

                    ' A trailing backslash is ensured so later code can append a file name
                    ' straight to taggedDirAlternate; "/Q" as the last argument is ignored.
                    Case "Q"
                        If argIndex < args.Length - 1 Then
                            argIndex += 1
                            taggedDirAlternate = args(argIndex)
                            If Not taggedDirAlternate.EndsWith("\") Then
                                taggedDirAlternate += "\"
                            End If
                        End If

                    Case "R"
                        noAttribution = True
                        LogStatus("noAttribution set to true.")

                    Case "S"
                        dontReplaceSearch = True
                        LogStatus("dontReplaceSearch set to true.")

                    ' "/T" alone makes TV Show the default type. "/TVDBAlternateOrder" without "="
                    ' sets tvdbAlternateOrder. With "=", the text after it chooses streaming or
                    ' production order, matched without regard to case. Any other "/T..." form
                    ' shows a message box but parsing continues.
                    Case "T"
                        If args(argIndex).Length > 2 Then
                            If args(argIndex).ToLower.StartsWith("/tvdbalternateorder") Then
                                k = args(argIndex).IndexOf("=")
                                If k <> -1 Then
                                    ' Overwriting args(argIndex) with the value after "=" only
                                    ' affects this iteration's matching and error text, since the
                                    ' loop then moves on.
                                    args(argIndex) = args(argIndex).Substring(k + 1)
                                    Select Case args(argIndex)
                                        Case "streaming"
                                            tvdbStreamingOrder = True
                                        Case "production"
                                            tvdbProductionOrder = True
                                        Case Else
                                            LogError(args(argIndex) & " is not a valid TVDB alternate order.")
                                    End Select
                                Else
                                    tvdbAlternateOrder = True
                                End If
                            Else
                                MsgBox("Invalid parm: " & args(argIndex))
                            End If
                        Else
                            defaultFileType = "TV Show"
                        End If

                    Case "U"
                        justUpdate = True

                    Case "V"
                        ' "/V" alone makes Movie the default type. When the rest of the switch
                        ' equals the LA_String504 resource text, a following argument that is
                        ' numeric and not a switch is consumed into VMMinimum: "3" gives 3, while
                        ' a file name is left to be queued. "/VE" sets virtualEntries.
                        If args(argIndex).Length = 2 Then
                            defaultFileType = "Movie"
                        Else
                            If args(argIndex).Substring(1).ToUpper = My.Resources.LA_Strings.LA_String504 Then
                                If args.Length > argIndex + 1 AndAlso Not args(argIndex + 1).Substring(0, 1) = "/" AndAlso IsNumeric(args(argIndex + 1)) Then
                                    VMMinimum = CInt(args(argIndex + 1))
                                    argIndex += 1
                                End If
                                enableVMCheck = True
                            ElseIf args(argIndex).Substring(1).ToUpper = "VE" Then
                                virtualEntries = True
                            End If
                        End If

                    ' "/W", "/WT" and "/WM" name the folder to watch for all files, TV shows and
                    ' movies. argIndex is advanced even when the switch form is rejected, so the
                    ' folder argument is never mistaken for a file.
                    Case "W"
                        If argIndex < args.Length - 1 Then
                            If args(argIndex).Length = 2 Then
                                watchPath = args(argIndex + 1)
                            ElseIf args(argIndex).Length = 3 Then
                                If Char.ToUpper(args(argIndex).ToCharArray()(2)) = "T" Then
                                    watchPathTV = args(argIndex + 1)
                                ElseIf Char.ToUpper(args(argIndex).ToCharArray()(2)) = "M" Then
                                    watchPathMovie = args(argIndex + 1)
                                Else
                                    LogError(My.Resources.LA_Strings.LA_String502)
                                End If
                            Else
                                LogError(My.Resources.LA_Strings.LA_String503)
                            End If
                            argIndex += 1
                        Else
                            LogError(My.Resources.LA_Strings.LA_String497)
                            Return False
                        End If

                    ' "/X" alone sets dontCreateChapter and "/XP" sets XPSupport; other "/X..."
                    ' forms do nothing.
                    Case "X"
                        If args(argIndex).Length = 2 Then
                            dontCreateChapter = True
                            LogStatus("dontCreateChapter set to true.")
                        ElseIf args(argIndex).Substring(1).ToUpper = "XP" Then
                            XPSupport = True
                            LogStatus("XPSupport set to true.")
                        End If

                    Case "Y"
                        enableDebug = True

                    Case "Z"
                        DontWriteTitle = True
                        LogStatus("DontWriteTitle set to true.")

                    ' Any other letter shows the usage text, logs the bad argument and stops
                    ' parsing.
                    Case Else
                        Usage()
                        LogError(My.Resources.LA_Strings.LA_String505 & args(argIndex).ToString)
                        Return False
                End Select
            Else
                ' Non-switch arguments are only collected here; they are opened once after the
                ' loop, when all switches are known.
                fileList.Add(args(argIndex))
            End If
        Next

        'Fix up command line flags.
        If batchTag = True AndAlso fileList.Count = 0 Then
            MsgBox(My.Resources.LA_Strings.LA_String506)
            Me.Close()
            Return False
        End If
        ' Watching cannot be combined with an auto-tag path or command-line files. Otherwise
        ' startWatch runs here, after every switch has been applied.
        If watchPath <> "" OrElse watchPathMovie <> "" OrElse watchPathTV <> "" Then
            If autoTagPath <> "" OrElse fileList.Count > 0 Then
                MsgBox(My.Resources.LA_Strings.LA_String507)
                Me.Close()
                Return False
            Else
                startWatch()
            End If
        End If

        ' syncMovieLibrary comes from preferences, which may have been loaded by /P earlier in the
        ' loop. A failed /VE is switched off with a message but does not end the session.
        If virtualEntries AndAlso Not syncMovieLibrary Then
            MsgBox("/VE can only be used if SyncMovieLibrary set in Preferences.")
            virtualEntries = False
        End If

        ' After OpenMovieFiles, a search runs only if autoSearch is on and exactly one queue item
        ' is selected. If the search button's label differs from SearchButtonText it is clicked
        ' once first, and the final click always follows.
        If fileList.Count > 0 Then
            OpenMovieFiles(fileList.ToArray, "")
            If autoSearch AndAlso lvQueue.SelectedItems.Count = 1 Then
                If btnSearchGo.Text <> SearchButtonText Then
                    btnSearchGo_Click(Nothing, Nothing)
                End If
                btnSearchGo_Click(Nothing, Nothing)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Disables the Open and Auto Tag toolbar buttons so files cannot be opened by hand while
    ''' watching. Each non-empty watch path gets Created and Renamed handlers that both lead to
    ''' FileAdded, so a file copied or renamed into the folder triggers tagging. The state is then
    ''' set to ProcessCmdLine and AutoTimer polls every 500 ms.
    ''' </summary>
    Private Sub startWatch()

        tsbAutoTag.Enabled = False
        tsbOpen.Enabled = False
        If watchPath <> "" Then
            watchAutoTag.Path = watchPath
            AddHandler watchAutoTag.Created, AddressOf FileAdded
            AddHandler watchAutoTag.Renamed, AddressOf FileAdded
            watchAutoTag.EnableRaisingEvents = True
            LogStatus(My.Resources.LA_Strings.LA_String508 & watchPath)
        End If
        If watchPathTV <> "" Then
            watchAutoTagTV.Path = watchPathTV
            AddHandler watchAutoTagTV.Created, AddressOf FileAdded
            AddHandler watchAutoTagTV.Renamed, AddressOf FileAdded
            watchAutoTagTV.EnableRaisingEvents = True
            LogStatus(My.Resources.LA_Strings.LA_String508 & watchPathTV)
        End If
        If watchPathMovie <> "" Then
            watchAutoTagMovie.Path = watchPathMovie
            AddHandler watchAutoTagMovie.Created, AddressOf FileAdded
            AddHandler watchAutoTagMovie.Renamed, AddressOf FileAdded
            watchAutoTagMovie.EnableRaisingEvents = True
            LogStatus(My.Resources.LA_Strings.LA_String508 & watchPathMovie)
        End If
        autoTagState = atState.ProcessCmdLine
        AutoTimer.Interval = 500
        AutoTimer.Start()
    End Sub

    ''' <summary>
    ''' Does nothing until the new file can be opened for reading. It also does nothing if
    ''' CheckFileCopyComplete gives up, leaving the watchers running. On success all three watchers
    ''' are stopped, so further arrivals raise no events while the auto-tag pass started through
    ''' autoTagState and TimerOn runs.
    ''' </summary>
    Friend Sub FileAdded(ByVal source As Object, ByVal e As FileSystemEventArgs)

        If Not CheckFileCopyComplete(e.FullPath) Then Exit Sub

        watchAutoTag.EnableRaisingEvents = False
        watchAutoTagMovie.EnableRaisingEvents = False
        watchAutoTagTV.EnableRaisingEvents = False
        autoTagState = atState.ProcessCmdLine
        TimerOn()
    End Sub

    ''' <summary>
    ''' Polls until the file can be opened for reading, e.g. once a copy into a watched folder
    ''' releases its lock. A missing file gives False, KillSwitch gives False, and any open failure
    ''' is swallowed and retried after 500 ms. There is no time limit; only these conditions end the
    ''' loop.
    ''' </summary>
    Friend Function CheckFileCopyComplete(ByVal fn As String) As Boolean

        Dim t As FileStream

        t = Nothing

        Do
            If KillSwitch = True Then
                Return False
            End If
            Try
                If IO.File.Exists(fn) Then
                    t = IO.File.OpenRead(fn)
                    Exit Do
                Else
                    Return False
                End If
            Catch ex As Exception
                Thread.Sleep(500)
            End Try
        Loop

        ' The stream was opened only to prove the file is readable, so it is closed at once.
        If Not t Is Nothing Then
            t.Close()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reuses the URLs form as a list picker filled with every entry of LanguageCodes. It
    ''' preselects the entry whose code matches abbr, ignoring case. OK returns the selected entry.
    ''' Cancel returns an ISOCode whose code is empty, which callers can test to detect that no
    ''' language was chosen.
    ''' </summary>
    Friend Function GetLanguage(ByVal abbr As String) As ISOCode

        Dim hF As New URLs
        Dim i As Integer
        Dim l As ISOCode = Nothing

        l = Nothing
        hF.Text = My.Resources.LA_Strings.LA_String509
        hF.Width = 240
        hF.Height = 800
        hF.btnOK.Width = 75
        hF.btnOK.Left = 20
        hF.btnCancel.Width = 75
        hF.btnCancel.Left = 130
        For Each p As ISOCode In LanguageCodes
            l = p
            hF.lbURLs.Items.Add(l)
        Next

        For i = 0 To hF.lbURLs.Items.Count - 1
            l = CType(hF.lbURLs.Items(i), ISOCode)
            If l.code = abbr Then
                hF.lbURLs.SelectedIndex = i
                Exit For
            End If
        Next i

        If hF.ShowDialog = Windows.Forms.DialogResult.OK Then
            Return CType(hF.lbURLs.SelectedItem, ISOCode)
        Else
            l.code = ""
            Return l
        End If
    End Function

    ''' <summary>
    ''' Tests that a folder can be written by creating it if needed, then writing and deleting
    ''' test.dat. p is joined without a separator, so it must end in one: "C:\Data\" probes
    ''' "C:\Data\test.dat", but "C:\Data" would write "C:\Datatest.dat". An empty path or any
    ''' exception gives False.
    ''' </summary>
    Friend Function ProbeDirectory(ByVal p As String) As Boolean

        If p = "" Then
            Return False
        End If

        Try
            If Not IO.Directory.Exists(p) Then
                IO.Directory.CreateDirectory(p)
            End If

            Dim sw As New StreamWriter(p & "test.dat")
            sw.WriteLine("test")
            sw.Close()

            If File.Exists(p & "test.dat") Then
                File.Delete(p & "test.dat")
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds the whole help text into one message box, mixing localized resource strings with
    ''' literal English lines aligned by tabs. ProcessArgs shows it for /? and /H and on several
    ''' parse errors, returning False afterwards.
    ''' </summary>
    Friend Sub Usage()
        'croak

        MsgBox(My.Resources.LA_Strings.LA_String510 & vbCrLf & _
        vbCrLf & vbTab & My.Resources.LA_Strings.LA_String511 & _
        vbTab & My.Resources.LA_Strings.LA_String512 & _
        vbCrLf & vbTab & "/P" & vbTab & vbTab & "Include Adult titles in search results" & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String513 & vbTab & My.Resources.LA_Strings.LA_String514 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String515 & vbTab & My.Resources.LA_Strings.LA_String516 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String517 & vbTab & vbTab & My.Resources.LA_Strings.LA_String518 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String519 & vbTab & My.Resources.LA_Strings.LA_String520 & vbCrLf & vbTab & _
        "/E" & vbTab & vbTab & "Use My Documents folder for data files." & vbCrLf & vbTab & _
        "/FI <filename>" & vbTab & "CSV file with info files to update." & vbCrLf & vbTab & _
        "/FO <directory>" & vbTab & "Create CSV file with info for all files." & vbCrLf & vbTab & _
        "/G" & vbTab & vbTab & "Don't put spaces after genres." & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String521 & vbTab & My.Resources.LA_Strings.LA_String522 & vbCrLf & vbTab & _
        "/J" & vbTab & vbTab & "Copy CNID into keyword field." & vbCrLf & vbTab & _
        "/K" & vbTab & vbTab & "Don't copy chapters when doing a copy." & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String523 & vbTab & My.Resources.LA_Strings.LA_String524 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String525 & vbTab & vbTab & My.Resources.LA_Strings.LA_String526 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String527 & vbTab & vbTab & My.Resources.LA_Strings.LA_String528 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String529 & vbTab & vbTab & My.Resources.LA_Strings.LA_String530 & vbCrLf & vbTab & _
        "/P" & vbTab & vbTab & "Return Adult titles in search results" & vbCrLf & vbTab & _
        "/Q <directory>" & vbTab & "Alternate directory to play tagged files." & vbCrLf & vbTab & _
        "/R" & vbTab & vbTab & "No MetaX attribution in NFO files." & vbCrLf & vbTab & _
        "/S" & vbTab & vbTab & "don't replace periods and spaces in search." & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String533 & vbTab & vbTab & My.Resources.LA_Strings.LA_String534 & vbCrLf & vbTab & _
        "/TVDBAlternateOrder Use alternate order for episodes when using TVDB" & vbCrLf & vbTab & _
        "/TVDBAlternateOrder=streaming Use streaming order for episodes when using TVDB" & vbCrLf & vbTab & _
        "/TVDBAlternateOrder=production Use production order for episodes when using TVDB" & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String535 & vbTab & My.Resources.LA_Strings.LA_String536 & vbCrLf & _
        vbTab & vbTab & vbTab & My.Resources.LA_Strings.LA_String537 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String540 & vbTab & My.Resources.LA_Strings.LA_String536 & vbCrLf & _
        vbTab & vbTab & vbTab & My.Resources.LA_Strings.LA_String541 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String538 & vbTab & My.Resources.LA_Strings.LA_String536 & vbCrLf & _
        vbTab & vbTab & vbTab & My.Resources.LA_Strings.LA_String539 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String542 & vbTab & vbTab & My.Resources.LA_Strings.LA_String543 & vbCrLf & vbTab & _
        "/VE" & vbTab & vbTab & "Used with MovieLibrary, make this virtual." & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String546 & vbTab & vbTab & My.Resources.LA_Strings.LA_String547 & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String544 & vbTab & vbTab & My.Resources.LA_Strings.LA_String545 & vbCrLf & vbTab & _
        "/XP" & vbTab & vbTab & "Windows Vista and XP Support" & vbCrLf & vbTab & _
        "/Y" & vbTab & vbTab & "Enable debug" & vbCrLf & vbTab & _
        "/Z" & vbTab & vbTab & "Don't write title (for Plex)" & vbCrLf & vbTab & _
        My.Resources.LA_Strings.LA_String550 & vbTab & vbTab & My.Resources.LA_Strings.LA_String551 & vbCrLf & vbTab & _
        "<files>" & vbTab & vbTab & My.Resources.LA_Strings.LA_String552)

    End Sub

    ''' <summary>
    ''' The modifier held at click time chooses the source: Shift opens a folder browser, and Alt
    ''' reuses the AddPreset dialog as a prompt for a typed folder path. Any other state, including
    ''' Shift combined with Ctrl, opens a multi-select file dialog. KillSwitch is cleared before any
    ''' opening starts.
    ''' </summary>
    Private Sub tsbOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbOpen.Click

        Dim fullNames As String()
        Dim x As Integer
        Dim open As OpenFileDialog

        'open a file
        KillSwitch = False
        If Control.ModifierKeys = Keys.Shift Then
            Dim folderDlg As New FolderBrowserDialog
            ' With no remembered folder, the dialog starts in the process's current directory.
            If lastDir = "" Then
                folderDlg.SelectedPath = Environment.CurrentDirectory
            Else
                folderDlg.SelectedPath = lastDir
            End If

            If folderDlg.ShowDialog = DialogResult.OK Then
                fullNames = OpenDirectory(folderDlg.SelectedPath)
                OpenMovieFiles(fullNames, "")
                Me.Text = "MetaX"
                Application.DoEvents()
            End If
        ElseIf Control.ModifierKeys = Keys.Alt Then
            Dim ds As AddPreset
            ds = New AddPreset
            ds.Label1.Text = My.Resources.LA_Strings.LA_String556
            ds.Text = My.Resources.LA_Strings.LA_String557

            If ds.ShowDialog = DialogResult.OK Then
                fullNames = OpenDirectory(ds.tbPresetName.Text)
                OpenMovieFiles(fullNames, "")
                Me.Text = "MetaX"
                Application.DoEvents()
                KillSwitch = False
            End If
        Else
            open = New OpenFileDialog
            open.AddExtension = True
            open.Multiselect = True
            open.CheckFileExists = True
            open.Filter = My.Resources.LA_Strings.LA_String558 & My.Resources.LA_Strings.LA_String559
            open.Title = My.Resources.LA_Strings.LA_String560
            If lastDir = "" Then
                open.InitialDirectory = Environment.CurrentDirectory
            Else
                open.InitialDirectory = lastDir
            End If
            If open.ShowDialog = DialogResult.OK Then
                If Not open.FileNames Is Nothing Then
                    If open.FileNames.Length <> 0 Then
                        ' One name longer than maxPathLength cancels the whole selection, not just
                        ' that file.
                        For x = 0 To open.FileNames.Length - 1
                            'Watch this id OS supports names longer than maxPathLength (255).
                            If open.FileNames(x).Length > maxPathLength Then
                                MsgBox(open.FileNames(x) & My.Resources.LA_Strings.LA_String561)
                                Exit Sub
                            End If
                        Next

                        ' The first selected file goes to RememberLastDirectory before opening,
                        ' with False as its second argument.
                        RememberLastDirectory(open.FileNames(0), False)

                        OpenMovieFiles(open.FileNames, "")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Purchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Shows the Copy dialog modally; its result is not used here.
    ''' </summary>
    Private Sub tsbCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCopy.Click
        Dim cd As Copy

        cd = New Copy

        cd.ShowDialog()
    End Sub


    ''' <summary>
    ''' Needs at least one selected queue item and tag data from GetMpdFromTags, which seeds the
    ''' Presets dialog. UpdateFromOldFiles runs before the listing, so the files it updates are
    ''' included. Each .pst in DBPath is listed with its last four characters removed, e.g.
    ''' "Drama.pst" becomes "Drama". On OK, ReadPST loads the chosen preset. CopyChecked applies it
    ''' to every selected item, and each item's icon is reset to image 0.
    ''' </summary>
    Private Sub tsbPresets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPresets.Click
        'apply a preset to the selected items

        Dim c As ListViewItem
        Dim d As MP4Data
        Dim mpd As MP4Data
        Dim t As String
        Dim pst1 As String
        Dim y As Presets
        Dim fileList As Array


        If lvQueue.SelectedItems.Count = 0 Then
            LogError(My.Resources.LA_Strings.LA_String562)
            Exit Sub
        End If

        mpd = GetMpdFromTags()
        If mpd Is Nothing Then
            LogError(My.Resources.LA_Strings.LA_String563)
            Exit Sub
        End If

        y = New Presets(mpd)

        UpdateFromOldFiles("*.pst")


        fileList = Directory.GetFiles(DBPath, "*.pst")
        For Each t In fileList
            pst1 = GetBaseName(t)
            y.lbPresets.Items.Add(pst1.Substring(0, pst1.Length - 4))
        Next

        If y.ShowDialog = DialogResult.OK Then
            If y.lbPresets.SelectedIndex <> -1 Then
                d = ReadPST(CStr(y.lbPresets.SelectedItem))
                If d IsNot Nothing Then
                    For Each c In lvQueue.SelectedItems
                        CType(c.Tag, MP4Data).CopyChecked(d)
                        c.ImageIndex = 0
                    Next

                    ' With one item selected the display is cleared and redrawn from that item, so
                    ' the shown fields include the values just copied from the preset.
                    If lvQueue.SelectedItems.Count = 1 Then
                        ClearDisplay(False)
                        DecodeMPD(CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data), True)
                    End If
                End If

            End If
        End If
    End Sub

End Class
