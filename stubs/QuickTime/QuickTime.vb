' Stand-in for the QuickTime player control (QTOControlLib, its Windows Forms wrapper AxQTOControlLib and
' the movie object QTOLibrary), which can't be had here. No renderer: the control opens the file named
' by URL; duration and frame size come from the file (TagLibSharp), the position moves with
' Play/Stop/Reverse/Step/Rate, and Copy puts a blank frame of the movie's size on the clipboard.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace QTOControlLib
    Public Interface IQTControl
        Property URL As String
        ReadOnly Property Movie As QTOLibrary.QTMovie
    End Interface
End Namespace

Namespace AxQTOControlLib
    Public Class AxQTControl
        Inherits Control
        Implements ISupportInitialize, QTOControlLib.IQTControl

        Private _url As String
        Private _movie As QTOLibrary.QTMovie
        Public Property OcxState As AxHost.State

        Public Sub New()
            BackColor = Color.Black
        End Sub

        ''' <summary>Opens the file; Movie is Nothing when it can't be read as a movie.</summary>
        Public Property URL As String Implements QTOControlLib.IQTControl.URL
            Get
                Return _url
            End Get
            Set(value As String)
                _url = value
                _movie = Nothing
                Try
                    If IO.File.Exists(value) Then _movie = New QTOLibrary.QTMovie(value)
                Catch ex As Exception
                End Try
            End Set
        End Property

        Public ReadOnly Property Movie As QTOLibrary.QTMovie Implements QTOControlLib.IQTControl.Movie
            Get
                Return _movie
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace QTOLibrary
    Public Structure QTPOINT
        Public X, Y As Integer
    End Structure

    ''' <summary>Times are in milliseconds (time scale 1000).</summary>
    Public Class QTMovie
        Private ReadOnly _end As Integer
        Private ReadOnly _size As QTPOINT
        Private ReadOnly _fps As Double = 25
        Private ReadOnly _clock As New Stopwatch()
        Private _base As Double, _rate As Single

        ''' <summary>Chapter start times, in order; TagLibSharp reads no chapters, so it stays empty.</summary>
        Public ReadOnly Property Chapters As New List(Of Integer)

        Friend Sub New(path As String)
            Using f = TagLib.File.Create(path)
                _end = CInt(f.Properties.Duration.TotalMilliseconds)
                _size = New QTPOINT With {.X = f.Properties.VideoWidth, .Y = f.Properties.VideoHeight}
                ' Only MPEG video headers carry a frame rate in TagLibSharp; other files keep 25.
                For Each c In f.Properties.Codecs
                    If TypeOf c Is TagLib.Mpeg.VideoHeader Then _fps = CType(c, TagLib.Mpeg.VideoHeader).VideoFrameRate
                Next
            End Using
            _clock.Start()
        End Sub

        Public ReadOnly Property EndTime As Integer
            Get
                Return _end
            End Get
        End Property
        Public ReadOnly Property Dimensions As QTPOINT
            Get
                Return _size
            End Get
        End Property
        Public ReadOnly Property StaticFrameRate As Double
            Get
                Return _fps
            End Get
        End Property

        ''' <summary>The current position; it moves by Rate while the movie plays.</summary>
        Public Property Time As Integer
            Get
                Return CInt(Math.Max(0, Math.Min(_end, _base + _rate * _clock.ElapsedMilliseconds)))
            End Get
            Set(value As Integer)
                _base = Math.Max(0, Math.Min(_end, value))
                _clock.Restart()
            End Set
        End Property

        ''' <summary>0 is stopped, 1 plays, -1 plays backwards.</summary>
        Public Property Rate As Single
            Get
                Return _rate
            End Get
            Set(value As Single)
                Time = Time
                _rate = value
            End Set
        End Property

        Public Sub Play()
            Rate = 1
        End Sub
        Public Sub [Stop]()
            Rate = 0
        End Sub
        Public Sub Reverse()
            Rate = -1
        End Sub
        ''' <summary>Stops and moves count frames.</summary>
        Public Sub [Step](count As Integer)
            Rate = 0
            Time = CInt(Time + count * 1000 / _fps)
        End Sub

        ''' <summary>1-based; 0 before the first chapter or when there are none.</summary>
        Public ReadOnly Property CurrentChapterIndex As Integer
            Get
                Dim t = Time
                Return Chapters.FindLastIndex(Function(c) c <= t) + 1
            End Get
        End Property
        Public Sub GoToChapter(index As Integer)
            If index >= 1 AndAlso index <= Chapters.Count Then Time = Chapters(index - 1)
        End Sub

        Public Sub Copy()
            Dim frame As New Bitmap(Math.Max(1, _size.X), Math.Max(1, _size.Y))
            Using g = Graphics.FromImage(frame)
                g.Clear(Color.Black)
            End Using
            Clipboard.SetImage(frame)
        End Sub
    End Class
End Namespace
