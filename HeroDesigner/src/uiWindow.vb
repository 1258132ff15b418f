''' <summary>
''' The main window: a fixed-size Form whose client area is this object's bounds. It paints the
''' children and hands the Form's mouse events to the routing in uiObject.
''' </summary>
Public Class uiWindow
    Inherits uiObject

    ''' <summary>
    ''' The Form is created with the object and never replaced; Main passes it to Application.Run,
    ''' and the tests raise its events.
    ''' </summary>
    Public ReadOnly Form As New Form

    Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
        hImages = New clsImageRepository
        With Form
            .FormBorderStyle = FormBorderStyle.FixedSingle
            .MaximizeBox = False
            .StartPosition = FormStartPosition.CenterScreen
            .ClientSize = New Size(Width, Height)
            pFont = .Font
            ' The bounds take the client size, so children's bounds and mouse positions share
            ' client coordinates; the location is the Form's, which dragging offsets.
            pBounds = New Rectangle(.Location, .ClientSize)
        End With
        ' Keeps pBounds.Location equal to the Form's real position, including after CenterScreen
        ' places it, so each drag step starts from where the Form is.
        AddHandler Form.LocationChanged, Sub(sender, e) pBounds.Location = Form.Location
        ' Painting only copies each child's bmOutput; the bitmaps are filled by DrawChildren.
        AddHandler Form.Paint, Sub(sender, e) Me.PaintChildren(e.Graphics)
        ' Every child is first drawn when the Form is shown.
        AddHandler Form.Shown, Sub(sender, e) Me.DrawChildren()
        AddHandler Form.MouseDown, Sub(sender, e) Me.RouteMouseDown(e)
        AddHandler Form.MouseMove, Sub(sender, e) Me.RouteMouseMove(e)
        AddHandler Form.MouseUp, Sub(sender, e) Me.RouteMouseUp(e)
    End Sub

    ''' <summary>
    ''' Reads and writes go straight to Form.Opacity, so pOpacity plays no part for the window; the
    ''' Single is widened to the Form's Double.
    ''' </summary>
    Public Overrides Property Opacity As Single
        Get
            Return Form.Opacity
        End Get
        Set(ByVal value As Single)
            Form.Opacity = value
        End Set
    End Property

    ''' <summary>
    ''' Invalidate marks r for the next Paint; with Immediate, Update paints it before returning,
    ''' which FastUpdate asks for and UnSetSpecialObject does not.
    ''' </summary>
    Protected Overrides Sub Repaint(ByVal r As Rectangle, ByVal Immediate As Boolean)
        Form.Invalidate(r)
        If Immediate Then Form.Update()
    End Sub
    Protected Overrides Sub onMove()
        ' The routing has moved the bounds with the pointer; the Form follows.
        Form.Location = pBounds.Location
    End Sub

    ''' <summary>
    ''' The window draws nothing of its own; only its children fill bitmaps.
    ''' </summary>
    Protected Overrides Sub onDraw()
    End Sub
    Protected Overrides Sub onAnimate()
    End Sub
    Protected Overrides Sub onAnimateEnd()
    End Sub
    Protected Overrides Sub onGotFocus()
    End Sub
    Protected Overrides Sub onLostFocus()
    End Sub
    Protected Overrides Sub onKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Protected Overrides Sub onKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
    End Sub
    Protected Overrides Sub onKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Protected Overrides Sub onMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMoveEnd()
    End Sub
    Protected Overrides Sub onMoveStart()
    End Sub
    Protected Overrides Sub onSize()
    End Sub
    Protected Overrides Sub onSizeEnd()
    End Sub
    Protected Overrides Sub onSizeStart()
    End Sub
End Class
