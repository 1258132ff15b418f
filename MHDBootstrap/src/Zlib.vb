''' <summary>
''' The update pack MHD.mhz, all written with BinaryWriter: the string "MHDZ", an Int32 tag (-1 once
''' the pack has been applied), an Int64 date (Date.ToBinary), the tag text and an Int32 file count,
''' then per file its relative path ("/" between folders), its length, its packed length and the
''' raw deflate bytes.
''' </summary>
Public Class Zlib
    ' BinaryWriter writes "MHDZ" as one length byte and the four characters; the tag follows.
    Protected Const Header As String = ChrW(4) & "MHDZ"

    Protected Function IsPack(ByVal Reader As IO.BinaryReader) As Boolean
        Return Text.Encoding.ASCII.GetString(Reader.ReadBytes(Header.Length)) = Header
    End Function

    Public Function CheckTag(ByVal File As String) As Boolean
        Using Reader As New IO.BinaryReader(IO.File.OpenRead(File))
            Return IsPack(Reader) AndAlso Reader.BaseStream.Length >= Header.Length + 4 AndAlso Reader.ReadInt32 <> -1
        End Using
    End Function

    ''' <summary>
    ''' Writes every file of the pack under Folder and returns how many it wrote. A file that is no
    ''' pack gives 0; corrupt data throws.
    ''' </summary>
    Public Function UnPack(ByVal Folder As String, ByVal File As String, ByRef uDate As Date, ByRef uTag As String) As Integer
        Using Reader As New IO.BinaryReader(IO.File.OpenRead(File))
            If Not IsPack(Reader) Then Return 0
            Reader.ReadInt32()
            uDate = Date.FromBinary(Reader.ReadInt64)
            uTag = Reader.ReadString
            Dim Count As Integer = Reader.ReadInt32
            For I As Integer = 1 To Count
                Dim Target As String = IO.Path.Combine(Folder, Reader.ReadString.Replace("/"c, IO.Path.DirectorySeparatorChar))
                Dim Length As Integer = Reader.ReadInt32
                Using Packed As New IO.MemoryStream(Reader.ReadBytes(Reader.ReadInt32)), Inflater As New IO.Compression.DeflateStream(Packed, IO.Compression.CompressionMode.Decompress), Data As New IO.MemoryStream
                    Inflater.CopyTo(Data)
                    If Data.Length <> Length Then Throw New IO.InvalidDataException("The update pack is damaged: " & Target & " has the wrong length.")
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Target))
                    IO.File.WriteAllBytes(Target, Data.ToArray)
                End Using
            Next
            Return Count
        End Using
    End Function

    ''' <summary>
    ''' Writes Tag over the pack's tag in place.
    ''' </summary>
    Public Sub TagPack(ByVal File As String, ByVal Tag As Integer)
        Using Writer As New IO.BinaryWriter(IO.File.Open(File, IO.FileMode.Open))
            Writer.Seek(Header.Length, IO.SeekOrigin.Begin)
            Writer.Write(Tag)
        End Using
    End Sub
End Class
