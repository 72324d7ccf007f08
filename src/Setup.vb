''' <summary>
''' Start of iSetup: sets DownLoadStatus's fields from the command line and runs it.
''' iSetup.exe [FunctionID] [EnID] [Version] [UserCode] [Update] [file ...]
''' </summary>
Public Class Setup
    Public Shared bChkMacID As Boolean = False

    Public Shared Sub Main(ByVal args() As String)
        Dim frmDownLoad As New DownLoadStatus
        frmDownLoad.sFilePath = Application.StartupPath
        If args.Length > 0 Then frmDownLoad.iFunctionID = CInt(args(0))
        If args.Length > 1 Then frmDownLoad.iEnID = CInt(args(1))
        If args.Length > 2 Then frmDownLoad.sVersion = args(2)
        If args.Length > 3 Then frmDownLoad.iUserCode = CInt(args(3))
        If args.Length > 4 Then frmDownLoad.bUpdate = (args(4) = "1")
        If args.Length > 5 Then
            frmDownLoad.bUpdateFile = True
            frmDownLoad.sUpdateFiles = args.Skip(5).ToArray()
        End If
        Application.Run(frmDownLoad)
    End Sub
End Class
