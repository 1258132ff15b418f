''' <summary>
''' Drives uiComboBox and uiGrabBar through a real uiWindow by invoking the Form's protected mouse
''' methods, which raise the events the window routes. Each test then checks the combo's height, its
''' output pixels and its selection, or the window's position, opacity and blur flag.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' Raises the Form's mouse event as Windows Forms would, with client coordinates.
    ''' </summary>
    Private Sub Raise(ByVal Window As uiWindow, ByVal EventName As String, ByVal X As Integer, ByVal Y As Integer)
        ' Control's protected On methods raise the public events, so the handlers added in
        ' uiWindow.New run.
        GetType(Control).GetMethod("On" & EventName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Window.Form, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub
    Private Sub Click(ByVal Window As uiWindow, ByVal X As Integer, ByVal Y As Integer)
        Raise(Window, "MouseDown", X, Y)
        Raise(Window, "MouseUp", X, Y)
    End Sub

    ''' <summary>
    ''' A 100 by 20 combo box at (10, 30) in a 200 by 200 window.
    ''' </summary>
    Private Function MakeCombo(ByVal Window As uiWindow, ByVal ParamArray Texts() As String) As uiComboBox
        Dim Combo As New uiComboBox(Window)
        Combo.SetLocation(uiObject.eAlign.Top_Left, uiObject.eUnitType.Pixels, New PointF(10, 30))
        Combo.SetSize(100, 20, New clsSizes.PaddingBox(0, 0, 0, 0), uiObject.eUnitType.Pixels, uiObject.eScaleMode.None)
        For Each Item As String In Texts
            Combo.AddItem(New uiComboBox.ComboItem(Item))
        Next
        Return Combo
    End Function

    <Fact>
    Public Sub PickingARowSelectsItAndClosesTheList()
        Dim Window As New uiWindow(200, 200)
        Dim Combo As uiComboBox = MakeCombo(Window, "Alpha", "Beta", "Gamma")
        Click(Window, 20, 40)
        ' Open: the box grew by three rows and the border.
        Dim Row As Integer = (Combo.pBounds.Height - 22) \ 3
        Assert.True(Row > 0)
        ' The list starts under the closed 20 pixel box at y 30, so 50 + Row + Row \ 2 lands
        ' halfway down the second row, Beta.
        Dim BetaY As Integer = 50 + Row + Row \ 2
        Raise(Window, "MouseMove", 20, BetaY)
        ' BetaY - 30 turns window y into combo y; x 90 lies inside the 100 pixel box, where the
        ' hovered row is expected blue.
        Assert.Equal(Color.Blue.ToArgb(), Combo.bmOutput.GetPixel(90, BetaY - 30).ToArgb())
        Click(Window, 20, BetaY)
        Assert.Equal("Beta", Combo.SelectedItem.Text)
        Assert.Equal(20, Combo.pBounds.Height)
    End Sub

    <Fact>
    Public Sub ListClosesUnchangedOnAClickOnTheBoxOrElsewhere()
        Dim Window As New uiWindow(200, 200)
        Dim Combo As uiComboBox = MakeCombo(Window, "Alpha", "Beta")
        ' The list is opened, then clicked on the box itself or on an empty spot; both close it
        ' and leave SelectedIndex at -1.
        For Each Target As Point In {New Point(20, 40), New Point(150, 180)}
            Click(Window, 20, 40)
            Assert.True(Combo.pBounds.Height > 20)
            Click(Window, Target.X, Target.Y)
            Assert.Equal(20, Combo.pBounds.Height)
            Assert.Equal(-1, Combo.SelectedIndex)
        Next
        Dim Empty As uiComboBox = MakeCombo(New uiWindow(200, 200))
        ' A combo with no items still ends at its closed height.
        Click(Empty.MyParent, 20, 40)
        Assert.Equal(20, Empty.pBounds.Height)
    End Sub

    <Fact>
    Public Sub DraggingTheGrabBarMovesTheWindow()
        Dim Window As New uiWindow(200, 100)
        Dim Bar As New uiGrabBar(Window, False, 2, 20)
        Bar.MoveOpacityModifier = 0.5
        Bar.DisableBlur = True
        Window.Blur = True
        Window.Form.Location = New Point(100, 100)
        ' The press at (10, 5) falls inside the 20 pixel bar and starts a move.
        Raise(Window, "MouseDown", 10, 5)
        Assert.Equal(0.5, Window.Opacity)
        Assert.False(Window.Blur)
        Raise(Window, "MouseMove", 60, 45)
        ' The pointer moved by (50, 40), so the window goes from (100, 100) to (150, 140).
        Assert.Equal(New Point(150, 140), Window.Form.Location)
        Raise(Window, "MouseUp", 60, 45)
        Assert.Equal(1, Window.Opacity)
        Assert.True(Window.Blur)
    End Sub
End Class
