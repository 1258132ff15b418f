''' <summary>
''' Writes packs in the MHD.mhz layout into a temporary folder and runs Zlib on them. A good pack
''' unpacks its files, date and tag, then is tagged -1 so that CheckTag refuses it. A plain text
''' file gives 0, and a pack holding non-deflate data throws.
''' </summary>
Public Class ZlibTests
    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    ''' <summary>
    ''' Writes a pack in the MHD.mhz layout; Corrupt puts bytes that are no deflate data in place of
    ''' the packed files.
    ''' </summary>
    Private Function WritePack(ByVal Files As Dictionary(Of String, String), Optional ByVal Corrupt As Boolean = False) As String
        Directory.CreateDirectory(Folder)
        Dim Pack As String = Path.Combine(Folder, "MHD.mhz")
        Using Writer As New BinaryWriter(File.Create(Pack))
            ' BinaryWriter writes a length byte before the text, giving the five bytes Zlib's
            ' Header compares.
            Writer.Write("MHDZ")
            ' Tag 0, not -1, so CheckTag treats the pack as not yet applied.
            Writer.Write(0)
            Writer.Write(New Date(2026, 12, 1).ToBinary())
            Writer.Write("December update")
            Writer.Write(Files.Count)
            For Each Item In Files
                Dim Data() As Byte = Text.Encoding.UTF8.GetBytes(Item.Value)
                Dim Packed As New MemoryStream
                ' Disposing the DeflateStream flushes the last block; ToArray still works on the
                ' closed MemoryStream.
                Using Deflater As New Compression.DeflateStream(Packed, Compression.CompressionMode.Compress)
                    Deflater.Write(Data, 0, Data.Length)
                End Using
                Dim PackedBytes() As Byte = If(Corrupt, {255, 255, 255, 255}, Packed.ToArray())
                Writer.Write(Item.Key)
                ' The inflated length; UnPack throws when the data inflates to another size.
                Writer.Write(Data.Length)
                Writer.Write(PackedBytes.Length)
                Writer.Write(PackedBytes)
            Next
        End Using
        Return Pack
    End Function

    <Fact>
    Public Sub PackIsUnpackedThenTaggedAsApplied()
        ' The path Data/I12.mhd uses "/", so UnPack has to create the Data subfolder.
        Dim Pack As String = WritePack(New Dictionary(Of String, String) From {{"readme.txt", "new readme"}, {"Data/I12.mhd", "entities"}})
        Dim Zlib As New Zlib
        Dim uDate As Date
        Dim uTag As String = ""
        Assert.True(Zlib.CheckTag(Pack))
        Assert.Equal(2, Zlib.UnPack(Folder, Pack, uDate, uTag))
        Assert.Equal("new readme", File.ReadAllText(Path.Combine(Folder, "readme.txt")))
        Assert.Equal("entities", File.ReadAllText(Path.Combine(Folder, "Data", "I12.mhd")))
        Assert.Equal(New Date(2026, 12, 1), uDate)
        Assert.Equal("December update", uTag)
        Zlib.TagPack(Pack, -1)
        Assert.False(Zlib.CheckTag(Pack))
    End Sub

    <Fact>
    Public Sub FileThatIsNoPackIsRefusedAndCorruptDataThrows()
        Dim Zlib As New Zlib
        Directory.CreateDirectory(Folder)
        Dim Other As String = Path.Combine(Folder, "other.txt")
        File.WriteAllText(Other, "not a pack at all")
        Assert.False(Zlib.CheckTag(Other))
        Assert.Equal(0, Zlib.UnPack(Folder, Other, Nothing, ""))

        Dim Pack As String = WritePack(New Dictionary(Of String, String) From {{"readme.txt", "new readme"}}, True)
        Assert.True(Zlib.CheckTag(Pack))
        Assert.ThrowsAny(Of Exception)(Function() Zlib.UnPack(Folder, Pack, Nothing, ""))
    End Sub
End Class
