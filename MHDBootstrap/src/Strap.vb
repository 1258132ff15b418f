''' <summary>
''' Applies a pending MHD.mhz update package from the application folder and then launches Hero
''' Designer.exe. The update step runs inside a Try block. Any exception there sets ErrFlag, which
''' makes the launch pass "-recovery" instead of the user's arguments.
''' </summary>
Module Strap
    Public Sub Main()

        '\Hero Designer.exe
        '\MHD.mhz
        '\MHD.MVN

        ' Begin
        '  Apply MHD.mhz if present
        '  Launch Hero Designer.

        Dim uTag As String
        Dim uDate As Date
        Dim ErrFlag As Boolean
        Dim Zlib As New Zlib
        uDate = New Date(1, 1, 1)
        uTag = ""
        ErrFlag = False

        Try
            If IO.File.Exists(AddSlash(Application.StartupPath) & "MHD.mhz") Then
                If Zlib.CheckTag(AddSlash(Application.StartupPath) & "MHD.mhz") Then
                    ' MHD.mhz is deleted only when UnPack returns above zero and the executable
                    ' exists; otherwise it stays in place for the next run.
                    If Zlib.UnPack(Application.StartupPath, AddSlash(Application.StartupPath) & "MHD.mhz", uDate, uTag) > 0 Then
                        If IO.File.Exists(AddSlash(Application.StartupPath) & "Hero Designer.exe") Then
                            Zlib.TagPack(AddSlash(Application.StartupPath) & "MHD.mhz", -1)
                            IO.File.Delete(AddSlash(Application.StartupPath) & "MHD.mhz")
                            MsgBox("Update Applied!", MsgBoxStyle.Information, "Success!")
                        Else
                            ' End stops the process here, so the launch step below never runs.
                            MsgBox("Dorvatra' Hero Designer main executable wasn't found! Something must have gone wrong." & OS.VistaUACErrorText, MsgBoxStyle.Critical, "Uh-Oh")
                            End
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Update sequence failed and threw an exception: " & ex.Message & OS.VistaUACErrorText & vbCrLf & vbCrLf & "If a file has been corrupted you may need to re-install the application.", MsgBoxStyle.Critical, "Argh!")
            ErrFlag = True
        End Try

        Dim CMD As String = Command()
        ' A leading space is added only to a non-empty argument string, so "a.hdc" becomes "
        ' a.hdc" while an empty command stays "".
        If CMD <> "" Then
            CMD = " " + CMD
        End If
        If IO.File.Exists(AddSlash(Application.StartupPath) & "Hero Designer.exe") Then
            ' After a failed update, the user's arguments are dropped.
            If ErrFlag Then
                System.Diagnostics.Process.Start(AddSlash(Application.StartupPath) & "Hero Designer.exe", "-recovery")
            Else
                System.Diagnostics.Process.Start(AddSlash(Application.StartupPath) & "Hero Designer.exe", CMD)
            End If
        Else
            MsgBox("Dorvatra' Hero Designer main executable wasn't found!" & OS.VistaUACErrorText, MsgBoxStyle.Critical, "Uh-Oh")
        End If
        End

    End Sub
End Module
