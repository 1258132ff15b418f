''' <summary>
''' The program's database, kept by the data classes as hData. None of its members is used yet.
''' </summary>
Public Class clsDataX
End Class
