' Draws a Button with an optional rounded outline and a colored border, and each Button_ property
' stores its value and invalidates so OnPaint rebuilds the shape. When the radius exceeds 2,
' OnPaint clips the control to a rounded region from GetFigurePath, strokes that edge in the
' parent's back color to soften the corners and draws the border on an inset path; otherwise it
' uses the plain rectangle. Because the corner color comes from the parent, OnHandleCreated
' subscribes to the parent's BackColorChanged to repaint.
Imports System.Drawing.Drawing2D
Imports System.Drawing

Public Class Control_CButton
    Inherits Button

#Region " Private Members "

    Private borderSize As Integer = 0
    Private borderRadius As Integer = 0
    Private borderColor As Color = Color.PaleVioletRed

#End Region

#Region " Public properties "
    Public Property Button_BorderSize() As Integer
        Get
            Return borderSize
        End Get
        Set(ByVal value As Integer)
            borderSize = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Button_BorderRadius() As Integer
        Get
            Return borderRadius
        End Get
        Set(ByVal value As Integer)
            borderRadius = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Button_BorderColor() As Color
        Get
            Return borderColor
        End Get
        Set(ByVal value As Color)
            borderColor = value
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds a closed rounded rectangle from four quarter arcs, clockwise from the top-left
    ''' corner; each arc sits in a square of side 2*radius, e.g. a 150x40 rect with radius 10 puts
    ''' the top-right arc at x = Right - 20.
    ''' </summary>
    Private Function GetFigurePath(rect As Rectangle, radius As Integer) As GraphicsPath
        Dim path As GraphicsPath = New GraphicsPath()
        Dim curveSize As Single = radius * 2.0F

        path.StartFigure()
        path.AddArc(rect.X, rect.Y, curveSize, curveSize, 180, 90)
        path.AddArc(rect.Right - curveSize, rect.Y, curveSize, curveSize, 270, 90)
        path.AddArc(rect.Right - curveSize, rect.Bottom - curveSize, curveSize, curveSize, 0, 90)
        path.AddArc(rect.X, rect.Bottom - curveSize, curveSize, curveSize, 90, 90)
        path.CloseFigure()
        Return path

    End Function
#End Region

#Region "Event Handled Methods"

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        ' Call Base method.
        MyBase.OnPaint(pevent)

        ' Init Rectangle with control's client.
        Dim rectSurface As Rectangle = Me.ClientRectangle()
        ' Inset by borderSize on every side, e.g. 150x40 with size 2 gives a 146x36 rectangle at
        ' (2,2), so the border path lies inside the clipped surface.
        Dim rectBorder As Rectangle = Rectangle.Inflate(rectSurface, -borderSize, -borderSize)

        ' Init actual border size.
        Dim smooth As Integer = 2
        ' The surface stroke is never narrower than 2 pixels, so the corner edges are covered even
        ' with no border.
        If borderSize > 0 Then
            smooth = borderSize
        End If

        If borderRadius > 2 Then
            ' Using define border radius.
            Using pathSurface As GraphicsPath = GetFigurePath(rectSurface, borderRadius)
                ' Inner radius shrinks by borderSize so the border curve follows the outer one,
                ' e.g. radius 10 and size 2 give 8.
                Using pathBorder As GraphicsPath = GetFigurePath(rectBorder, borderRadius - borderSize)
                    Using penSurface As New Pen(Me.Parent.BackColor, smooth)
                        Using penBorder As New Pen(borderColor, borderSize)

                            'Enable smoothing mode for correct draw.
                            pevent.Graphics.SmoothingMode = SmoothingMode.AntiAlias
                            'Draw surface border.
                            Me.Region = New Region(pathSurface)
                            pevent.Graphics.DrawPath(penSurface, pathSurface)
                            'Draw control border.
                            If borderSize >= 1 Then
                                pevent.Graphics.DrawPath(penBorder, pathBorder)
                            End If
                        End Using
                    End Using
                End Using
            End Using
        Else
            ' Default border radius = 0.
            ' Use normal rectangle
            pevent.Graphics.SmoothingMode = SmoothingMode.None
            ' Resets the region to the full rectangle, undoing any rounded clip left by an earlier
            ' paint with a larger radius.
            Me.Region = New Region(rectSurface)
            If borderSize >= 1 Then
                Using penBorder As New Pen(borderColor, borderSize)
                    ' Inset keeps the stroke inside Width-1 by Height-1, so none of it is cut off
                    ' at the control edge.
                    penBorder.Alignment = PenAlignment.Inset
                    pevent.Graphics.DrawRectangle(penBorder, 0, 0, Me.Width - 1, Me.Height - 1)
                End Using
            End If
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' Removing before adding keeps a single subscription when the handle is recreated; Parent
        ' must already be set here.
        RemoveHandler Me.Parent.BackColorChanged, AddressOf Container_BackColorChanged
        AddHandler Me.Parent.BackColorChanged, AddressOf Container_BackColorChanged
    End Sub

    Private Sub Container_BackColorChanged(sender As Object, e As EventArgs)
        Me.Invalidate()
    End Sub

    Private Sub Button_Resize(sender As Object, e As EventArgs)
        If borderRadius > Me.Height Then borderRadius = Me.Height
    End Sub

#End Region

#Region " Constructor "
    Public Sub New()
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        Me.FlatAppearance.BorderSize = 0
        Me.Size = New Size(150, 40)
        Me.BackColor = Color.MediumSlateBlue
        Me.ForeColor = Color.White
        AddHandler Resize, AddressOf Button_Resize
    End Sub
#End Region

End Class
