''' <summary>
''' A form that shows a cover image, lets the user drag a selection rectangle over it and crops the
''' full-size cover to that selection. SetImage must run before the form loads, because Load reads
''' the picture box image and origCover to work out two sets of ratios: box pixels to shown-bitmap
''' pixels, and shown-bitmap pixels to origCover pixels. The mouse handlers track the selection in
''' shown-bitmap pixels and draw a red preview on a clone. MouseUp stores the selection as origin
''' plus size. btnOK scales it by the actual ratios and replaces origCover with the crop.
''' </summary>
Public Class EditCover
  'the orig & final bitmaps
  Private m_OriginalBm As Bitmap
  Private m_CroppedBm As Bitmap

  Private m_Selecting As Boolean = False

  'coordinates when drawing rectangle
  Private m_X1 As Integer
  Private m_Y1 As Integer
  Private m_X2 As Integer
  Private m_Y2 As Integer

  Friend origRatio As Decimal
  Friend xRatio As Decimal
  Friend yRatio As Decimal
  ''' <summary>
  ''' These convert shown-bitmap pixels to origCover pixels; e.g. a 300-wide shown image of a
  ''' 600-wide cover gives 2.
  ''' </summary>
  Friend actualXRatio As Decimal
  Friend actualYRatio As Decimal
  Friend origH As Integer
  Friend origW As Integer
  Friend actualH As Integer
  Friend actualW As Integer
  ''' <summary>
  ''' finalX1/finalY1 are the top-left corner, while finalX2/finalY2 hold width and height, all in
  ''' shown-bitmap pixels.
  ''' </summary>
  Friend finalX1 As Integer
  Friend finalX2 As Integer
  Friend finalY1 As Integer
  Friend finalY2 As Integer
  Friend origCover As Image
  ''' <summary>
  ''' While True, Resize leaves the form size alone; Load clears it at its end.
  ''' </summary>
  Private loading As Boolean
  Public keepSquare As Boolean = True

  Public Sub New(ByVal b As Boolean)
    loading = b
    InitializeComponent()
  End Sub

  Private Sub EditCover_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    [Global].SetFont(Me, formFont)
    m_OriginalBm = pbCover.Image
    origH = pbCover.Image.Height
    origW = pbCover.Image.Width
    actualH = origCover.Height
    actualW = origCover.Width
    ' SetImage sizes the box to the image, so box and bitmap pixels start out 1:1;
    ' pbCover_SizeChanged keeps these current afterwards.
    xRatio = 1
    yRatio = 1
    actualXRatio = actualW / origW
    actualYRatio = actualH / origH
    If checkForSquareCover Then
      cbKeepSquare.Checked = True
      keepSquare = True
    Else
      keepSquare = False
    End If
    ' Scaling both axes by the same factor keeps a square selection square in origCover pixels.
    If keepSquare Then actualXRatio = actualYRatio
    lblSize.Text = actualW & " x " & actualH
    If cbKeepSquare.Right > btnOK.Left Then
      btnOK.Left = cbKeepSquare.Right + 20
      If btnOK.Right > Me.ClientSize.Width Then
        cbKeepSquare.Left = 5
        btnOK.Left = Me.ClientSize.Width - btnOK.Width - 5
      End If
    End If
    pbCover.Visible = True
    loading = False
  End Sub

  Private Sub pbCover_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbCover.MouseDown
    m_Selecting = True
    ' Both corners start at the press point, so a click with no drag leaves a zero-size selection.
    m_X1 = e.X * xRatio
    m_Y1 = e.Y * yRatio

    m_X2 = e.X * xRatio
    m_Y2 = e.Y * yRatio
  End Sub

  Private Sub pbCover_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbCover.MouseMove
    If m_Selecting = False Then Exit Sub

    m_X2 = e.X * xRatio
    m_Y2 = e.Y * yRatio
    ' The zero-extent check runs before the square adjustment.
    If m_X1 = m_X2 OrElse m_Y1 = m_Y2 Then Exit Sub

    If keepSquare Then
      ' The longer side is cut to the shorter one and keeps its direction; e.g. from (10,10) to
      ' (70,40), dx 60 > dy 30, so X2 becomes 10+30=40.
      If Math.Abs(m_X2 - m_X1) > Math.Abs(m_Y2 - m_Y1) Then
        m_X2 = m_X1 + Math.Sign(m_X2 - m_X1) * Math.Abs(m_Y2 - m_Y1)
      Else
        m_Y2 = m_Y1 + Math.Sign(m_Y2 - m_Y1) * Math.Abs(m_X2 - m_X1)
      End If
    End If

    ' Each move draws on a fresh copy of the unmarked bitmap, so earlier rectangles don't build
    ' up.
    Dim bm As Bitmap = DirectCast(m_OriginalBm.Clone, Bitmap)

    Using g As Graphics = Graphics.FromImage(bm)
      Dim rc As Rectangle = New Rectangle(Math.Min(m_X1, m_X2), Math.Min(m_Y1, m_Y2), Math.Abs(m_X2 - m_X1), Math.Abs(m_Y2 - m_Y1))
      g.DrawRectangle(Pens.Red, rc)
      lblSize.Text = (CInt(rc.Width * actualXRatio)) & " x " & CInt(rc.Height * actualYRatio)
    End Using
    Dim oldImage As Image = pbCover.Image
    pbCover.Image = bm
    ' Only earlier preview clones are disposed; the source bitmaps are still needed for later
    ' drags and the crop.
    If oldImage IsNot Nothing AndAlso oldImage IsNot m_OriginalBm AndAlso oldImage IsNot origCover Then oldImage.Dispose()
  End Sub

  Private Sub pbCover_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbCover.MouseUp
    If m_Selecting Then
      m_Selecting = False

      finalX1 = Math.Min(m_X1, m_X2)
      finalX2 = Math.Abs(m_X2 - m_X1)
      finalY1 = Math.Min(m_Y1, m_Y2)
      finalY2 = Math.Abs(m_Y2 - m_Y1)

      Dim rcSelection As Rectangle
      Dim rcCrop As Rectangle
      rcSelection = New Rectangle(finalX1, finalY1, finalX2, finalY2)
      rcCrop = New Rectangle(0, 0, rcSelection.Width, rcSelection.Height)

      If rcSelection.Width <> 0 AndAlso rcSelection.Height <> 0 Then
        m_CroppedBm = New Bitmap(rcSelection.Width, rcSelection.Height)
        Using g As Graphics = Graphics.FromImage(m_CroppedBm)
          g.DrawImage(m_OriginalBm, rcCrop, rcSelection, GraphicsUnit.Pixel)
        End Using
      End If

    End If
  End Sub

  Private Sub EditCover_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    Dim ctl As Control = DirectCast(sender, Control)
    Dim tempRatio As Decimal = ctl.Size.Width / ctl.Size.Height
    If loading Then Exit Sub
    If origRatio <> tempRatio Then
      ' Width follows height times origRatio; e.g. height 400 with origRatio 1.5 gives width 600.
      ctl.Size = New Size(ctl.Size.Height * origRatio, ctl.Size.Height)
    End If
  End Sub

  Private Sub pbCover_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pbCover.SizeChanged
    ' e.g. origW 600 in a 300-pixel-wide box gives 2, so box x=50 maps to bitmap x=100.
    xRatio = origW / pbCover.Width
    yRatio = origH / pbCover.Height
  End Sub

  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click

    Dim rcSelection As Rectangle
    Dim rcCrop As Rectangle
    ' Scales the stored selection to origCover pixels; e.g. finalX1=50 with actualXRatio 2 starts
    ' at 100.
    rcSelection = New Rectangle(CInt(finalX1 * actualXRatio), CInt(finalY1 * actualYRatio), CInt(finalX2 * actualXRatio), CInt(finalY2 * actualYRatio))
    rcCrop = New Rectangle(0, 0, rcSelection.Width, rcSelection.Height)

    If rcSelection.Width <> 0 AndAlso rcSelection.Height <> 0 Then
      m_CroppedBm = New Bitmap(rcSelection.Width, rcSelection.Height)
      Using g As Graphics = Graphics.FromImage(m_CroppedBm)
        g.DrawImage(origCover, rcCrop, rcSelection, GraphicsUnit.Pixel)
      End Using
      ' With an empty selection origCover stays unchanged.
      origCover = m_CroppedBm
    End If

  End Sub

  Public Sub SetImage(ByVal img As Image)
    If img Is Nothing Then Exit Sub
    ' Grows the form by the height difference so the box can show the image at its native size.
    Me.Height = Me.Height + (img.Height - pbCover.Height)
    pbCover.Height = img.Height
    pbCover.Width = img.Width
    pbCover.Image = img
    origCover = img
    origRatio = pbCover.Image.Width / pbCover.Image.Height
  End Sub

  Private Sub cbKeepSquare_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbKeepSquare.CheckedChanged
    ' Affects only later drags; the actual ratios from Load keep their values.
    If cbKeepSquare.Checked Then
      keepSquare = True
    Else
      keepSquare = False
    End If
  End Sub

End Class
