' Stand-in for Windows Script Host's shortcut library (IWshRuntimeLibrary), a Windows COM library
' that can't be had here. Save writes the shortcut's fields as plain text lines to its path.
Namespace IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New IWshShortcut With {.sPathLink = PathLink}
        End Function
    End Class

    Public Class IWshShortcut
        Friend sPathLink As String
        Public TargetPath As String
        Public WindowStyle As Integer
        Public Description As String
        Public IconLocation As String

        Public Sub Save()
            System.IO.File.WriteAllLines(sPathLink, New String() {"TargetPath=" & TargetPath, "WindowStyle=" & WindowStyle, _
                                                                  "Description=" & Description, "IconLocation=" & IconLocation})
        End Sub
    End Class

End Namespace
