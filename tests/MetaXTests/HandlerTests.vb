Imports System.Linq
Imports System.Reflection

''' <summary>The main window's events that the designer's controls raise.</summary>
Public Class HandlerTests
    Implements IClassFixture(Of ServicesFixture)

    ' Raises a control's event as Windows Forms does, through its protected On... method.
    Private Shared Sub Raise(c As Control, name As String, e As EventArgs)
        GetType(Control).GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ' Files dragged over the queue are accepted as a copy, other data not; dropped files join it.
    <Fact>
    Public Sub DroppedFilesJoinTheQueue()
        Dim f = MainWindow()
        Dim files = {MakeMedia("mp4", "dropped one"), MakeMedia("m4v", "dropped two")}
        Dim saved = defaultFileType
        Try
            defaultFileType = "Movie"
            OnUI(Sub()
                     Dim text As New DragEventArgs(New DataObject(DataFormats.Text, "x"), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                     Raise(f.lvQueue, "DragEnter", text)
                     Assert.Equal(DragDropEffects.None, text.Effect)
                     Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                     Raise(f.lvQueue, "DragEnter", drop)
                     Assert.Equal(DragDropEffects.Copy, drop.Effect)
                     Raise(f.lvQueue, "DragDrop", drop)
                 End Sub)
        Finally
            defaultFileType = saved
        End Try
        Dim queued = OnUI(Function() f.lvQueue.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, MP4Data).Filename).ToList())
        Assert.Equal(2, queued.Intersect(files).Count)
    End Sub

    ' A box unticked keeps its field out of the written file; a box ticked again has it written.
    <Fact>
    Public Sub FieldBoxDecidesWhetherTheFieldIsWritten()
        Dim f = MainWindow()
        OnUI(Sub() f.lvQueue.Items.Clear())
        Dim lvi = OpenInQueue(MakeMedia("mp4", "boxes"))
        Dim count = useCount
        Try
            useCount = 0
            OnUI(Sub()
                     f.tbTitle.Text = "Kept Title"
                     Raise(f.cbTitle, "Click", EventArgs.Empty)
                     Raise(f.cbTitle, "Click", EventArgs.Empty)
                     f.tbComment.Text = "Left Out"
                     Raise(f.cbComment, "Click", EventArgs.Empty)
                     f.tsbWrite.PerformClick()
                 End Sub)
        Finally
            useCount = count
        End Try
        Dim ok As Boolean
        Dim written = ReadMP4(CType(lvi.Tag, MP4Data).Filename, ok)
        Assert.Equal("Kept Title", written.Title)
        Assert.NotEqual("Left Out", written.Comment)
    End Sub

    ' Double-clicking a search result fills the selected entry and the fields from that result and
    ' the details its source gives for it (TMDB's rating).
    <Fact>
    Public Sub ChosenResultFillsTheEntryAndFields()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "Harbor Lights"))
        Search(4, 0, "Harbor Lights")
        OnUI(Sub()
                 f.lvResults.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Harbor Lights (2015)").Selected = True
                 Raise(f.lvResults, "MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
             End Sub)
        Dim mpd = CType(lvi.Tag, MP4Data)
        Assert.Equal("2015-06-12", mpd.MovieDate)
        Assert.Equal("PG-13", mpd.Rating)
        Assert.Equal(0, lvi.ImageIndex)
        Assert.Equal("2015-06-12", OnUI(Function() f.tbDate.Text))
        Assert.True(OnUI(Function() f.cbDate.Checked))
    End Sub
End Class
