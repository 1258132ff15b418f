''' <summary>
''' Widget images for the drawn controls. No art ships, so ComboDropButton is a blank placeholder
''' bitmap.
''' </summary>
Public Class clsImageRepository
    Public Enum eWidget As Integer
        ComboDropButton
    End Enum

    Protected pWidgets() As Bitmap = {New Bitmap(12, 12)}
    Public ReadOnly Property Widgets(ByVal Widget As eWidget) As Bitmap
        Get
            Return pWidgets(Widget)
        End Get
    End Property
    Public Function WidgetOK(ByVal Widget As eWidget) As Boolean
        Return pWidgets(Widget) IsNot Nothing
    End Function
End Class
