''' <summary>
''' Per-side padding; SetSize subtracts Left and Right from the parent's width under scale X, Top
''' and Bottom from its height under Y.
''' </summary>
Public Class clsSizes
    Public Structure PaddingBox
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public Sub New(ByVal iLeft As Integer, ByVal iTop As Integer, ByVal iRight As Integer, ByVal iBottom As Integer)
            Left = iLeft
            Top = iTop
            Right = iRight
            Bottom = iBottom
        End Sub
    End Structure
End Class
