' Stand-in for the outside StarRateControl library (not to be had): a rating control that draws
' StarCount stars, Value of them filled; a click sets Value unless DisplayOnly.
Imports System.Drawing
Imports System.Windows.Forms

Namespace StarRateControl
    Public Class StarRate
        Inherits UserControl

        Private _value, _count, _w, _h As Integer
        Private _gold, _gray As Image
        Public Property DisplayOnly As Boolean

        ''' <summary>userchanged is True for a click, False when code sets Value.</summary>
        Public Event ValueChanged(value As Integer, userchanged As Boolean)

        Public Sub New()
            _count = 5 : _w = 25 : _h = 25
            DoubleBuffered = True
        End Sub

        Public Property StarCount As Integer
            Get
                Return _count
            End Get
            Set(v As Integer)
                _count = v : Invalidate()
            End Set
        End Property
        Public Property StarWidth As Integer
            Get
                Return _w
            End Get
            Set(v As Integer)
                _w = v : Invalidate()
            End Set
        End Property
        Public Property StarHeight As Integer
            Get
                Return _h
            End Get
            Set(v As Integer)
                _h = v : Invalidate()
            End Set
        End Property
        Public Property StarGold As Image
            Get
                Return _gold
            End Get
            Set(v As Image)
                _gold = v : Invalidate()
            End Set
        End Property
        Public Property StarGray As Image
            Get
                Return _gray
            End Get
            Set(v As Image)
                _gray = v : Invalidate()
            End Set
        End Property
        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(v As Integer)
                SetValue(v, False)
            End Set
        End Property

        Private Sub SetValue(v As Integer, user As Boolean)
            _value = v
            Invalidate()
            RaiseEvent ValueChanged(v, user)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If DisplayOnly OrElse _w <= 0 OrElse e.Button <> MouseButtons.Left Then Return
            SetValue(Math.Min(e.X \ _w + 1, _count), True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For i = 0 To _count - 1
                Dim r As New Rectangle(i * _w, 0, _w - 1, _h - 1)
                Dim filled = i < _value
                Dim img = If(filled, _gold, _gray)
                If img IsNot Nothing Then
                    g.DrawImage(img, r)
                    Continue For
                End If
                Dim pts(9) As PointF
                For k = 0 To 9
                    Dim rad = If(k Mod 2 = 0, 0.5, 0.2), a = Math.PI * (k / 5.0 - 0.5)
                    pts(k) = New PointF(CSng(r.X + r.Width * (0.5 + rad * Math.Cos(a))), CSng(r.Y + r.Height * (0.5 + rad * Math.Sin(a))))
                Next
                g.FillPolygon(If(filled, Brushes.Gold, Brushes.Gainsboro), pts)
                g.DrawPolygon(Pens.Gray, pts)
            Next
        End Sub
    End Class
End Namespace
