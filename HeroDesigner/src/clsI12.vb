''' <summary>
''' Holds the summoned entities that share one data reference, and writes and reads them through a
''' binary stream. The stream stores the last index rather than the count, and StoreEntities and
''' LoadEntities both keep that rule.
''' </summary>
Public Class clsI12
    Public hData As clsDataX
    Public AttribMods As Modifiers
    Public Entities() As clsSummonedEntity = {}

    Public Sub New(ByRef iData As clsDataX)
        hData = iData
    End Sub

    Sub LoadEntities(ByVal Reader As System.IO.BinaryReader)
        ' The value read is the upper bound, not the count, so a stored 2 gives three entities and
        ' a stored -1 gives an empty array.
        ReDim Entities(Reader.ReadInt32)
        For I As Integer = 0 To Entities.Length - 1
            Entities(I) = New clsSummonedEntity(hData, Reader)
        Next
    End Sub

    Sub StoreEntities(ByVal Writer As System.IO.BinaryWriter)
        ' Writes the last index to match LoadEntities, so an empty array writes -1.
        Writer.Write(Entities.Length - 1)
        For I As Integer = 0 To Entities.Length - 1
            Entities(I).StoreTo(Writer)
        Next
    End Sub

End Class
