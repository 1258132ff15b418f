''' <summary>
''' Checks that clsI12 stores its Entities with StoreEntities and loads them back with LoadEntities
''' in the same order, with the loaded entities keeping the clsDataX passed to the loading instance,
''' and that an empty array comes back empty.
''' </summary>
Public Class EntityTests
    ''' <summary>
    ''' Builds an entity through its reading constructor, writing UID and DisplayName in the order
    ''' New reads them.
    ''' </summary>
    Private Function Entity(ByVal Data As clsDataX, ByVal UID As String, ByVal DisplayName As String) As clsSummonedEntity
        Dim Stream As New MemoryStream
        Dim Writer As New BinaryWriter(Stream)
        Writer.Write(UID)
        Writer.Write(DisplayName)
        Stream.Position = 0
        Return New clsSummonedEntity(Data, New BinaryReader(Stream))
    End Function

    Private Function StoreAndLoad(ByVal Data As clsDataX, ByVal Entities() As clsSummonedEntity) As clsSummonedEntity()
        Dim Source As New clsI12(Data)
        Source.Entities = Entities
        Dim Stream As New MemoryStream
        Source.StoreEntities(New BinaryWriter(Stream))
        ' The stream must be rewound before the just-written data can be read.
        Stream.Position = 0
        Dim Loaded As New clsI12(Data)
        Loaded.LoadEntities(New BinaryReader(Stream))
        Return Loaded.Entities
    End Function

    <Fact>
    Public Sub StoredEntitiesLoadInOrder()
        Dim Data As New clsDataX
        Dim Loaded() As clsSummonedEntity = StoreAndLoad(Data, {Entity(Data, "Pet_Wolf", "Grey Wolf"), Entity(Data, "Pet_Golem", "Stone Golem")})
        Assert.Equal({"Pet_Wolf", "Pet_Golem"}, Array.ConvertAll(Loaded, Function(E) E.UID))
        Assert.Equal({"Grey Wolf", "Stone Golem"}, Array.ConvertAll(Loaded, Function(E) E.DisplayName))
        Assert.Same(Data, Loaded(1).hData)
    End Sub

    <Fact>
    Public Sub StoredEmptyTableLoadsAsNone()
        Assert.Empty(StoreAndLoad(New clsDataX, {}))
    End Sub
End Class
