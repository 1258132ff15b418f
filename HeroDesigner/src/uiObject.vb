''' <summary>
''' Base of the drawn controls. Each object draws into bmBuffer, FastUpdate copies that to bmOutput,
''' and the window paints bmOutput clipped to the object's region. The window hands its mouse events
''' to the routing here, which calls the children's handlers.
''' </summary>
Public MustInherit Class uiObject
    Public Enum eStyle As Integer
        None
        Drawn
    End Enum
    Public Enum e3DStyle As Integer
        OutlineDown
    End Enum
    Public Enum eAlign As Integer
        Top_Left
    End Enum
    Public Enum eUnitType As Integer
        Pixels
    End Enum
    Public Enum eScaleMode As Integer
        None
        X
        Y
    End Enum

    Protected pParent As uiObject
    Protected pChildren As New List(Of uiObject)
    Protected pSpecial As uiObject                          'Drawn last and hit-tested first, such as an open drop-down
    Protected pFocus As uiObject
    Protected pMoving As uiObject                           'The movement area being dragged
    Protected pMoveOrigin As Point
    Protected pRegion As Rectangle                          'Parent coordinates; the window clips the drawing to it

    ''' <summary>
    ''' Setting the parent adds this object to its children, which are drawn in the order added.
    ''' </summary>
    Public Property MyParent() As uiObject
        Get
            Return pParent
        End Get
        Set(ByVal value As uiObject)
            pParent = value
            pParent.pChildren.Add(Me)
        End Set
    End Property

    Protected Friend pBounds As Rectangle                   'Position in the parent, and size
    Protected pFont As Font
    Protected hImages As clsImageRepository
    Protected pBackColor As Color = Color.FromArgb(64, 64, 96)
    Protected pTextColor As Color = Color.White
    Protected pBorderColor As Color = Color.Black
    Protected pBorderMode As eStyle = eStyle.None
    Protected pFillMode As eStyle = eStyle.Drawn
    Protected pBorderStyle As e3DStyle = e3DStyle.OutlineDown
    Protected pCanGetFocus As Boolean = False
    Protected pOverrideContainer As Boolean = False         'Region may leave the parent's area
    Protected pIsMovementArea As Boolean = False            'Dragging it moves the window
    Protected pUserMove As Boolean = False
    Protected pTextMode As clsDrawUtil.eTextMode = clsDrawUtil.eTextMode.Normal
    Protected bmBuffer As Bitmap
    Protected Friend bmOutput As Bitmap
    Public Text As String = ""

    ''' <summary>
    ''' 1 is opaque. Only the window's opacity is shown.
    ''' </summary>
    Public Overridable Property Opacity As Single
        Get
            Return pOpacity
        End Get
        Set(ByVal value As Single)
            pOpacity = value
        End Set
    End Property
    Protected pOpacity As Single = 1
    ''' <summary>
    ''' The window's blur-behind flag. Blur-behind is a Windows desktop effect, so the flag is kept and
    ''' nothing more.
    ''' </summary>
    Public Blur As Boolean = False

    Public Sub SetLocation(ByVal Align As eAlign, ByVal Units As eUnitType, ByVal Location As PointF)
        pBounds.Location = New Point(Location.X, Location.Y)
        Me.SetRegion()
    End Sub
    ''' <summary>
    ''' Scale X takes the parent's width less the left and right padding, Y the parent's height less the
    ''' top and bottom padding; the other side, or both with None, come from Width and Height.
    ''' </summary>
    Public Sub SetSize(ByVal Width As Integer, ByVal Height As Integer, ByVal Padding As clsSizes.PaddingBox, ByVal Units As eUnitType, ByVal Scale As eScaleMode)
        If Scale = eScaleMode.X Then Width = MyParent.pBounds.Width - Padding.Left - Padding.Right
        If Scale = eScaleMode.Y Then Height = MyParent.pBounds.Height - Padding.Top - Padding.Bottom
        pBounds.Size = New Size(Width, Height)
        If Width > 0 And Height > 0 Then
            If bmBuffer Is Nothing = False Then bmBuffer.Dispose()
            If bmOutput Is Nothing = False Then bmOutput.Dispose()
            bmBuffer = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
            bmOutput = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
        End If
        Me.SetRegion()
        Me.onSize()
    End Sub
    ''' <summary>
    ''' Takes the images and the font from the parent. Colours stay the object's own.
    ''' </summary>
    Public Sub SetInheritedData()
        hImages = MyParent.hImages
        pFont = MyParent.pFont
    End Sub

    Public Function GetBorderWidth() As Integer
        If pBorderMode = eStyle.Drawn Then Return 2
        Return 0
    End Function

    Public Sub DrawSimpleObject()
        Using G As Graphics = Graphics.FromImage(bmBuffer)
            If pFillMode = eStyle.Drawn Then
                Using B As New SolidBrush(pBackColor)
                    G.FillRectangle(B, 0, 0, pBounds.Width, pBounds.Height)
                End Using
            End If
            If pBorderMode = eStyle.Drawn Then
                ' OutlineDown: the outline, then a sunken inner edge, dark at the top left and light
                ' at the bottom right.
                Using P As New Pen(pBorderColor)
                    G.DrawRectangle(P, 0, 0, pBounds.Width - 1, pBounds.Height - 1)
                End Using
                Using P As New Pen(Color.FromArgb(96, 0, 0, 0))
                    G.DrawLines(P, {New Point(1, pBounds.Height - 2), New Point(1, 1), New Point(pBounds.Width - 2, 1)})
                End Using
                Using P As New Pen(Color.FromArgb(96, 255, 255, 255))
                    G.DrawLines(P, {New Point(2, pBounds.Height - 2), New Point(pBounds.Width - 2, pBounds.Height - 2), New Point(pBounds.Width - 2, 2)})
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws Text centred inside the border. Outlined adds a 1 pixel outline round the glyphs, and
    ''' DropShadowBlur a soft shadow down and right.
    ''' </summary>
    Public Sub DrawSimpleText()
        Dim Border As Integer = GetBorderWidth()
        Dim TextStyle As New StringFormat(StringFormatFlags.NoWrap)
        TextStyle.Alignment = StringAlignment.Center
        TextStyle.LineAlignment = StringAlignment.Center
        Using G As Graphics = Graphics.FromImage(bmBuffer)
            Dim DrawAt = Sub(TextColor As Color, X As Integer, Y As Integer)
                             Using B As New SolidBrush(TextColor)
                                 G.DrawString(Text, pFont, B, New RectangleF(Border + X, Border + Y, pBounds.Width - Border * 2, pBounds.Height - Border * 2), TextStyle)
                             End Using
                         End Sub
            If (pTextMode And clsDrawUtil.eTextMode.DropShadowBlur) <> 0 Then
                For Each Offset As Point In {New Point(1, 1), New Point(2, 1), New Point(1, 2), New Point(2, 2), New Point(3, 3)}
                    DrawAt(Color.FromArgb(40, 0, 0, 0), Offset.X, Offset.Y)
                Next
            End If
            If (pTextMode And clsDrawUtil.eTextMode.Outlined) <> 0 Then
                For X As Integer = -1 To 1
                    For Y As Integer = -1 To 1
                        If X <> 0 Or Y <> 0 Then DrawAt(pBorderColor, X, Y)
                    Next
                Next
            End If
            DrawAt(pTextColor, 0, 0)
        End Using
        TextStyle.Dispose()
    End Sub

    ''' <summary>
    ''' The region is the bounds clipped to the parent's area, or all of the bounds while
    ''' pOverrideContainer is set.
    ''' </summary>
    Public Sub SetRegion()
        If pOverrideContainer Or MyParent Is Nothing Then
            pRegion = pBounds
        Else
            pRegion = Rectangle.Intersect(pBounds, New Rectangle(Point.Empty, MyParent.pBounds.Size))
        End If
    End Sub
    Public Sub ModifyRegion(ByVal r As Rectangle)
        pRegion = r
    End Sub

    ''' <summary>
    ''' Copies r (object coordinates) of bmBuffer to bmOutput and repaints that part of the window at
    ''' once.
    ''' </summary>
    Public Sub FastUpdate(ByVal r As Rectangle)
        If bmBuffer Is Nothing Then Exit Sub
        Using G As Graphics = Graphics.FromImage(bmOutput)
            G.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            G.DrawImage(bmBuffer, r, r, GraphicsUnit.Pixel)
        End Using
        r.Offset(pBounds.Location)
        MyParent.Repaint(r, True)
    End Sub
    ''' <summary>
    ''' Repaints r (coordinates of this object's client area); only the window has anything to paint.
    ''' </summary>
    Protected Overridable Sub Repaint(ByVal r As Rectangle, ByVal Immediate As Boolean)
    End Sub

    Public Sub SetSpecialObject()
        MyParent.pSpecial = Me
    End Sub
    ''' <summary>
    ''' The area that the object covered while special is repainted once the event has been handled.
    ''' </summary>
    Public Sub UnSetSpecialObject()
        If MyParent.pSpecial Is Me Then MyParent.pSpecial = Nothing
        MyParent.Repaint(pRegion, False)
    End Sub

    ''' <summary>
    ''' The special object if it holds the point, else the topmost child that does.
    ''' </summary>
    Protected Function GetTarget(ByVal Location As Point) As uiObject
        If pSpecial Is Nothing = False AndAlso pSpecial.pBounds.Contains(Location) Then Return pSpecial
        For I As Integer = pChildren.Count - 1 To 0 Step -1
            If pChildren(I).pBounds.Contains(Location) Then Return pChildren(I)
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Focus moves to the target when it can take it, else to none. A movement area starts moving the
    ''' window until the button is up.
    ''' </summary>
    Protected Sub RouteMouseDown(ByVal e As MouseEventArgs)
        Dim Target As uiObject = GetTarget(e.Location)
        Dim OldFocus As uiObject = pFocus
        pFocus = Nothing
        If Target Is Nothing = False AndAlso Target.pCanGetFocus Then pFocus = Target
        If OldFocus IsNot pFocus Then
            If OldFocus Is Nothing = False Then OldFocus.onLostFocus()
            If pFocus Is Nothing = False Then pFocus.onGotFocus()
        End If
        If Target Is Nothing = False Then
            If Target.pIsMovementArea Then
                pMoving = Target
                pMoveOrigin = e.Location
                Target.onMoveStart()
            End If
            Target.onMouseDown(e)
        End If
        Me.DrawChildren()
    End Sub
    Protected Sub RouteMouseMove(ByVal e As MouseEventArgs)
        If pMoving Is Nothing = False Then
            ' The pointer keeps its place in the window, so the window moves as far as it did.
            pBounds.Offset(e.X - pMoveOrigin.X, e.Y - pMoveOrigin.Y)
            Me.onMove()
            pMoving.onMove()
        Else
            Dim Target As uiObject = GetTarget(e.Location)
            If Target Is Nothing = False Then Target.onMouseMove(e)
        End If
        Me.DrawChildren()
    End Sub
    Protected Sub RouteMouseUp(ByVal e As MouseEventArgs)
        If pMoving Is Nothing = False Then
            pMoving.onMoveEnd()
            pMoving = Nothing
        End If
        Dim Target As uiObject = GetTarget(e.Location)
        If Target Is Nothing = False Then Target.onMouseUp(e)
        Me.DrawChildren()
    End Sub
    Protected Sub DrawChildren()
        For Each Child As uiObject In pChildren
            Child.onDraw()
            Child.FastUpdate(New Rectangle(Point.Empty, Child.pBounds.Size))
        Next
    End Sub
    ''' <summary>
    ''' Paints each child's output clipped to its region, the special object last.
    ''' </summary>
    Protected Sub PaintChildren(ByVal G As Graphics)
        Dim Order As New List(Of uiObject)(pChildren)
        If pSpecial Is Nothing = False AndAlso Order.Remove(pSpecial) Then Order.Add(pSpecial)
        For Each Child As uiObject In Order
            If Child.bmOutput Is Nothing Then Continue For
            G.SetClip(Child.pRegion)
            G.DrawImageUnscaled(Child.bmOutput, Child.pBounds.Location)
        Next
        G.ResetClip()
    End Sub

    Protected MustOverride Sub onDraw()
    Protected MustOverride Sub onAnimate()
    Protected MustOverride Sub onAnimateEnd()
    Protected MustOverride Sub onGotFocus()
    Protected MustOverride Sub onLostFocus()
    Protected MustOverride Sub onKeyDown(ByVal e As KeyEventArgs)
    Protected MustOverride Sub onKeyPress(ByVal e As KeyPressEventArgs)
    Protected MustOverride Sub onKeyUp(ByVal e As KeyEventArgs)
    Protected MustOverride Sub onMouseDown(ByVal e As MouseEventArgs)
    Protected MustOverride Sub onMouseMove(ByVal e As MouseEventArgs)
    Protected MustOverride Sub onMouseUp(ByVal e As MouseEventArgs)
    Protected MustOverride Sub onMove()
    Protected MustOverride Sub onMoveStart()
    Protected MustOverride Sub onMoveEnd()
    Protected MustOverride Sub onSize()
    Protected MustOverride Sub onSizeStart()
    Protected MustOverride Sub onSizeEnd()
End Class
