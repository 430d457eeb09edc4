Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports Newtonsoft.Json
Imports System.Text
Imports System.Management
Imports System.Web
Partial Module [Global]
    ''' <summary>
    ''' Builds RTF by loading the plain text into a RichTextBox that is never shown, set to 12-point
    ''' Arial in black, and reading back its Rtf property. Any exception is logged with the text and
    ''' gives Nothing. LookForUpdates uses this for billboard text, and its per-item colouring
    ''' starts from this base font.
    ''' </summary>
    Private Function ConvertTextToRTF(ByVal text As String) As String
        Try
            Dim t As New RichTextBox
            t.Font = New System.Drawing.Font("Arial", 12)
            t.ForeColor = Color.Black
            t.Text = text
            Return t.Rtf
        Catch ex As Exception
            LogError("Could not convert text to rtf.  Text = " + text)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks WMI's Win32_OperatingSystem class for total and free virtual memory and returns free as
    ''' a whole percentage of total. For example, 2,000,000 free of 8,000,000 gives 25. If several
    ''' objects came back, the loop overwrites the values each time, so the last one counts.
    ''' </summary>
    Friend Function AvailableVM() As Integer
        Dim availableMem, totalMem As UInt64
        Dim lookfor As New System.Management.ManagementScope("\\.\ROOT\cimv2")
        Dim q As New System.Management.ObjectQuery("SELECT * FROM Win32_OperatingSystem")
        Dim searcher As New System.Management.ManagementObjectSearcher(lookfor, q)
        Dim managementObjectCollection As System.Management.ManagementObjectCollection = searcher.Get()
        For Each managementObject As System.Management.ManagementObject In managementObjectCollection
            totalMem = managementObject.Item("TotalVirtualMemorySize")
            availableMem = managementObject.Item("FreeVirtualMemory")
        Next managementObject
        ' The division is done in floating point and CInt then rounds half to even, so 12.5
        ' becomes 12 and 13.5 becomes 14.
        Return CInt(100 * availableMem / totalMem)
    End Function
#Region "Misc"
    ''' <summary>
    ''' After the registration gate, it works only when not offline. It decides whether a check is
    ''' due, downloads the version data, and offers an update dialog when a newer version exists. It
    ''' then shows billboard messages numbered above lastBillboardVersion. Passing force = True
    ''' skips the date gating but not the registration gate.
    ''' </summary>
    Friend Sub LookForUpdates(ByVal force As Boolean)
        Dim retValue As String = Nothing
        Dim savedInfo As String = ""
        Dim billboardList As New List(Of BillboardItem)
        Dim testData As Date, latestChanges() As String
        Dim infoBB As New Billboard
        Dim thisPos As Integer
        Dim checkDate, todayDate As Date
        Dim newStuff, gotItem As Boolean
        Dim latestVersion, thisVersion, updateDays As Integer
        Dim billboardArray() As String
        Dim item As BillboardItem
        latestChanges = Nothing
        CheckRegistration()
        ' An unregistered result ends here. A registered result with an empty userName is treated
        ' as a demo: registeredUser is cleared and the name becomes the use count. It stops once
        ' useCount reaches maxUseCount; otherwise it sets gauntlet and regChecked and goes on.
        If Not registeredUser Then
            Return
        Else
            If userName = "" Then
                registeredUser = False
                userName = "Demo count " & useCount
                If useCount >= maxUseCount Then
                    Exit Sub
                Else
                    gauntlet = True
                    regChecked = True
                End If
            End If
        End If
        ' This clamps the global itself, so a stored 90 days becomes 30 for the rest of the
        ' session.
        If checkForUpdatesDays > 30 Then
            checkForUpdatesDays = 30
        End If
        If Not runOffline Then
            If Not force Then
                savedInfo = GetSetting(sectionName, "lastCheck")
                ' With no lastCheck stored, the current time is recorded and nothing is checked.
                ' An unforced check therefore first runs on a later day.
                If savedInfo <> "" Then
                    If MyDateTryParse(savedInfo, checkDate) Then
                        todayDate = Today
                        ' A second start on the same calendar day never checks again unless
                        ' forced.
                        If todayDate.Date = checkDate.Date Then
                            Return
                        End If
                        ' AddDays keeps the time of day. For example, a check at 10:00 on the 1st
                        ' with 7 days allows the next one only from 10:00 on the 8th.
                        testData = checkDate.AddDays(checkForUpdatesDays)
                        If testData > Date.Now Then
                            Return
                        End If
                    Else
                        ' An unreadable lastCheck is logged and ends the unforced check. Only the
                        ' save below, which a forced check reaches, rewrites it.
                        LogStatus(My.Resources.LA_Strings.LA_String163 & savedInfo)
                        Return
                    End If
                Else
                    SaveSetting(sectionName, "lastCheck", Date.Now)
                    Return
                End If
            End If
            'check version here
            'reset check time
            SaveSetting(sectionName, "lastCheck", Date.Now)
            ' savedInfo and latestChanges are passed ByRef. savedInfo is replaced only if the JSON
            ' holds a Billboard property. A failed download returns 0, which is never above
            ' thisVersion, so no update dialog appears.
            latestVersion = GetVersionData(savedInfo, latestChanges)
            ' Versions are integers scaled by 100. The status line shows 290 as "V2.90", but 305
            ' as "V3.5" because Mod 100 gives 5 with no padding.
            thisVersion = 290 'this version
            If latestVersion > thisVersion Then
                Dim updateOK As New dlgCheckForUpdates
                ' The label text is appended to, and N2 always shows two decimals, so 305 appears
                ' as "3.05".
                updateOK.lblVersion.Text &= CDec(latestVersion / 100).ToString("N2")
                If latestChanges IsNot Nothing Then
                    For Each ln In latestChanges
                        If ln <> "" Then
                            updateOK.lbChanges.Items.Add(ln)
                        End If
                    Next
                End If
                ' Only a Yes from the dialog downloads and launches the installer.
                If updateOK.ShowDialog = DialogResult.Yes Then
                    InstallUpdates()
                End If
            Else
                LogStatus("V" & Math.Floor(thisVersion / 100) & "." & thisVersion Mod 100 & " is current.")
            End If
            ' Billboard entries are separated by "|" and each is parsed on its own. Pieces whose
            ' parsed message is empty are dropped before the newness test.
            billboardArray = savedInfo.Split("|")
            For Each bb In billboardArray
                item = ParseBillboard(bb)
                If item.itemMessage <> "" Then
                    billboardList.Add(item)
                End If
            Next
            ' savedInfo is reused here to collect only the new messages. Each one is framed by its
            ' date line and followed by a blank line.
            savedInfo = ""
            For Each item In billboardList
                If item.itemMessage <> "" Then
                    ' lastBillboardVersion ends as the number of the last new item in list order.
                    ' For example, with 4 stored and items 5 and 6, both are shown and 6 is kept.
                    If item.itemNumber > lastBillboardVersion Then
                        item.itemMessage = item.itemDate & crlf & item.itemMessage & crlf & crlf
                        savedInfo &= item.itemMessage
                        lastBillboardVersion = item.itemNumber
                        newStuff = True
                    End If
                End If
            Next
            ' newStuff is set only when at least one item passed the number test, so a check with
            ' nothing new opens no billboard window.
            If newStuff Then
                Try
                    savedInfo = ConvertTextToRTF(savedInfo)
                    infoBB.rtfText.Rtf = savedInfo
                Catch ex As Exception
                    LogError(savedInfo & " could not be converted to RTF,  billboard skipped.")
                    infoBB.rtfText.Rtf = Nothing
                End Try
                If infoBB.rtfText.Rtf IsNot Nothing Then
                    For Each bbItem In billboardList
                        If infoBB.rtfText IsNot Nothing Then
                            If bbItem.itemMessage <> "" Then
                                ' Find returns the first position of each message's text in the
                                ' rendered box. Level 1 becomes green 14-point, level 2 red
                                ' 16-point, and any other level keeps the 12-point black base. A
                                ' message that is not found is left unstyled.
                                thisPos = infoBB.rtfText.Find(bbItem.itemMessage)
                                If thisPos <> -1 Then
                                    infoBB.rtfText.SelectionStart = thisPos
                                    infoBB.rtfText.SelectionLength = bbItem.itemMessage.Length
                                    If bbItem.itemLevel = 1 Then
                                        infoBB.rtfText.SelectionFont = New System.Drawing.Font("Arial", 14)
                                        infoBB.rtfText.SelectionColor = Color.Green
                                    ElseIf bbItem.itemLevel = 2 Then
                                        infoBB.rtfText.SelectionFont = New System.Drawing.Font("Arial", 16)
                                        infoBB.rtfText.SelectionColor = Color.Red
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Clearing the selection means the window opens with no text highlighted after
                    ' the styling pass.
                    infoBB.rtfText.SelectionStart = 0
                    infoBB.rtfText.SelectionLength = 0
                    infoBB.ShowDialog()
                    ' The newest billboard number is saved only after the window has been shown.
                    ' If rendering produced no RTF, the same items stay unsaved.
                    SaveSetting(sectionName, "BillboardVersion", lastBillboardVersion.ToString())
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans every token of the downloaded JSON, at any nesting depth. For each property named
    ''' Version, Billboard or Changes, it reads the following token as that property's value. Under
    ''' Option Compare Text the names match regardless of case. For example,
    ''' {"Version":291,"Changes":"a&lt;TAB&gt;b"} returns 291 and sets latestChanges to two lines. A
    ''' failure to open or parse returns 0, and the ByRef outputs keep whatever was assigned before
    ''' the failure.
    ''' </summary>
    Friend Function GetVersionData(ByRef bb As String, ByRef latestChanges() As String) As Integer
        Dim retValue As String = Nothing
        Dim versionArray As New StringBuilder
        Dim myStr As StringReader
        Dim jsonReader As JsonTextReader
        Dim verNumber As Integer
        Try
            ' DownloadTextFromUrl returns Nothing after a web error. StringReader rejects Nothing
            ' with an exception, which this Catch turns into a logged 0.
            myStr = New StringReader(DownloadTextFromUrl(DLSource & "MetaXVersionV3"))
            jsonReader = New JsonTextReader(myStr)
        Catch ex As Exception
            LogError("Could not open version file, " & ex.Message)
            Return 0
        End Try
        Try
            While jsonReader.Read
                If jsonReader.TokenType = JsonToken.PropertyName Then
                    If CStr(jsonReader.Value) = "Version" Then
                        jsonReader.Read()
                        verNumber = CInt(jsonReader.Value)
                    ElseIf CStr(jsonReader.Value) = "Billboard" Then
                        jsonReader.Read()
                        bb = CStr(jsonReader.Value)
                    ElseIf CStr(jsonReader.Value) = "Changes" Then
                        jsonReader.Read()
                        latestChanges = CStr(jsonReader.Value).Split(ControlChars.Tab)
                    End If
                End If
            End While
        Catch ex As Exception
            LogError("Error reading version file, " & ex.Message)
            Return 0
        Finally
            ' The Finally runs on both the normal and the error path, including after the Return 0
            ' in the Catch.
            jsonReader.Close()
            myStr.Close()
        End Try
        Return verNumber
    End Function
    ''' <summary>
    ''' Sets the process-wide ServicePointManager protocol to TLS 1.2 alone before downloading, and
    ''' that setting stays in force for later requests. Only a WebException is caught: it shows a
    ''' message box and returns Nothing, while other exception types reach the caller. The client is
    ''' disposed in every case.
    ''' </summary>
    Public Function DownloadTextFromUrl(urlAddress As String) As String
        Dim client As New System.Net.WebClient
        Try
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Return client.DownloadString(urlAddress)
        Catch ex As System.Net.WebException
            MessageBox.Show("Error retrieving file: " & ex.Message)
            Return Nothing
        Finally
            client.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Moves data files from Documents\MetaX\ into DBPath. A name starting with "*" means every
    ''' .pst file there; any other name means that single file. Each source that gets copied is then
    ''' renamed to .old, so it is not migrated again on the next call.
    ''' </summary>
    Friend Sub UpdateFromOldFiles(ByVal fName As String)
        Dim fn, oldFN As String
        Dim dbFile, pstFile As IO.FileInfo
        Dim pstFiles() As String = Nothing
        Dim docs As String
        Try
            docs = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\MetaX\"
        Catch ex As Exception
            ' systemDirectoryMoved limits this log to one occurrence per session. Every later call
            ' simply returns.
            If Not systemDirectoryMoved Then
                LogError(My.Resources.LA_Strings.LA_String171)
                LogStatus("My Documents is located at: " & My.Computer.FileSystem.SpecialDirectories.MyDocuments.ToString)
                systemDirectoryMoved = True
            End If
            Exit Sub
        End Try
        Try
            ' When DBPath already is the Documents folder, source and destination would be the
            ' same file. The comparison is case-insensitive under Option Compare Text and includes
            ' the trailing backslash.
            If DBPath = docs Then Exit Sub
            If fName.StartsWith("*") Then
                pstFiles = Directory.GetFiles(docs, "*.pst")
            Else
                ' Array.Resize on a Nothing array creates a new one-element array.
                Array.Resize(pstFiles, 1)
                pstFiles(0) = docs & fName
            End If
            For Each pstFn In pstFiles
                If IO.File.Exists(pstFn) Then
                    pstFile = New IO.FileInfo(pstFn)
                    oldFN = DBPath & Path.GetFileName(pstFn)
                    If IO.File.Exists(oldFN) Then
                        dbFile = New IO.FileInfo(oldFN)
                        ' A newer source replaces the DBPath copy, and the DBPath copy is first
                        ' renamed to .old. For example, a source written at 12:00 against a DBPath
                        ' copy from 09:00 is migrated. If the source is the same age or older,
                        ' both files stay untouched.
                        If pstFile.LastWriteTime > dbFile.LastWriteTime Then
                            ForceMove(oldFN)
                            ForceCopy(pstFn)
                            ForceMove(pstFn)
                        End If
                    Else
                        ForceCopy(pstFn)
                        ForceMove(pstFn)
                    End If
                End If
            Next
        Catch ex As Exception
            LogStatus(My.Resources.LA_Strings.LA_String172 & fName)
        End Try
    End Sub
    ''' <summary>
    ''' File.Copy without overwrite throws when the target exists, so any existing target is deleted
    ''' first. DBPath must end with a separator because the paths are joined by concatenation.
    ''' </summary>
    Private Sub ForceCopy(fn As String)
        Dim dest As String = DBPath & Path.GetFileName(fn)
        If IO.File.Exists(dest) Then IO.File.Delete(dest)
        IO.File.Copy(fn, dest)
    End Sub
    ''' <summary>
    ''' File.Move throws when the destination exists, so any earlier .old file is removed before
    ''' renaming.
    ''' </summary>
    Private Sub ForceMove(fn As String)
        If IO.File.Exists(fn & ".old") Then IO.File.Delete(fn & ".old")
        IO.File.Move(fn, fn & ".old")
    End Sub
    ''' <summary>
    ''' Creates targetDir if needed and opens targetDir &amp; fn with FileMode.Create, which
    ''' truncates an existing file. It then streams DLSource &amp; fn into that file. targetDir must
    ''' end with a separator. Both stages report failure in a message box and return False.
    ''' </summary>
    Friend Function GetUpdateFile(ByVal targetDir As String, ByVal fn As String) As Boolean
        Dim ByteBuff(4095) As Byte
        Dim ix As Integer
        Dim wr As IO.BinaryWriter
        Try
            If Not IO.Directory.Exists(targetDir) Then
                IO.Directory.CreateDirectory(targetDir)
            End If
            wr = New IO.BinaryWriter(New FileStream(targetDir & fn, IO.FileMode.Create))
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String173 & fn & ": " & ex.Message)
            Return False
        End Try
        Try
            Dim req As System.Net.WebRequest
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            req = System.Net.WebRequest.Create(DLSource & fn)
            req.Method = "GET"
            Dim remoteResponse As System.Net.WebResponse = req.GetResponse()
            Dim rd As IO.BinaryReader = New IO.BinaryReader(remoteResponse.GetResponseStream())
            ' ReadBytes returns fewer than 4096 bytes only at the end of the stream, so full
            ' blocks are written until a short one arrives. For example, 10,000 bytes are written
            ' as 4096, 4096 and then 1808 after the loop. Exactly 8192 bytes ends with an empty
            ' read and no tail write.
            ByteBuff = rd.ReadBytes(4096)
            Do While ByteBuff.Length = 4096
                wr.Write(ByteBuff, 0, 4096)
                ByteBuff = rd.ReadBytes(4096)
            Loop
            ' Under Option Strict Off the length converts to Boolean, so any nonzero length counts
            ' as True.
            If ByteBuff.Length Then
                wr.Write(ByteBuff, 0, ByteBuff.Length)
            End If
            wr.Close()
            rd.Close()
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String174 & fn & ": " & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Downloads a fresh setup package into Documents\MetaX\ through GetUpdateFile, starts it, and
    ''' then closes MainForm. If an existing package cannot be deleted, for example while it is in
    ''' use, the update stops with a message and nothing is launched.
    ''' </summary>
    Friend Sub InstallUpdates()
        Dim Launcher As New Process
        Dim fn As String = "MetaXSetup.msi"
        Dim docs As String = Nothing
        Try
            docs = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\MetaX\"
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String175)
            Exit Sub
        End Try
        If IO.File.Exists(docs & fn) Then
            Try
                IO.File.Delete(docs & fn)
            Catch ex As Exception
                MsgBox(My.Resources.LA_Strings.LA_String176 & fn & ": " & ex.Message)
                Exit Sub
            End Try
        End If

        If GetUpdateFile(docs, fn) Then
            Launcher.StartInfo.FileName = docs & fn
            Launcher.StartInfo.CreateNoWindow = False
            Launcher.Start()
            MainForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Rewrites each non-empty genre list to its file, one entry per line, replacing the old
    ''' contents. When a list is empty and its file exists, the user is asked before the file is
    ''' deleted. Answering No keeps the file, so its entries load again by ReadGenres. Any error is
    ''' logged.
    ''' </summary>
    Friend Sub SaveGenres()
        Dim thisOne As String
        Dim writer As IO.StreamWriter
        Try
            If userGenres.Count > 0 Then
                writer = New IO.StreamWriter(DBPath & UserGenreDBName, False)
                For Each thisOne In userGenres
                    writer.WriteLine(thisOne)
                Next
                writer.Close()
            Else
                If IO.File.Exists(DBPath & UserGenreDBName) Then
                    If MsgBox(My.Resources.LA_Strings.LA_String177, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        IO.File.Delete(DBPath & UserGenreDBName)
                    End If
                End If
            End If
            If deletedGenres.Count > 0 Then
                writer = New IO.StreamWriter(DBPath & DeletedGenresDBName, False)
                For Each thisOne In deletedGenres
                    writer.WriteLine(thisOne)
                Next
                writer.Close()
            Else
                If IO.File.Exists(DBPath & DeletedGenresDBName) Then
                    If MsgBox(My.Resources.LA_Strings.LA_String178, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        IO.File.Delete(DBPath & DeletedGenresDBName)
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String179 & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' User genres are loaded and added to lbGenre first. Deleted genres are then loaded and
    ''' removed from lbGenre, so a name present in both files ends up hidden. Each line is trimmed
    ''' and used as both key and value. A repeated name throws on Add, and the Catch then logs it
    ''' and skips the rest of loading.
    ''' </summary>
    Friend Sub ReadGenres()
        Dim gName As String
        Dim reader As System.IO.StreamReader = Nothing
        Try
            UpdateFromOldFiles(UserGenreDBName)
            If IO.File.Exists(DBPath & UserGenreDBName) Then
                reader = New System.IO.StreamReader(DBPath & UserGenreDBName)
                decoding = True
                Do Until reader.EndOfStream
                    gName = reader.ReadLine.Trim
                    userGenres.Add(gName, gName)
                    theForm.lbGenre.Items.Add(gName)
                Loop
                reader.Close()
            End If
            UpdateFromOldFiles(DeletedGenresDBName)
            If IO.File.Exists(DBPath & DeletedGenresDBName) Then
                reader = New System.IO.StreamReader(DBPath & DeletedGenresDBName)
                decoding = True
                Do Until reader.EndOfStream
                    gName = reader.ReadLine.Trim
                    theForm.lbGenre.Items.Remove(gName)
                    deletedGenres.Add(gName, gName)
                Loop
                reader.Close()
            End If
            decoding = False
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String180 & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Any entry that Contains treats as equal to arch is removed first, so the archive holds at
    ''' most one such entry. A clone is stored with Title and TVEpisodeID replaced by the
    ''' NameFromFormat results for "Title" and "Episode".
    ''' </summary>
    Friend Sub AddArchive(ByVal arch As MP4Data)
        Dim c As MP4Data
        If archive.Contains(arch) Then
            archive.Remove(arch)
        End If
        c = arch.Clone(False)
        c.Title = c.NameFromFormat("Title")
        c.TVEpisodeID = c.NameFromFormat("Episode")
        archive.Add(c)
    End Sub
    ''' <summary>
    ''' Replaces every occurrence of spec in s with val. s is ByRef, so the caller's variable
    ''' receives the result.
    ''' </summary>
    Friend Sub SafeReplace(ByRef s As String, ByVal spec As String, ByVal val As String)
        If spec IsNot Nothing Then
            s = s.Replace(spec, val)
        Else
            s = s.Replace(spec, "")
        End If
    End Sub
    ''' <summary>
    ''' The file layout is an Int32 DBVersion, an Int32 record count, each record written by
    ''' MP4Data.Write, and a closing zero byte. An empty archive writes nothing and leaves any
    ''' existing file in place. Filename and NewFilename are cleared on the in-memory entries
    ''' themselves, not only in the file.
    ''' </summary>
    Friend Sub SaveArchive()
        Dim arch As MP4Data
        Dim writer As BinaryWriter
        Dim fs As IO.FileStream
        If archive.Count <> 0 Then
            Try
                fs = New System.IO.FileStream(DBPath & ArchiveName, FileMode.Create)
                writer = New System.IO.BinaryWriter(fs)
                writer.Write(DBVersion)
                writer.Write(archive.Count)
                For Each arch In archive
                    arch.Filename = ""
                    arch.NewFilename = "" 'compare only needed when writing the arch file from prefs
                    arch.Write(writer, True, False)
                Next
                writer.Write(CByte(0)) 'end of file
                writer.Close()
                fs.Close()
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String181 & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reading the count moves the reader to the first record, and the loop ends when Read returns
    ''' False. If the file's version is older than DBVersion, a Yes answer closes and deletes the
    ''' file and reads nothing. A No answer reads the old file with the current Read.
    ''' </summary>
    Friend Sub ReadArchive()
        Dim reader As BinaryReader
        Dim fs As IO.FileStream
        Dim arch As New MP4Data
        Dim version, ct As Integer
        UpdateFromOldFiles(ArchiveName)
        If IO.File.Exists(DBPath & ArchiveName) Then
            Try
                fs = New IO.FileStream(DBPath & ArchiveName, IO.FileMode.Open)
                reader = New System.IO.BinaryReader(fs)
                version = reader.ReadInt32
                ct = reader.ReadInt32
                If DBVersion > version Then
                    If MyMsgBox(My.Resources.LA_Strings.LA_String9 & version & My.Resources.LA_Strings.LA_String10 _
                                & DBVersion & My.Resources.LA_Strings.LA_String11, MsgBoxStyle.YesNo, "") _
                                = DialogResult.Yes Then
                        reader.Close()
                        fs.Close()
                        Try
                            IO.File.Delete(DBPath & ArchiveName)
                        Catch ex As Exception
                            LogError(My.Resources.LA_Strings.LA_String12 & DBPath & ArchiveName _
                                      & My.Resources.LA_Strings.LA_String8 & ex.Message)
                        End Try
                        Exit Sub
                    End If
                End If
                Do While arch.Read(reader)
                    ' A duplicate is logged and skipped, and its MP4Data object is reused for the
                    ' next Read.
                    If archive.Contains(arch) Then
                        LogError(My.Resources.LA_Strings.LA_String182 & arch.Title & My.Resources.LA_Strings.LA_String183)
                    Else
                        ClearToggles(arch)
                        archive.Add(arch)
                        ' A new object is created only after an add, so the next Read cannot
                        ' overwrite a record already in the archive.
                        arch = New MP4Data
                    End If
                Loop
                reader.Close()
                fs.Close()
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String184 & ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Replaces a country by name: the first entry with the same name is removed and the new one is
    ''' appended at the end. The loop exits right after Remove, so enumeration never continues over
    ''' the changed collection.
    ''' </summary>
    Friend Sub AddRatings(ByVal newCR As CountryRating)
        For Each rat In countryRatings
            If rat.name = newCR.name Then
                countryRatings.Remove(rat)
                Exit For
            End If
        Next
        countryRatings.Add(newCR)
    End Sub
    ''' <summary>
    ''' A legacy ratings text file, if present, is imported by ReadOldRatings and renamed to
    ''' OldCountryRatings.txt, so it is imported only once. CountryRatings.dat is copied from the
    ''' application folder when DBPath lacks it. When the application folder is DBPath itself, there
    ''' is no separate source and the method logs and returns.
    ''' </summary>
    Friend Sub ReadRatings()
        Dim ratList() As String
        Dim cr As CountryRating
        Dim n As String
        Dim r As String
        Dim reader As BinaryReader
        Dim fs As FileStream
        Dim krd As List(Of knownRatingsData)
        Try
            UpdateFromOldFiles(RatingsName)
            UpdateFromOldFiles("CountryRatings.dat")
            If IO.File.Exists(DBPath & RatingsName) Then
                ReadOldRatings()
                Try
                    IO.File.Move(DBPath & RatingsName, DBPath & "OldCountryRatings.txt")
                Catch ex As Exception
                    LogError(My.Resources.LA_Strings.LA_String185)
                End Try
            End If
            If Not IO.File.Exists(DBPath & "CountryRatings.dat") Then
                If My.Application.Info.DirectoryPath & "\" = DBPath Then
                    LogError(My.Resources.LA_Strings.LA_String186)
                    Exit Sub
                Else
                    Try
                        IO.File.Copy(My.Application.Info.DirectoryPath & "\" & "CountryRatings.dat", DBPath & "CountryRatings.dat")
                    Catch ex As Exception
                        LogError(My.Resources.LA_Strings.LA_String187 & ex.Message)
                        Exit Sub
                    End Try
                End If
            End If
            Try
                ' FileShare.None keeps other handles from opening the file while it is parsed.
                fs = New FileStream(DBPath & "CountryRatings.dat", FileMode.Open, FileAccess.Read, FileShare.None)
                reader = New BinaryReader(fs)
            Catch ex As Exception
                LogError(DBPath & My.Resources.LA_Strings.LA_String188 & ex.Message)
                Exit Sub
            End Try
            ' The file is a sequence of Unicode strings: a country name, its abbreviation, then
            ' (n, r) pairs until "EOCountry", and then the next country name. A name of
            ' "EndOfFile" ends the data. For example, name, abbr, n1, r1, n2, r2, "EOCountry",
            ' "EndOfFile" yields one country with two ratings.
            n = ReadUnicodeString(reader)
            Try
                Do Until n = "EndOfFile"
                    cr = New CountryRating
                    krd = New List(Of knownRatingsData)
                    cr.name = n
                    cr.abbr = ReadUnicodeString(reader)
                    n = ReadUnicodeString(reader)
                    Do Until n = "EOCountry" OrElse n = "EndOfFile"
                        r = ReadUnicodeString(reader)
                        krd.Add(New knownRatingsData(n, r))
                        n = ReadUnicodeString(reader)
                    Loop
                    cr.ratings = krd.ToArray
                    ' AddRatings replaces any country already loaded under the same name, such as
                    ' one imported from the legacy text file.
                    AddRatings(cr)
                    n = ReadUnicodeString(reader)
                Loop
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String189 & DBPath & My.Resources.LA_Strings.LA_String190)
                Exit Sub
            Finally
                reader.Close()
                fs.Close()
            End Try
            ' The global ratings string holds comma-separated entries, and each one is passed to
            ' fillRatings with cmbRating.
            If ratings <> "" Then
                ratList = ratings.Split(",")
                For Each rat In ratList
                    fillRatings(theForm.cmbRating, rat)
                Next
            End If
        Catch ex As Exception
            ' Exceptions reaching this point are logged only when the message mentions a cloud
            ' file provider. Any other exception ends the method without a log entry.
            If ex.Message.Contains("cloud file provider") Then
                LogError("It seems you moved one of your system directories, like My Documents, to OneDrive and that network drive isn't available.")
            End If
        End Try
    End Sub
#End Region
End Module
