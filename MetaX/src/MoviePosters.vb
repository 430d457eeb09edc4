Option Compare Text

Public Class MoviePosters
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Last clicked box, kept so its raised border can be cleared when another box is chosen.
    ''' </summary>
    Dim lastPb As PictureBox = Nothing
    Friend covers() As String
    ''' <summary>
    ''' Twelve slots filled row by row, four per row, so a box named pb12 lands at index 1*4+2 = 6.
    ''' </summary>
    Dim pbs(11) As PictureBox
    Friend titleText As String

    Private Sub MoviePosters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
        If titleText = "" Then
            Me.Text = theForm.tbMovieName.Text
        Else
            Me.Text = titleText
        End If
        For Each thisControl As Control In Controls
            If TypeOf thisControl Is PictureBox Then
                Dim p As PictureBox = DirectCast(thisControl, PictureBox)
                ' Only names of the form pb plus two digits are mapped, the first digit giving the
                ' row and the second the column.
                If p.Name.StartsWith("pb") AndAlso p.Name.Length = 4 AndAlso IsNumeric(p.Name.Substring(2, 1)) AndAlso IsNumeric(p.Name.Substring(3, 1)) Then
                    Dim r As Integer = CInt(p.Name.Substring(2, 1))
                    Dim c As Integer = CInt(p.Name.Substring(3, 1))
                    pbs(r * 4 + c) = p
                End If
            End If
        Next
        ' Covers are fetched off the UI thread, while this loop keeps pumping messages so the
        ' worker's Invoke calls to SetCover can be serviced.
        Dim t As New Threading.Thread(AddressOf RetrieveCoverArt)
        t.Start()
        While t.ThreadState = Threading.ThreadState.Running
            Application.DoEvents()
        End While
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and, through the UI thread, fills slots in the order of covers,
    ''' tagging each with its path. covers must hold at most twelve paths.
    ''' </summary>
    Friend Sub RetrieveCoverArt()
        Dim idx As Integer
        For Each thePath As String In covers
            ' Download and conversion happen on the worker thread, and only the slot assignment is
            ' marshalled to the UI thread.
            Dim img As System.Drawing.Image = ByteArrayToBitmap(GetCoverArt(thePath))
            Try
                ' Invoke waits until SetCover has run on the UI thread before the next cover is
                ' fetched.
                Me.Invoke(New Action(Of Integer, System.Drawing.Image, String)(AddressOf SetCover), idx, img, thePath)
            Catch ex As InvalidOperationException
                ' The form was closed before this cover arrived.
                Exit For
            End Try
            idx += 1
            If idx = covers.Length Then Exit For
        Next
    End Sub

    Private Sub SetCover(ByVal idx As Integer, ByVal img As System.Drawing.Image, ByVal thePath As String)
        pbs(idx).Image = img
        ' A non-null Tag marks the box as filled from the web, which pb_Click checks.
        pbs(idx).Tag = thePath
    End Sub

    Private Sub pb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb00.Click, pb01.Click, pb02.Click, pb03.Click, pb10.Click, pb11.Click, pb12.Click, pb13.Click, pb20.Click, pb21.Click, pb22.Click, pb23.Click
        Dim thisBox As PictureBox = DirectCast(sender, PictureBox)
        Dim path As String = CStr(thisBox.Tag)
        ' A box with neither a path nor an image has nothing to select.
        If path Is Nothing AndAlso thisBox.Image Is Nothing Then Exit Sub
        If path IsNot Nothing Then 'from the web
            theForm.pbCover.Image = thisBox.Image
            ' A web box whose download produced no image leaves the cover empty and stops here,
            ' before its size is read.
            If theForm.pbCover.Image Is Nothing Then Exit Sub
        Else
            theForm.pbCover.Image = thisBox.Image 'cover retrieved earlier
        End If
        ' Width and height are joined by a resource separator string.
        theForm.tbCoverSize.Text = theForm.pbCover.Image.Size.Width & My.Resources.LA_Strings.LA_String410 & theForm.pbCover.Image.Size.Height
        SaveMpdFieldToTags(FieldNumber.Cover, theForm.pbCover.Image, True)
        theForm.cbCover.Checked = True
        ' The chosen box is raised and the previously chosen one is flattened.
        thisBox.BorderStyle = BorderStyle.Fixed3D
        If lastPb IsNot Nothing Then lastPb.BorderStyle = BorderStyle.None
        lastPb = thisBox
    End Sub

End Class
