Public Class clsSummonedEntity
    Public hData As clsDataX
    Public UID As String = ""
    Public DisplayName As String = ""

    Public Sub New(ByRef iData As clsDataX, ByVal Reader As System.IO.BinaryReader)
        hData = iData
        UID = Reader.ReadString
        DisplayName = Reader.ReadString
    End Sub

    ''' <summary>
    ''' Writes the fields in the order that New reads them.
    ''' </summary>
    Public Sub StoreTo(ByVal Writer As System.IO.BinaryWriter)
        Writer.Write(UID)
        Writer.Write(DisplayName)
    End Sub
End Class
