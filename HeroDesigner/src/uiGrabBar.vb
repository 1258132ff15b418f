''' <summary>
''' A bar marked as a movement area, with user moving switched off, placed at a pixel offset and
''' stretched along one axis. When a move starts, it saves the parent's opacity and blur, multiplies
''' the opacity by the modifier and can switch blur off; when the move ends, it puts both saved
''' values back. Drawing is the plain object plus its text with an outlined, blurred-shadow style.
''' </summary>
Public Class uiGrabBar
    Inherits uiObject

    Protected pParentOpacity As Single = 1
    Protected pOpacityModifier As Single = 1
    Public Property MoveOpacityModifier() As Single
        Get
            Return pOpacityModifier
        End Get
        Set(ByVal value As Single)
            pOpacityModifier = value
        End Set
    End Property
    Public ReadOnly Property UseOpacity() As Boolean
        Get
            ' Only a modifier of exactly 1 counts as leaving opacity unchanged.
            If pOpacityModifier = 1 Then Return False
            Return True
        End Get
    End Property

    Protected pParentBlur As Boolean = False
    Protected pDisableBlur As Boolean = False
    Public Property DisableBlur() As Boolean
        Get
            Return pDisableBlur
        End Get
        Set(ByVal value As Boolean)
            pDisableBlur = value
        End Set
    End Property
    ''' <summary>
    ''' Location is the same in both branches; Vertical only picks the Y or X scale mode. Offset
    ''' serves as both the location and all four paddings.
    ''' </summary>
    Public Sub New(ByRef iParent As uiObject, ByVal Vertical As Boolean, ByVal Offset As Integer, ByVal Size As Integer)
        MyParent = iParent
        Me.SetInheritedData()
        pIsMovementArea = True
        pUserMove = False
        If Vertical Then
            Me.SetLocation(eAlign.Top_Left, eUnitType.Pixels, New PointF(Offset, Offset))
            Me.SetSize(Size, Size, New clsSizes.PaddingBox(Offset, Offset, Offset, Offset), eUnitType.Pixels, eScaleMode.Y)
        Else
            Me.SetLocation(eAlign.Top_Left, eUnitType.Pixels, New PointF(Offset, Offset))
            Me.SetSize(Size, Size, New clsSizes.PaddingBox(Offset, Offset, Offset, Offset), eUnitType.Pixels, eScaleMode.X)
        End If
        pTextMode = clsDrawUtil.eTextMode.Outlined Or clsDrawUtil.eTextMode.DropShadowBlur
    End Sub


    Protected Overrides Sub onDraw()
        Me.DrawSimpleObject()
        Me.DrawSimpleText()
    End Sub
    Protected Overrides Sub onKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Protected Overrides Sub onKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Protected Overrides Sub onMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMove()
    End Sub
    Protected Overrides Sub onMoveEnd()
        MyParent.Opacity = pParentOpacity 'After a window moves, reset the parent's opacity
        MyParent.Blur = pParentBlur
    End Sub
    Protected Overrides Sub onMoveStart()
        pParentOpacity = MyParent.Opacity 'Prior to moving a window, modify it's opacity for the parent.
        ' For example, opacity 0.8 with a modifier of 0.5 gives 0.4 during the move, and onMoveEnd
        ' restores 0.8.
        MyParent.Opacity *= pOpacityModifier
        ' Blur is saved even when it is not disabled, so restoring it at the end leaves it as it
        ' was.
        pParentBlur = MyParent.Blur
        If pDisableBlur Then MyParent.Blur = False
    End Sub
    Protected Overrides Sub onSize()
    End Sub
    Protected Overrides Sub onSizeEnd()
    End Sub
    Protected Overrides Sub onSizeStart()
    End Sub

    Protected Overrides Sub onAnimate()

    End Sub

    Protected Overrides Sub onGotFocus()

    End Sub

    Protected Overrides Sub onLostFocus()

    End Sub

    Protected Overrides Sub onKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    Protected Overrides Sub onAnimateEnd()

    End Sub
End Class
