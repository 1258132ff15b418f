''' <summary>
''' Holds roaming settings next to a shared data reference. The constructor sets RoamingMode,
''' UserRequestedRoaming and Silent to True, replacing the False defaults of the last two. RoamingOK
''' always returns True and RegistryCheck always returns False, so no field feeds either result.
''' </summary>
Public Class clsRoaming

    Public hData As clsDataX

    ''' <summary>
    ''' RoamingCommandSilent begins with the full RoamingCommand text, so a test on that prefix
    ''' alone matches both.
    ''' </summary>
    Public Const RoamingCommand As String = "-roaming"
    Public Const RoamingCommandSilent As String = "-roamingsilent"
    Public UserRequestedRoaming As Boolean = False
    Public Silent As Boolean = False

    Public RoamingMode As Boolean = True
    Public ReadOnly Property RoamingOK As Boolean
        Get
            Return True
        End Get
    End Property

    Public Structure RoamingFileVersion
        Public FileVersion As Single
        Public ExpectedAppVersion As Single
        Public Exists As Boolean
        Public Sub New(ByVal nFileVersion As Single, ByVal nExpectedAppVersion As Single, ByVal bExists As Boolean)
            FileVersion = nFileVersion
            ExpectedAppVersion = nExpectedAppVersion
            Exists = bExists
        End Sub
        ''' <summary>
        ''' Sets both versions to one number and marks the file as absent, so New(1.5) gives
        ''' FileVersion 1.5, ExpectedAppVersion 1.5 and Exists False.
        ''' </summary>
        Public Sub New(ByVal nValue As Single)
            FileVersion = nValue
            ExpectedAppVersion = nValue
            Exists = False
        End Sub
    End Structure

    Public Sub New(ByRef iData As clsDataX)
        hData = iData
        RoamingMode = True
        UserRequestedRoaming = True
        Silent = True
    End Sub

    Public Function RegistryCheck() As Boolean
        Return False
    End Function

End Class
