Module OS

    ''' <summary>
    ''' Ends the path with the directory separator, so a file name can be appended directly.
    ''' </summary>
    Public Function AddSlash(ByVal Path As String) As String
        If Path.EndsWith(IO.Path.DirectorySeparatorChar) Then Return Path
        Return Path & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Advice appended to error messages: on Windows Vista or later, file access is often refused
    ''' without administrator rights. Elsewhere it is empty.
    ''' </summary>
    Public Function VistaUACErrorText() As String
        With Environment.OSVersion
            If .Platform = PlatformID.Win32NT And .Version.Major >= 6 Then
                Return vbCrLf & vbCrLf & "On Windows Vista or later, try running the program with administrator rights (right-click it and choose 'Run as administrator')."
            End If
        End With
        Return ""
    End Function

End Module
