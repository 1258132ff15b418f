''' <summary>
''' A drop-down list control drawn on the shared uiObject surface. Items hold copies of the entries,
''' and the collapsed box shows the selected item, or the empty-text prompt when the selection is
''' -1. A click on the collapsed area toggles between the Normal and Expanded states. Expand grows
''' pBounds to pExpandedBounds, which SetBounds computes as the collapsed size plus one row per item
''' plus the border; Contract restores the collapsed size. Both then call SetBitmaps to resize the
''' buffers and onDraw to paint the box, the rows and the drop button. Mouse movement over the open
''' list moves the highlighted row, and a click on a row stores it as the selection.
''' </summary>
Public Class uiComboBox
    Inherits uiObject

    ''' <summary>
    ''' One list entry. The constructors that take a bitmap store a new Bitmap built from it, so the
    ''' item does not share the caller's image object.
    ''' </summary>
    Public Class ComboItem
        Public Text As String = ""
        ''' <summary>
        ''' nID and UID keep -1 and an empty string unless one of the id-taking constructors is
        ''' used.
        ''' </summary>
        Public nID As Integer = -1
        Public UID As String = ""
        ''' <summary>
        ''' Index and Selected are set by none of the constructors except the copy constructor,
        ''' which carries them over.
        ''' </summary>
        Public Index As Integer = -1
        Public bmImage As Bitmap = Nothing
        Public Selected As Boolean = False
        Public Separator As Boolean = False

        Public Sub New(ByVal iText As String, iSeparator As Boolean)
            With Me
                .Text = iText
                .Separator = iSeparator
            End With
        End Sub
        Public Sub New(ByVal iText As String)
            With Me
                .Text = iText
            End With
        End Sub
        Public Sub New(ByVal iText As String, ByRef iBMP As Bitmap)
            With Me
                .Text = iText
                If iBMP Is Nothing = False Then .bmImage = New Bitmap(iBMP)
            End With
        End Sub

        Public Sub New(ByVal iText As String, ByVal inID As Integer, ByVal iUID As String)
            With Me
                .Text = iText
                .nID = inID
                .UID = iUID
            End With
        End Sub
        Public Sub New(ByVal iText As String, ByVal inID As Integer, ByVal iUID As String, ByRef iBMP As Bitmap)
            With Me
                .Text = iText
                .nID = inID
                .UID = iUID
                If iBMP Is Nothing = False Then .bmImage = New Bitmap(iBMP)
            End With
        End Sub


        ''' <summary>
        ''' Copy constructor. It copies every field; with SkipBitmap True, bmImage stays Nothing, so
        ''' the copy holds no image.
        ''' </summary>
        Public Sub New(ByRef iItem As ComboItem, Optional ByVal SkipBitmap As Boolean = False)
            With iItem
                Me.Text = .Text
                Me.nID = .nID
                Me.UID = .UID
                If SkipBitmap = False Then If .bmImage Is Nothing = False Then Me.bmImage = New Bitmap(.bmImage)
                Me.Index = .Index
                Me.Selected = .Selected
                Me.Separator = .Separator
            End With
        End Sub
        Public ReadOnly Property HasBitmap() As Boolean
            Get
                If bmImage Is Nothing Then Return False
                Return True
            End Get
        End Property

    End Class
    Public Enum eComboState As Integer
        [Normal]
        Expanding
        Expanded
        Contracting
    End Enum

    ''' <summary>
    ''' AddItem stores a copy of each item, so later changes to the caller's object do not reach the
    ''' list.
    ''' </summary>
    Public Items() As ComboItem = {}

    Protected pSelectedIndex As Integer = -1
    ''' <summary>
    ''' Returns a bitmap-less copy of the selected entry, so edits to the result leave Items
    ''' unchanged. It returns Nothing when the index is -1 or outside the array.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As ComboItem
        Get
            If pSelectedIndex > -1 And pSelectedIndex < Items.Length Then
                Return New ComboItem(Items(pSelectedIndex), True)
            End If
            Return Nothing
        End Get
    End Property
    Public Property SelectedIndex() As Integer
        Get
            Return pSelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to the range -1 to Items.Length - 1. With 3 items, 7 becomes 2;
            ' with an empty list, every value becomes -1. The setter stores the value without
            ' redrawing.
            If value < -1 Then value = -1
            If value > Items.Length - 1 Then value = Items.Length - 1
            If value = pSelectedIndex Then Exit Property
            pSelectedIndex = value
        End Set
    End Property

    Protected pState As eComboState = eComboState.Normal
    Protected pExpandedBounds As Rectangle                  'Bounds used when the list is expanded
    Protected pContractedBounds As Rectangle                'Bounds used when the list is collapsed
    Protected myEmptyText As String = ""
    Protected pDDBackColor As Color = Color.FromArgb(255, 255, 255, 255)
    Protected pSepBackColor As Color = Color.FromArgb(192, 192, 192)
    ''' <summary>
    ''' This initializer runs before New assigns Black to pTextColor, so it keeps the earlier value
    ''' rather than following that assignment.
    ''' </summary>
    Protected pSepTextColor As Color = pTextColor
    Protected pSelectedBackcolor As Color = Color.FromArgb(0, 0, 255)
    Protected pSelectedTextColor As Color = Color.White
    Protected pHoverIndex As Integer = -1
    ''' <summary>
    ''' Minimum row height in pixels; SetBounds raises it when the font is taller.
    ''' </summary>
    Protected pItemHeight As Integer = 16

    Protected pButtonWidget As clsImageRepository.eWidget = clsImageRepository.eWidget.ComboDropButton
    Protected pWidgetWidth As Integer = 16

    ''' <summary>
    ''' Sets up a drawn, focusable white box with black text, and "Select Item" as the prompt shown
    ''' while nothing is selected.
    ''' </summary>
    Public Sub New(ByRef iParent As uiObject)
        Me.MyParent = iParent
        pBorderMode = eStyle.Drawn
        pBorderStyle = e3DStyle.OutlineDown
        pFillMode = eStyle.Drawn
        pBackColor = Color.White
        pTextColor = Color.Black
        pCanGetFocus = True
        myEmptyText = "Select Item"
        Me.SetInheritedData()
    End Sub

    Public Sub AddItem(ByRef iItem As ComboItem)
        ' Grows the array by one slot: with 2 items the upper bound becomes 2, giving 3 slots, and
        ' the new copy goes into the last one.
        ReDim Preserve Items(Items.Length)
        Items(Items.Length - 1) = New ComboItem(iItem)
        ' Recomputes the expanded height for the new item count; the bitmaps are resized only on
        ' the next Expand or Contract.
        Me.SetBounds()
    End Sub
    Protected Sub Expand()
        ' An empty list never opens.
        If Me.Items.Length < 1 Then Exit Sub

        Me.SetSpecialObject()

        ' Only the size changes, so the list grows from the same top-left corner.
        pBounds.Size = pExpandedBounds.Size
        pHoverIndex = -1
        ' pOverrideContainer makes onDraw push its own region and update while the list is open.
        pOverrideContainer = True
        pState = eComboState.Expanded
        Me.SetBitmaps()
        Me.onDraw()
    End Sub
    Protected Sub Contract()

        Me.UnSetSpecialObject()

        pBounds.Size = pContractedBounds.Size
        pOverrideContainer = False
        pHoverIndex = SelectedIndex
        pState = eComboState.Normal
        Me.SetBitmaps()
        Me.onDraw()
    End Sub


    ''' <summary>
    ''' Font measurement happens only once bmOutput exists, and pItemHeight only ever grows. The
    ''' expanded height is the collapsed height plus every row plus the border width: for example,
    ''' 20 + 3 × 16 + 2 = 70.
    ''' </summary>
    Protected Sub SetBounds()
        If bmOutput Is Nothing = False Then
            Using G As Graphics = Graphics.FromImage(bmOutput)
                Dim TextHeight As Integer = TextRenderer.MeasureText(G, "X", Me.pFont, pExpandedBounds.Size, TextFormatFlags.NoClipping).Height
                ' For example, text 18 pixels tall against a 16-pixel row gives rows of 20.
                If pItemHeight < TextHeight Then pItemHeight = TextHeight + 2
            End Using
        End If
        pExpandedBounds.Size = pContractedBounds.Size
        pExpandedBounds.Height += (pItemHeight * Items.Length) + GetBorderWidth()
    End Sub
    ''' <summary>
    ''' Zero-size bounds are skipped. Each buffer is disposed and rebuilt only when its size differs
    ''' from pBounds, and the buffers are 32-bit ARGB so the transparent clear in onDraw survives.
    ''' </summary>
    Protected Sub SetBitmaps()
        If pBounds.Width = 0 Or pBounds.Height = 0 Then Exit Sub

        If bmBuffer Is Nothing = False Then
            If pBounds.Size.Width <> bmBuffer.Size.Width Or pBounds.Size.Height <> bmBuffer.Size.Height Then
                bmBuffer.Dispose()
                bmBuffer = New Bitmap(pBounds.Width, pBounds.Height, Imaging.PixelFormat.Format32bppArgb)
            End If
        Else
            bmBuffer = New Bitmap(pBounds.Width, pBounds.Height, Imaging.PixelFormat.Format32bppArgb)
        End If
        If bmOutput Is Nothing = False Then
            If pBounds.Size.Width <> bmOutput.Size.Width Or pBounds.Size.Height <> bmOutput.Size.Height Then

                bmOutput.Dispose()
                bmOutput = New Bitmap(pBounds.Width, pBounds.Height, Imaging.PixelFormat.Format32bppArgb)
            End If
        Else
            bmOutput = New Bitmap(pBounds.Width, pBounds.Height, Imaging.PixelFormat.Format32bppArgb)
        End If
        Me.SetRegion()
    End Sub
    ''' <summary>
    ''' The main box keeps pBackColor, the hovered list row gets the selection colours, and other
    ''' list rows get pDDBackColor. An item image sits 1 pixel from the left, and the text rectangle
    ''' is shifted right past it.
    ''' </summary>
    Protected Sub DrawItem(ByRef g As Graphics, ByVal Index As Integer, ByVal rBounds As Rectangle, ByVal MainBox As Boolean)
        Dim ImageBounds As Rectangle
        Dim BackColor As Color = pBackColor
        Dim MyText As String
        Dim TextColor As Color = pTextColor
        If Index = pHoverIndex And Index > -1 And MainBox = False Then
            BackColor = pSelectedBackcolor
            TextColor = pSelectedTextColor
        ElseIf Index > -1 And MainBox = False Then
            BackColor = pDDBackColor
        End If
        Using B As New SolidBrush(BackColor)
            g.FillRectangle(B, rBounds)
        End Using
        MyText = ""
        If Index < 0 Then
            MyText = myEmptyText
        Else
            With Items(Index)
                MyText = .Text
                If .bmImage Is Nothing = False Then
                    ImageBounds.Size = .bmImage.Size
                    ImageBounds.X = rBounds.X + 1
                    ' The / operator gives a Double that is rounded into the Integer: for a
                    ' 20-pixel row and a 15-pixel image, 2.5 becomes 2.
                    ImageBounds.Y = rBounds.Y + ((rBounds.Height - ImageBounds.Height) / 2)
                    rBounds.Width -= ImageBounds.Width + 1
                    rBounds.X = ImageBounds.Right + 1
                End If
            End With
        End If
        Dim CheckWidth As Integer
        Dim TextStyle As New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap)
        TextStyle.LineAlignment = StringAlignment.Center
        ' In the main box, when the text is wider than the space left after the image, the image
        ' is dropped and the text gets its width back. The measuring box is twice the rectangle's
        ' size, so the measured width can exceed the space available.
        If Index > -1 AndAlso Me.Items(Index).bmImage Is Nothing = False Then
            If MainBox = True Then
                CheckWidth = g.MeasureString(MyText, pFont, New Size(rBounds.Size.Width * 2, rBounds.Size.Height * 2), TextStyle).Width
                If rBounds.Width < CheckWidth Then
                    rBounds.Width += ImageBounds.Width + 1
                    rBounds.X -= ImageBounds.Width + 1
                Else
                    g.DrawImageUnscaled(Items(Index).bmImage, ImageBounds.Location)
                End If
            Else
                g.DrawImageUnscaled(Items(Index).bmImage, ImageBounds.Location)
            End If
        End If
        Using B As New SolidBrush(TextColor)
            g.DrawString(MyText, pFont, B, rBounds, TextStyle)
        End Using
        ' TextStyle is not in a Using block, so it is disposed here.
        TextStyle.Dispose()
    End Sub
    ''' <summary>
    ''' Clears the buffer to transparent and paints the real back colour only over
    ''' pContractedBounds. pBackColor is set to Transparent around DrawSimpleObject and restored
    ''' afterwards, so the list area gets no back fill at that step.
    ''' </summary>
    Protected Overrides Sub onDraw()
        If bmBuffer Is Nothing Then Exit Sub

        Dim BorderWidth As Integer
        Dim TempColor As Color = pBackColor
        Using G As Graphics = Graphics.FromImage(bmBuffer)
            G.Clear(Color.Transparent)
            pBackColor = Color.Transparent
            Using B As New SolidBrush(TempColor)
                G.FillRectangle(B, pContractedBounds)
            End Using
        End Using

        Me.DrawSimpleObject()
        pBackColor = TempColor
        BorderWidth = GetBorderWidth()

        Using G As Graphics = Graphics.FromImage(bmBuffer)

            'Draw Dropdown Arrow
            Dim ButtonBounds As New Rectangle(0, 0, 0, 0)
            ' The button area is a square as tall as the inner box height, placed against the
            ' right border, with the widget image centred in it. For a height of 24 and a border
            ' of 2, the square is 20 wide at X = width − 22.
            If hImages.WidgetOK(pButtonWidget) Then
                ButtonBounds.Width = pContractedBounds.Height - (BorderWidth * 2)
                ButtonBounds.Height = pContractedBounds.Height - (BorderWidth * 2)
                ButtonBounds.X = pContractedBounds.Width - (ButtonBounds.Width + BorderWidth)
                ButtonBounds.Y = BorderWidth
                ButtonBounds.X += (ButtonBounds.Width - hImages.Widgets(pButtonWidget).Width) / 2
                ButtonBounds.Y += (ButtonBounds.Height - hImages.Widgets(Me.pButtonWidget).Height) / 2
            End If
            ' With no items, neither the main item nor the prompt is drawn.
            If Items.Length > 0 Then
                Dim ItemBounds As Rectangle
                ItemBounds = pContractedBounds
                ItemBounds.X += BorderWidth
                ItemBounds.Y += BorderWidth
                ItemBounds.Height -= BorderWidth * 2
                ItemBounds.Width -= BorderWidth * 2

                Me.DrawItem(G, pSelectedIndex, ItemBounds, True)
                ' List rows span the full current width minus the borders, starting at the bottom
                ' of the collapsed box.
                ItemBounds.Width = pBounds.Width - (BorderWidth * 2)
                ItemBounds.Height = pItemHeight
                ItemBounds.Y = pContractedBounds.Bottom

                If pState = eComboState.Expanded Then
                    ' A half-transparent line in the border colour separates the box from the
                    ' first row.
                    Using B As New Pen(Color.FromArgb(128, pBorderColor.R, pBorderColor.G, pBorderColor.B), 1)
                        G.DrawLine(B, ItemBounds.X, ItemBounds.Top - 1, ItemBounds.Right - 1, ItemBounds.Top - 1)
                    End Using
                    For I As Integer = 0 To Items.Length - 1
                        Me.DrawItem(G, I, ItemBounds, False)
                        ItemBounds.Y += ItemBounds.Height
                    Next
                End If
            End If
            ' The button is drawn last, so it sits on top of the main item's text.
            If hImages.WidgetOK(pButtonWidget) Then
                G.DrawImageUnscaled(hImages.Widgets(pButtonWidget), ButtonBounds.Location)
            End If

        End Using

        ' Only the open state updates its own region and repaints the whole area immediately.
        If pOverrideContainer Then
            Me.ModifyRegion(pBounds)
            Me.FastUpdate(New Rectangle(0, 0, pBounds.Width, pBounds.Height))
        End If
    End Sub

    Protected Overrides Sub onAnimate()
    End Sub
    Protected Overrides Sub onAnimateEnd()
    End Sub
    Protected Overrides Sub onGotFocus()
    End Sub
    Protected Overrides Sub onKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Protected Overrides Sub onKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
    End Sub
    Protected Overrides Sub onKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    ''' <summary>
    ''' Losing focus always closes the list.
    ''' </summary>
    Protected Overrides Sub onLostFocus()
        Me.Contract()
    End Sub
    Protected Overrides Sub onMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPoint As Point = e.Location
        ' Converts the pointer to control-local coordinates before hit-testing.
        MyPoint.Offset(-pBounds.X, -pBounds.Y)
        If pContractedBounds.Contains(MyPoint) And Me.pState = eComboState.Normal Then
            Me.Expand()
        ElseIf pContractedBounds.Contains(MyPoint) And Me.pState = eComboState.Expanded Then
            Me.Contract()
        ElseIf Me.pState = eComboState.Expanded Then
            ' This writes pSelectedIndex directly, bypassing the setter's clamp. A click below the
            ' last row stores -1, which clears the selection.
            pSelectedIndex = GetHoverIndex(MyPoint.Y)
            Me.Contract()
        End If
    End Sub
    Protected Overrides Sub onMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPoint As Point = e.Location
        Dim OldIndex As Integer
        MyPoint.Offset(-pBounds.X, -pBounds.Y)
        ' Redraws only when the hovered row actually changes.
        If Me.pState = eComboState.Expanded AndAlso pExpandedBounds.Contains(MyPoint) Then
            OldIndex = pHoverIndex
            pHoverIndex = GetHoverIndex(MyPoint.Y)
            If pHoverIndex <> OldIndex Then
                Me.onDraw()
            End If
        End If
    End Sub
    Protected Function GetHoverIndex(ByVal Y As Integer) As Integer
        Y -= pContractedBounds.Height
        For I As Integer = 0 To Items.Length - 1
            If Y >= (I * pItemHeight) And Y < pItemHeight * (I + 1) Then
                Return I
            End If
        Next
        Return -1
    End Function

    Protected Overrides Sub onMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overrides Sub onMove()
    End Sub
    Protected Overrides Sub onMoveEnd()
    End Sub
    Protected Overrides Sub onMoveStart()
    End Sub

    Protected Overrides Sub onSize()
        ' While the list is open, pBounds holds the expanded size, so size events adjust the
        ' collapsed bounds only in the Normal state.
        If pState = eComboState.Normal Then
            pContractedBounds.Size = pBounds.Size
            Me.SetBounds()
        End If
    End Sub
    Protected Overrides Sub onSizeEnd()
        If pState = eComboState.Normal Then
            pContractedBounds.Size = pBounds.Size
            Me.SetBounds()
        End If
    End Sub
    Protected Overrides Sub onSizeStart()
    End Sub

End Class
