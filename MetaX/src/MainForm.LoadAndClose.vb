' Startup and shutdown of the main window. Load reads preferences and saved settings and applies
' them to the toolbar, the window placement and flags. It picks the database and log directories,
' fills the genre, country and image lists, and then handles command-line modes, some of which run
' and close the form at once. It may also start AutoTimer for automatic tagging. Closing asks
' about pending queue items, stops work, saves genres, archive and window placement, closes the
' log and offers to show it. Load sets shared fields such as theForm, DBPath and logFileDirectory,
' so later steps and TimerOn depend on its order.
Option Compare Text

Imports System.Web
Imports System.Text
Imports System.Threading

Imports HtmlAgilityPack
Imports System.Xml.Serialization
Imports System.Xml.XPath
#Disable Warning BC42016 ' Conversion from 'Boolean' to 'Integer' is not valid.
#Disable Warning BC42016 ' Conversion from 'Integer' to 'Boolean' is not valid.
#Disable Warning BC42016 ' Conversion from 'String' to 'Integer' is not valid.
#Disable Warning BC42016 ' Conversion from 'Boolean' to 'Integer' is not valid.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Structures"


#End Region

#Region "Declarations"

#End Region
    ''' <summary>
    ''' Starts AutoTimer on the UI thread. When called from another thread it re-enters itself
    ''' through theForm.Invoke. It relies on theForm, which Load sets, so it must not run before
    ''' Load.
    ''' </summary>
    Friend Sub TimerOn()
        If theForm.InvokeRequired Then
            Dim d As New TimerOnCB(AddressOf TimerOn)
            theForm.Invoke(d, Nothing)
        Else
            AutoTimer.Start()
        End If
    End Sub

    Private Sub MainForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load


        Dim smallImageList As New ImageList
        Dim resultsImageList As New ImageList

        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine


        ' theForm is published first because TimerOn and other cross-thread callers marshal
        ' through it.
        theForm = Me
        SearchButtonText = btnSearchGo.Text

        lvResults.ListViewItemSorter = New ListViewSorter



        myEncoderParameters.Param(0) = myEncoderParameter

        Dim ici As Drawing.Imaging.ImageCodecInfo

        ' The loop keeps each encoder in jpgEncoder and stops at the first one whose MIME type is
        ' "image/jpeg".
        For Each ici In Drawing.Imaging.ImageCodecInfo.GetImageEncoders
            jpgEncoder = ici
            If jpgEncoder.MimeType = "image/jpeg" Then
                Exit For
            End If
        Next

        If jpgEncoder Is Nothing Then
            LogError("Could not find the encoder for jpeg's.  Cover art will not be saved.")
        End If

        ' File-related menus start disabled until a file is opened.
        FileOpenMenus(False)

        Dim MetaXPath As String
        Try
            MetaXPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\MetaX\"
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String478 & " " & ex.Message)
            MetaXPath = ""
        End Try

        ExePath = System.IO.Directory.GetCurrentDirectory & "\"

        For Each genre In standardGenres
            lbGenre.Items.Add(genre)
        Next

        ' Preferences must be read here, before the toolbar flags, menuItemSize, paths and font
        ' below use the values it loads.
        ReadPreferences(Nothing)


        tsbArchive.Visible = showArchive
        tsbAutoTag.Visible = showAutotag
        tsbCopy.Visible = showCopy
        tsbGrabber.Visible = showFrameGrabber
        tsbIMDBBrowser.Visible = showIMDB
        tsbOpen.Visible = showOpenFile
        tsbPresets.Visible = showPresets
        tsbToggle.Visible = showCheckAll
        tsbWatch.Visible = showWatch
        tsbWrite.Visible = showWrite

        ' Sizes outside 1..68 are treated as 68, the full-size layout the designer offsets below
        ' assume.
        If menuItemSize = 0 OrElse menuItemSize > 68 Then
            menuItemSize = 68
        End If

        MainToolStrip.ImageScalingSize = New System.Drawing.Size(menuItemSize, menuItemSize)

        ' Smaller toolbar icons free vertical space: each group moves up and grows by 68 minus the
        ' icon size. For example, a size of 48 moves gbSearch up 20 pixels and makes it 20 pixels
        ' taller. gbQueue and lStatus only move.
        gbSearch.Top -= (68 - menuItemSize)
        gbResults.Top -= (68 - menuItemSize)
        gbMain.Top -= (68 - menuItemSize)
        gbQueue.Top -= (68 - menuItemSize)
        lStatus.Top -= (68 - menuItemSize)
        lbStatus.Top -= (68 - menuItemSize)

        gbSearch.Height += (68 - menuItemSize)
        gbResults.Height += (68 - menuItemSize)
        gbMain.Height += (68 - menuItemSize)
        lbStatus.Height += (68 - menuItemSize)

        myGuid = GetGUID()

        DLSource = My.Settings.Download
        ReadServiceSettings()

        Dim temp As String = ""
        ' Builds a string of 51 "%s" tokens, which goes to the debug output below.
        For i As Integer = 0 To 50
            temp &= "%s"
        Next

        OutputDebugString(temp)


        ' When the wrapper reports an attached debugger, the form closes and the rest of startup
        ' is skipped.
        If MP4V2Wrapper.IsDebuggerPresent() Then
            Me.Close()
            Exit Sub
        End If

        ' An empty userName shows the Unregistered dialog before startup continues.
        If userName = "" Then
            Dim f As New Unregistered
            f.ShowDialog()
        End If

        gauntlet = True

        If userName = "Try Again" Then
            maxUseCount = 10
        End If

        userRegKey = GetSetting(sectionName, GetText(txt3))


        OpenStartupFile()

        Try
            ' DBPath defaults to Program Files\MetaX\. If that folder cannot be resolved, it falls
            ' back to the Documents path, which may itself be empty.
            DBPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\MetaX\"
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String479)
            DBPath = MetaXPath
        End Try
        Try
            ' The Documents folder is used when the flag asks for it or the Program Files folder
            ' fails the probe. If that folder also fails, DBPath becomes empty and the failure is
            ' logged.
            If GetMyDocumentsFlag() OrElse Not ProbeDirectory(DBPath) Then

                If ProbeDirectory(MetaXPath) Then
                    DBPath = MetaXPath
                Else
                    LogError(My.Resources.LA_Strings.LA_String480 & DBPath & My.Resources.LA_Strings.LA_String481 & MetaXPath)

                    DBPath = ""

                End If
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String482)
        End Try

        ' An unset log directory follows the database directory.
        If logFileDirectory = "" Then
            logFileDirectory = DBPath
        End If

        ' At most two attempts. If access is denied, the loop retries once in MetaXPath. If that
        ' is also denied, or MetaXPath is empty, logFileDirectory becomes "" and the loop
        ' condition ends it. Any other failure is logged once and logging stays off, since LogFile
        ' remains unset.
        While logFileDirectory <> Nothing
            Try
                If Not System.IO.Directory.Exists(logFileDirectory) Then
                    System.IO.Directory.CreateDirectory(logFileDirectory)
                End If
                LogFile = New System.IO.StreamWriter(logFileDirectory & "MetaX.log")
                LogFile.AutoFlush = True
            Catch ioex As IO.IOException
                LogError(My.Resources.LA_Strings.LA_String483 & logFileDirectory & My.Resources.LA_Strings.LA_String484)
            Catch unaex As UnauthorizedAccessException
                If logFileDirectory <> MetaXPath Then
                    LogError("Access denied opening log file at " & logFileDirectory & ".  Log file will be created at " & MetaXPath)
                    logFileDirectory = MetaXPath
                    Continue While
                Else
                    LogError("Access denied opening log file at " & logFileDirectory & ", logging disabled.")
                    logFileDirectory = ""
                End If
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String486 & ex.Message & ex.StackTrace)
            End Try
            Exit While
        End While

        LookForUpdates(False)

        ReadRatings()

        ReadGenres()

        ' The registration check runs on a background thread so the window keeps loading.
        If regChecked = False Then
            tCheckReg = New Thread(AddressOf CheckRegistration)
            tCheckReg.Start()
        End If

        SetFont(Me, formFont)

        ' Sets the header-parsing option on the section object read from the executable's
        ' configuration.
        Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim netCfg As System.Net.Configuration.SettingsSection = config.GetSection("system.net/settings")
        netCfg.HttpWebRequest.UseUnsafeHeaderParsing = True

        ' Each icon is read from an embedded resource, and its stream is closed once the bitmap is
        ' built.
        Dim s As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream("MetaX.Black.png")
        Dim bmpBlack As New Bitmap(s)
        s.Close()

        Dim g As Graphics = Me.CreateGraphics
        g.DrawImage(bmpBlack, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.Blue.png")
        Dim bmpBlue As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpBlue, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.Green.png")
        Dim bmpGreen As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpGreen, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.tvdb.gif")
        Dim bmpTVDB As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpTVDB, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.tmdb.gif")
        Dim bmpTMDB As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpTMDB, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.iTunes.gif")
        Dim bmpITunes As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpITunes, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.TVMaze.gif")
        Dim bmpTVMaze As New Bitmap(s)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(bmpTVMaze, 0, 0)

        s = Me.GetType().Assembly.GetManifestResourceStream("MetaX.Metax.jpg")
        ' The default cover is kept as a bitmap and also as bytes for later comparisons or writes.
        defaultCover = New Bitmap(s)
        defaultCoverBytes = BitmapToByteArray(defaultCover)
        s.Close()
        g = Me.CreateGraphics
        g.DrawImage(defaultCover, 0, 0)


        ' The queue keys 0, 1 and 2 map to black, blue and green. Closing treats image index 0
        ' (black) as an item still waiting to be written.
        smallImageList.Images.Add("0", bmpBlack)
        smallImageList.Images.Add("1", bmpBlue)
        smallImageList.Images.Add("2", bmpGreen)

        lvQueue.SmallImageList = smallImageList

        ' In the results list, indexes 0 to 2 are all black. Indexes 3 to 6 mark the result
        ' source: TVDB, TMDB, iTunes and TVMaze.
        resultsImageList.Images.Add("0", bmpBlack)
        resultsImageList.Images.Add("1", bmpBlack)
        resultsImageList.Images.Add("2", bmpBlack)
        resultsImageList.Images.Add("3", bmpTVDB)
        resultsImageList.Images.Add("4", bmpTMDB)
        resultsImageList.Images.Add("5", bmpITunes)
        resultsImageList.Images.Add("6", bmpTVMaze)
        lvResults.SmallImageList = resultsImageList
        ' Mono copies the images into the lists only when their handles are made, so before the disposes.
        Dim imageListHandles() As IntPtr = {smallImageList.Handle, resultsImageList.Handle}
        bmpBlack.Dispose()

        bmpBlue.Dispose()

        bmpGreen.Dispose()

        g.Dispose()

        s.Dispose()

        pbCover.AllowDrop = True

        mooSound = Me.GetType().Assembly.GetManifestResourceStream("MetaX.moo.wav")

        Try
            ' Blank poster settings mean 0. A non-numeric value makes CInt throw, and the catch
            ' then zeroes both values. For example, PosterH "600" with PosterW "abc" gives 0 and
            ' 0.
            If GetSetting(sectionName, "PosterH").Trim = "" Then
                PosterH = 0
            Else
                PosterH = CInt(GetSetting(sectionName, "PosterH"))
            End If

            If GetSetting(sectionName, "PosterW").Trim = "" Then
                PosterW = 0
            Else
                PosterW = CInt(GetSetting(sectionName, "PosterW"))
            End If
        Catch ex As Exception
            PosterH = 0
            PosterW = 0
        End Try

        ' Clearing formStartup marks the end of initial setup for handlers that check it.
        formStartup = False
        ' Edits in the chapter grid are handled from here on.
        chapDecoding = False

        ' The initial widths and left edges of the main groups are kept as a baseline for later
        ' layout changes.
        formSize = Me.Width

        searchSize = gbResults.Width

        writeSize = gbQueue.Width

        writeLeft = gbQueue.Location.X

        mainLeft = gbMain.Location.X

        Dim savedValue As String
        Dim tLeft As Integer
        Dim tWidth As Integer
        Dim tTop As Integer
        Dim tHeight As Integer

        ' The saved position is used only when xPos is a number. tTop stays 0 unless yPos is also
        ' a number. For registered users, 5000 on either axis resets both coordinates to 0.
        savedValue = GetSetting("Config", "xPos")
        If savedValue <> "" Then
            If IsNumeric(savedValue) Then
                tLeft = CInt(savedValue)
                savedValue = GetSetting("Config", "yPos")
                If savedValue <> "" Then
                    If IsNumeric(savedValue) Then
                        tTop = CInt(savedValue)
                        If registeredUser Then
                            If tLeft = 5000 OrElse tTop = 5000 Then
                                tLeft = 0
                                tTop = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If


        ' The saved size is applied only when both width and height are numbers greater than 100.
        savedValue = GetSetting("Config", "width")
        If savedValue <> "" Then
            If IsNumeric(savedValue) Then
                tWidth = CInt(savedValue)
                savedValue = GetSetting("Config", "height")
                If savedValue <> "" Then
                    If IsNumeric(savedValue) Then
                        tHeight = CInt(savedValue)
                        If tHeight > 100 AndAlso tWidth > 100 Then
                            Me.Height = tHeight
                            Me.Width = tWidth
                        End If
                    End If
                End If
            End If
        End If

        ' The window moves only if some of it would remain on screen. For example, left -900 with
        ' width 800 gives -100, which fails, so the designer location stays.
        If tLeft + Me.Width > 10 AndAlso tTop + Me.Height > 10 Then
            Me.Location = New Point(tLeft, tTop)
        End If

        ' A maximized window is pinned to the origin. Its normal bounds keep whatever was saved
        ' before.
        savedValue = GetSetting("Config", "Maximized")
        If savedValue = "1" Then
            Me.WindowState = FormWindowState.Maximized
            Me.Location = New Point(0, 0)
        End If

        savedValue = GetSetting("Config", "MP4DebugLevel")
        If savedValue <> "" Then
            ' A non-integer setting falls back to debug level 4 and is logged. A missing setting
            ' leaves the current value.
            If Integer.TryParse(savedValue, MP4DebugLevel) = False Then
                MP4DebugLevel = 4
                LogError("Invalid value for MP4DebugLevel: " & savedValue)
            End If
        End If

        ' Completed is the idle state. AutoTimer work begins only when the state is changed, as at
        ' the end of Load.
        autoTagState = atState.Completed

        ReadArchive()

        For Each item As [Global].searchCountryStruct In searchCountries
            cmbCountry.Items.Add(item)
        Next
        ' FindStringExact returns -1 when no entry matches, which leaves the country box with no
        ' selection.
        cmbCountry.SelectedIndex = cmbCountry.FindStringExact(searchCountry.countryName)

        ' The user is told when files meant for the Recycle Bin would land on a drive without an
        ' active bin.
        If originalsInTrash Then
            If RecycleBin.IsRecycleBinActive(lastDir) = False Then
                Try
                    LogError(My.Resources.LA_Strings.LA_String487 & System.IO.Path.GetPathRoot(lastDir) & ".")
                Catch ex As Exception
                    LogError(My.Resources.LA_Strings.LA_String488)
                End Try
            End If
        End If

        Try
            ' A setup executable left in Documents\MetaX is removed. If that fails, the same path
            ' is tried under the log directory.
            If System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\MetaX\MetaXSetup.exe") Then
                System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\MetaX\MetaXSetup.exe")
            End If
        Catch ex As Exception
            If logFileDirectory <> "" Then
                Try
                    If System.IO.File.Exists(logFileDirectory & "\MetaX\MetaXSetup.exe") Then
                        System.IO.File.Delete(logFileDirectory & "\MetaX\MetaXSetup.exe")
                    End If
                Catch ex2 As Exception
                    LogError(My.Resources.LA_Strings.LA_String12 & logFileDirectory & "\MetaX\MetaXSetup.exe" & My.Resources.LA_Strings.LA_String126 & ex2.Message)
                End Try
            End If
        End Try

        'Why this delay you say?  This allows the datebase to load generating the list of language, then lures one of thoses Kooky, Crazy programmers to the particular tab so they will 
        'launch the SQL query to populate the list view with tv shows.  Without this code, it's a second before the language box is populated

        tabControl.SelectTab(1)
        tabControl.SelectTab(0)

        ' If the movie library database cannot be loaded, syncing is turned off for this session.
        If syncMovieLibrary Then
            If GetMovieLibraryDB() = False Then
                LogError(My.Resources.LA_Strings.LA_String489)
                syncMovieLibrary = False
            End If
        End If

        ' Command-line parsing can cancel the launch. The form then closes before any window work.
        If ProcessArgs() = False Then
            Me.Close()
            Exit Sub
        End If

        ' Update-only mode turns off moving, deleting, tagged-directory output and library sync,
        ' so files stay in place.
        If justUpdate Then
            saveTaggedInDirMovie = False
            saveTaggedInDirTV = False
            tagAndDeleteMovie = False
            tagAndDeleteTV = False
            taggedDirMovie = ""
            taggedDirTV = ""
            syncMovieLibrary = False
        End If

        ' Virtual entries have no real file. Editing and writing stay available while the copy,
        ' auto-tag, watch and open buttons are disabled.
        If virtualEntries Then
            EnableAllFields(True)
            tsbCopy.Enabled = False
            tsbAutoTag.Enabled = False
            tsbWatch.Enabled = False
            tsbOpen.Enabled = False
            tsbWrite.Enabled = True
            tbMovieName.Enabled = True
            cmbKind.Enabled = True
            cbKind.Enabled = True
            lvResults.Enabled = True
        End If

        ' Batch CSV export and import run once and close the application.
        If dumpTagDataDirectory <> "" Then
            WriteCSVsFromDirectory(dumpTagDataDirectory)
            Me.Close()
            Exit Sub
        End If

        If readTagDataFilename <> "" Then
            ReadCSVFile(readTagDataFilename)
            Me.Close()
            Exit Sub

        End If

        ' AndAlso binds tighter than OrElse, so the warning fires in any of three cases. The first
        ' is a general watch path with either tag-and-delete flag off. The second is a movie watch
        ' path without movie delete. The third is a TV watch path without TV delete.
        If watchPath <> "" AndAlso (tagAndDeleteMovie = False OrElse tagAndDeleteTV = False) OrElse
                watchPathMovie <> "" AndAlso tagAndDeleteMovie = False OrElse watchPathTV <> "" AndAlso tagAndDeleteTV = False Then

            LogStatus("Having MetaX watch a directory, but not tagging and deleting the file will result in looping.")


        End If
        If startMinimized Then Me.WindowState = FormWindowState.Minimized

        '-------------- Should we ask the user for a donation?
        If registeredUser Then
            ' The first donation request is shown once and recorded by storing donateRequested.
            savedValue = GetSetting("Config", "donateRequested")
            If savedValue = "" Then
                Dim f As New Unregistered
                f.donate = True
                f.Text = "Request for Donation"
                f.ShowDialog()
                SaveSetting("Config", "donateRequested", "True")
            End If
            ' usageCount counts launches. After more than a year since lastDonateAsk and more than
            ' 50 uses, the yearly request is shown and both values reset. An unparsable date
            ' changes nothing. A missing count starts both values over.
            savedValue = GetSetting("Config", "usageCount")
            If savedValue <> "" AndAlso IsNumeric(savedValue) Then
                Dim numUse As Integer = CInt(savedValue)
                savedValue = GetSetting("Config", "lastDonateAsk")
                Dim lastDonate As Date
                If MyDateTryParse(savedValue, lastDonate) Then
                    If Today.Subtract(lastDonate) > New TimeSpan(365, 0, 0, 0) AndAlso numUse > 50 Then  ' reset every year
                        SaveSetting("Config", "lastDonateAsk", Today.ToString)
                        SaveSetting("Config", "usageCount", CStr(1))

                        Dim f As New Unregistered
                        f.yearlyDonate = True
                        f.Text = "Request for Donation"
                        f.ShowDialog()
                    Else
                        numUse += 1
                        SaveSetting("Config", "usageCount", CStr(numUse))

                    End If
                End If
            Else
                SaveSetting("Config", "lastDonateAsk", Today.ToString)
                SaveSetting("Config", "usageCount", CStr(1))
            End If
        End If
        btnLanguage.Text = TVDBDefaultLanguage.name
        ' The autoSearch preference is stored so it can be restored after being changed
        ' temporarily.
        saveAutoSearch = autoSearch

        ' A command-line auto-tag path or batch mode hands control to AutoTimer, which begins
        ' after half a second in the ProcessCmdLine state.
        If autoTagPath <> "" OrElse batchTag Then
            autoTagState = atState.ProcessCmdLine
            AutoTimer.Interval = 500
            AutoTimer.Start()
        End If

    End Sub

    Private Sub MainForm_Closing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim item As ListViewItem
        Dim error_OccuredOpeningFile As Boolean

        ' When exiting is already set, the handler returns without prompting or saving.
        If exiting Then Exit Sub

        killSwitch = True

        ' Only the first pending (black) item prompts. Any answer other than No lets the close go
        ' ahead, while No cancels the close.
        For Each item In lvQueue.Items
            If item.ImageIndex = 0 Then
                If MsgBox(My.Resources.LA_Strings.LA_String490, MsgBoxStyle.YesNo) <> MsgBoxResult.No Then
                    Exit For
                Else
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Next

        killSearch = True

        SaveGenres()

        SaveArchive()

        ' Each library stream is closed only if it was opened.
        If Not MLIsw Is Nothing Then
            MLIsw.Close()
        End If
        If Not MLbw Is Nothing Then
            MLbw.Close()
        End If
        If Not MLbr Is Nothing Then
            MLbr.Close()
        End If
        If Not MLfs Is Nothing Then
            MLfs.Close()
        End If

        StopSearchs()

        If iTunesApp IsNot Nothing Then
            iTunesApp = Nothing
        End If


        ' When the window is maximized only the flag is saved, so the last normal position and
        ' size are kept for the next restore.
        If WindowState = FormWindowState.Maximized Then
            SaveSetting("Config", "Maximized", CStr(1))
        Else
            SaveSetting("Config", "Maximized", CStr(0))
            SaveSetting("Config", "xPos", Me.Location.X.ToString)
            SaveSetting("Config", "yPos", Me.Location.Y.ToString)

            SaveSetting("Config", "width", Me.Width.ToString)
            SaveSetting("Config", "height", Me.Height.ToString)
        End If


        ' A network-related IOException on close is reported as an unavailable log directory.
        ' LogFile is then cleared either way.
        If LogFile IsNot Nothing Then
            Try
                LogFile.Close()
            Catch ex As IO.IOException
                If ex.Message.Contains("network") Then
                    MsgBox("The log directory is not available, logfile not saved.")
                End If
            Catch ex As Exception
                MsgBox("Error closing to log file, " & ex.Message)
            End Try
            LogFile = Nothing
        Else
            ' With no log file there is nothing to show, so the error viewer below is skipped.
            error_OccuredOpeningFile = True
        End If


        ' The log is offered only when errors were logged and confirmations are enabled. The
        ' writer was closed above, so the file can be read line by line into the message list.
        If error_OccuredOpeningFile = False AndAlso noConfirms = False AndAlso errorFlag = True Then
            If MsgBox(My.Resources.LA_Strings.LA_String491, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Dim lf As New IO.StreamReader(logFileDirectory & "MetaX.log", True)
                Dim f As New StatusMessages
                Dim line As String
                line = lf.ReadLine
                While Not line Is Nothing
                    f.lbMessages.Items.Add(line)
                    line = lf.ReadLine
                End While
                f.ShowDialog()
                lf.Close()
            End If
        End If

    End Sub

End Class
#Enable Warning BC42016 ' Conversion from 'String' to 'Integer' is not valid.
#Enable Warning BC42016 ' Conversion from 'Boolean' to 'Integer' is not valid.
#Enable Warning BC42016 ' Conversion from 'Integer' to 'Boolean' is not valid.
#Enable Warning BC42016 ' Conversion from 'Boolean' to 'Integer' is not valid.
