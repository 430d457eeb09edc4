Imports System.Threading
Imports System.Runtime.ExceptionServices

' The program keeps its state in module [Global]: its tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared by the MetaX tests. The program's windows live on one thread that pumps their messages;
''' tests do their window work there through OnUI. build.sh gives the test process a HOME of its
''' own, where Mono keeps the registry (~/.mono/registry) and the program its My Documents\MetaX.
''' </summary>
Friend Module Support
    Private ui As Control
    Private main As MainForm
    ''' <summary>Each modal dialog the program opened ("TypeName: title"), in order.</summary>
    Friend ReadOnly Dialogs As New List(Of String)
    ''' <summary>Exceptions that reached the window thread's message loop.</summary>
    Friend ReadOnly UIErrors As New List(Of Exception)

    ''' <summary>Runs a on the window thread; what it throws is thrown here.</summary>
    Friend Sub OnUI(a As Action)
        If ui Is Nothing Then StartUI()
        Dim err As Exception = Nothing
        ui.Invoke(New MethodInvoker(Sub()
                                        Try
                                            a()
                                        Catch ex As Exception
                                            err = ex
                                        End Try
                                    End Sub))
        If err IsNot Nothing Then ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    Friend Function OnUI(Of T)(f As Func(Of T)) As T
        Dim r As T
        OnUI(Sub() r = f())
        Return r
    End Function

    ''' <summary>
    ''' The main window, made once per test process as the application framework makes its startup
    ''' form (the default instance My.Forms.MainForm) and shown, which runs MainForm_Load.
    ''' </summary>
    Friend Function MainWindow() As MainForm
        If main Is Nothing Then
            OnUI(Sub()
                     main = MetaX.My.MyProject.Forms.MainForm
                     main.Show()
                 End Sub)
        End If
        Return main
    End Function

    ''' <summary>Opens the file into the queue as a movie, as the Open command does, and selects only it.</summary>
    Friend Function OpenInQueue(file As String) As ListViewItem
        Dim f = MainWindow()
        Return OnUI(Function()
                        f.OpenMovieFiles({file}, "Movie")
                        Dim lvi = f.lvQueue.Items.Cast(Of ListViewItem).Last(Function(i) CType(i.Tag, MP4Data).Filename = file)
                        f.lvQueue.SelectedItems.Clear()
                        lvi.Selected = True
                        Return lvi
                    End Function)
    End Function

    Private Sub StartUI()
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Application.EnableVisualStyles()
                                AddHandler Application.ThreadException, Sub(s, e) UIErrors.Add(e.Exception)
                                ui = New Control
                                Dim h = ui.Handle
                                Dim watch As New Windows.Forms.Timer With {.Interval = 200}
                                AddHandler watch.Tick, AddressOf AnswerDialogs
                                watch.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    ' A modal dialog would stop the test. Unregistered is answered "Try again", as a user starting a
    ' trial answers it; any other dialog is closed.
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dialogs.Add(f.GetType().Name & ": " & f.Text)
            If TypeOf f Is Unregistered Then
                DirectCast(f, Unregistered).btnTry.PerformClick()
            Else
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>A new empty folder under the temp folder.</summary>
    Friend Function TempFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "MetaXTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>A one-second video with sound made by ffmpeg: ext mp4, m4v, mkv, avi or wmv.</summary>
    Friend Function MakeMedia(ext As String, Optional name As String = "movie") As String
        Dim file = Path.Combine(TempFolder(), name & "." & ext)
        Dim codecs = If(ext = "wmv", "-c:v wmv2 -c:a wmav2", If(ext = "avi", "-c:v mpeg4 -c:a mp2", "-c:v mpeg4 -c:a aac"))
        Dim psi As New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i color=c=black:s=64x64:d=1 -f lavfi -i anullsrc=r=44100:cl=mono -t 1 " &
                                        codecs & " """ & file & """") With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("ffmpeg: " & err)
        End Using
        Return file
    End Function
End Module
