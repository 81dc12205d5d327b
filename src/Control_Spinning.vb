' Draws a ring of circles that appears to spin. A timer's Tick only invalidates, and each paint
' outside design mode advances the nxt counter so the largest circle moves one position.
' Spin_State drives the timer through State_Change, which also raises PropertyChanged, and the
' other properties repaint on change. A transparent background is imitated by first painting the
' overlapping siblings behind the control into a bitmap.
Imports System.ComponentModel

Public Class Control_Spinning
    Inherits Control
    Implements INotifyPropertyChanged
    Dim increment As Integer = 1
	Dim radius As Integer = 3
	Dim n As Integer = 6
	Dim nxt As Integer = 0
	Dim circle_color As Color = Color.Blue
	Dim state As Boolean = True
	Dim timer As Timer = New Timer()
	Private Event StateChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    <Category("Spinning")>
    <Description("Radius of circle")>
    Public Property Spin_Radius() As Integer
        Get
            Return radius
        End Get
        Set(ByVal value As Integer)
            radius = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Spinning")>
    <Description("Number of circle in spinning control")>
    Public Property Spin_CircleNumber() As Integer
        Get
            Return n
        End Get
        Set(ByVal value As Integer)
            n = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Spinning")>
    <Description("Color of circle")>
    Public Property Spin_CircleColor() As Color
        Get
            Return circle_color
        End Get
        Set(ByVal value As Color)
            circle_color = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Spinning")>
    <Description("State of spinning control")>
    Public Property Spin_State() As Boolean
        Get
            Return state
        End Get
        Set(ByVal value As Boolean)
            state = value
            State_Change("Spin_State")
            Me.Invalidate()
        End Set
    End Property

	<Browsable(False)> _
	Public Overrides Property Text() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal value As String)
		End Set
	End Property

	Protected Overrides Sub OnPaint(e As PaintEventArgs)
		Using br = New Drawing.SolidBrush(circle_color)
		' A higher child index is further back in z-order, so only siblings behind and overlapping
		' this control are drawn, back to front, at their parent coordinates; the -Left, -Top
		' offset lines the bitmap up with this control.
		If Parent IsNot Nothing AndAlso Me.BackColor = Color.Transparent Then
			Using bmp = New Drawing.Bitmap(Parent.Width, Parent.Height)
				' Draw the given control and all siblings below it into bmp.
				Parent.Controls.Cast(Of Control)().
				  Where(Function(c) Parent.Controls.GetChildIndex(c) > Parent.Controls.GetChildIndex(Me)).
				  Where(Function(c) c.Bounds.IntersectsWith(Bounds)).
				  OrderByDescending(Function(c) Parent.Controls.GetChildIndex(c)).
				  ToList.
				  ForEach(Sub(c) c.DrawToBitmap(bmp, c.Bounds))
				' And draw that on top of the background.
				e.Graphics.DrawImage(bmp, -Left, -Top)
			End Using
		End If

		e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

		Dim min As Integer = Math.Min(Me.Width, Me.Height)
		Dim center As PointF = New PointF(min / 2, min / 2)
		' Pulls the ring in so the largest circle fits: 100x100 with radius 3, 6 circles and
		' increment 1 gives 50 - 3 - 5 = 42, and 42 plus the largest radius 8 reaches the edge at
		' 50.
		Dim orbit As Integer = (min / 2 - radius - (n - 1) * increment)
		Dim da As Single = 360 / n
		If Not Me.DesignMode Then
			nxt += 1
		End If
		Dim idx = 0
		For i As Integer = nxt To (nxt + n - 1)
			' j picks the ring position while idx sets the size, e.g. with nxt 1 and n 6,
			' positions 1,2,3,4,5,0 get radii 3 to 8; the next paint starts at 2, shifting the
			' sequence one step.
			Dim j = i Mod n
			' Angles in degrees are converted to radians; position 0 is right of center, and
			' positions advance clockwise since screen Y points down.
			Dim a As Single = center.X + orbit * Math.Cos(da * j * Math.PI / 180)
			Dim b As Single = center.Y + orbit * Math.Sin(da * j * Math.PI / 180)
			Dim r = radius + (idx * increment)
			Dim p As PointF = New PointF(a - r, b - r)
			e.Graphics.FillEllipse(br, p.X, p.Y, 2 * r, 2 * r)
			Using pen As Pen = New Pen(Brushes.White, 2)
				e.Graphics.DrawEllipse(pen, p.X, p.Y, 2 * r, 2 * r)
			End Using
			idx += 1
		Next
		End Using
		MyBase.OnPaint(e)
	End Sub

	Protected Overrides Sub OnBackColorChanged(e As EventArgs)
		MyBase.OnBackColorChanged(e)
		timer.Enabled = state
	End Sub
	Private Sub State_Change(info As String)
		timer.Enabled = state
		RaiseEvent StateChanged(Me, New PropertyChangedEventArgs(info))
	End Sub

	Public Sub New()
		Size = New Size(100, 100)
		AddHandler timer.Tick, Sub(s, e)
								   Me.Invalidate()
							   End Sub
		If Not Me.DesignMode Then
			timer.Enabled = True
		End If
		SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
		' Allowed only because SupportsTransparentBackColor was set just before; without that
		' style a transparent back color is rejected.
		BackColor = Color.Transparent
	End Sub
End Class
