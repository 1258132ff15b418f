''' <summary>
''' Starts the designer. If I12.mhd sits beside the executable, its reader is handed to
''' I12.LoadEntities. A window is then sized to the entity count and given a grab bar and a combo
''' box that lists each entity's DisplayName in array order. That window's Form is run.
''' </summary>
Module MainModule
    Public Sub Main()
        Dim Data As New clsDataX
        Dim I12 As New clsI12(Data)
        Dim EntityFile As String = IO.Path.Combine(Application.StartupPath, "I12.mhd")
        If IO.File.Exists(EntityFile) Then
            Using Reader As New IO.BinaryReader(IO.File.OpenRead(EntityFile))
                I12.LoadEntities(Reader)
            End Using
        End If
        Dim Roaming As New clsRoaming(Data)

        ' Tall enough for the grab bar, the closed box and every row of the open list.
        Dim Window As New uiWindow(260, 70 + 20 * I12.Entities.Length)
        Dim GrabBar As New uiGrabBar(Window, False, 2, 22)
        GrabBar.Text = "Hero Designer"
        Dim Combo As New uiComboBox(Window)
        With Combo
            .SetLocation(uiObject.eAlign.Top_Left, uiObject.eUnitType.Pixels, New PointF(10, 34))
            .SetSize(240, 22, New clsSizes.PaddingBox(0, 0, 0, 0), uiObject.eUnitType.Pixels, uiObject.eScaleMode.None)
            For Each Entity As clsSummonedEntity In I12.Entities
                .AddItem(New uiComboBox.ComboItem(Entity.DisplayName))
            Next
        End With
        ' Application.Run returns only when the Form closes, so this is the program's last step.
        Application.Run(Window.Form)
    End Sub
End Module
