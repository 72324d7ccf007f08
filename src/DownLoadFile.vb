Imports System.Management
Imports System.IO
Imports System.Resources
Imports System.Data
Imports TDownLoad
Imports ICSharpCode


Public Class DownLoadFile


    ''' <summary>
    ''' Shared remoting proxy. The first instance constructed sets it, and later instances reuse it
    ''' whatever IP and port they pass, so all instances and the shared members talk to one server.
    ''' </summary>
    Private Shared objTransDownLoad As TDownLoad.TransDownLoad = Nothing

    Public Declare Function PGetMachineCode Lib "TSSetup.dll" (ByVal iCode As Integer, ByVal iCase As Integer) As Integer

    Public Sub New(ByVal sIP As String, ByVal sPort As String)
        ' Activator.GetObject only builds a proxy for the TCP URL without contacting the server,
        ' so a wrong address shows up on the first remote call, such as PChkConnect.
        If objTransDownLoad Is Nothing Then
            objTransDownLoad = DirectCast(Activator.GetObject(GetType(TDownLoad.TransDownLoad), "tcp://" & sIP & ":" & sPort & "/TSDAL_TransDownLoad"), TDownLoad.TransDownLoad)
        End If
    End Sub

    Public Function PChkConnect() As Boolean
        Return objTransDownLoad.PChkConnect()
    End Function

    ''' <summary>
    ''' Returns 1 when the file was written or the server sent Nothing. Returns -1 when the byte
    ''' count differs from iFileSize or any exception occurs.
    ''' </summary>
    Public Function PRecStreamAndZipFile(ByVal iFunctionID As Integer, ByVal sFilePath As String, ByVal sFileName As String, Optional ByVal bUpdate As Boolean = False) As Integer
        Dim iFileSize As Integer
        Dim iReturn As Integer = 1
        Try
            Dim byteReadBuff() As Byte
            byteReadBuff = objTransDownLoad.PReadStreamFile(sFileName, iFileSize)
            ' A Nothing buffer leaves iReturn at 1 and writes no file.
            If byteReadBuff Is Nothing Then
                Exit Try
            End If
            ' iFileSize is compared as it stands after the server call, so a buffer whose length
            ' differs from it is rejected before anything is written.
            If byteReadBuff.Length <> iFileSize Then
                iReturn = -1
                Exit Try
            End If
            Dim oMemoryStream As New MemoryStream(byteReadBuff)
            ' The received bytes are treated as BZip2 data and decompressed to disk.
            PUnBZip2SharpZipFile(sFilePath, oMemoryStream, sFileName, bUpdate)
        Catch ex As Exception
            ' Errors are shown to the user and turned into -1 rather than rethrown.
            MessageBox.Show(ex.ToString)
            iReturn = -1
        End Try
        Return iReturn

    End Function

    Public Function PGetUpdateFiles(ByVal iFuncID As Integer) As String()
        Return objTransDownLoad.PUpGradeBag(iFuncID)
    End Function

    Private Sub PUnZipSharpZipFile(ByVal sFilePath As String)
        Dim sfilename As String = sFilePath & "\Mysetup.zip"
        Dim s As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(File.OpenRead(sfilename))
        Dim theEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = s.GetNextEntry()
        ' The trailing separator keeps the prefix check exact: base "C:\App\" rejects an entry
        ' resolving to "C:\App2\x", which a bare "C:\App" prefix would accept.
        Dim sBasePath As String = Path.GetFullPath(sFilePath & "\")

        Do While Not IsNothing(theEntry)

            Dim size As Integer = 4096
            ' data(size) declares indices 0 to 4096, so each read asks for up to 4097 bytes.
            Dim data(size) As Byte
            Dim sEntryPath As String = Path.GetFullPath(sFilePath & "\" & theEntry.Name)
            ' An entry resolving outside the folder stops the whole extraction, and entries
            ' already written stay on disk.
            If Not sEntryPath.StartsWith(sBasePath, StringComparison.OrdinalIgnoreCase) Then
                s.Close()
                Throw New IOException("Entry is outside the target folder: " & theEntry.Name)
            End If
            Dim streamWriter As System.IO.FileStream = File.Create(sEntryPath)

            Do While True

                size = s.Read(data, 0, data.Length)
                If size > 0 Then
                    streamWriter.Write(data, 0, size)
                Else
                    Exit Do
                End If
            Loop
            streamWriter.Close()
            theEntry = s.GetNextEntry
        Loop
        s.Close()
    End Sub

    Private Sub PUnZipSharpZipFile(ByVal sFilePath As String, ByVal oZipStream As Stream, ByVal sFileName As String)
        '解壓縮
        Dim oZipInputStream As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(oZipStream)
        Dim theEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = oZipInputStream.GetNextEntry()

        Do While Not IsNothing(theEntry)

            Dim size As Integer = 4096
            Dim data(size) As Byte
            ' Every entry is written to the same sFilePath\sFileName, and File.Create truncates it
            ' each time, so the file ends holding the last entry's bytes.
            Dim streamWriter As System.IO.FileStream = File.Create(sFilePath & "\" & sFileName)

            Do While True

                size = oZipInputStream.Read(data, 0, data.Length)
                If size > 0 Then
                    streamWriter.Write(data, 0, size)
                Else
                    Exit Do
                End If
            Loop
            streamWriter.Close()
            theEntry = oZipInputStream.GetNextEntry
        Loop
        oZipInputStream.Close()
    End Sub
    Private Sub PUnBZip2SharpZipFile(ByVal sFilePath As String, ByVal oZipStream As Stream, ByVal sFileName As String, Optional ByVal bUpdate As Boolean = False)
        ' Example: "C:\App", "bin\a.dll", bUpdate True gives "C:\App\Upgrade\bin\a.dll". The next
        ' line cuts at the last backslash to "C:\App\Upgrade\bin", which is created if missing.
        Dim sUnZipPath As String = sFilePath & IIf(bUpdate, "\Upgrade\", "\") & sFileName
        sFilePath = sUnZipPath.Substring(0, sUnZipPath.LastIndexOf("\"))
        If Not System.IO.Directory.Exists(sFilePath) Then
            System.IO.Directory.CreateDirectory(sFilePath)
        End If
        Using oStream As FileStream = System.IO.File.Create(sUnZipPath)
            ' The True argument makes Decompress close both the input stream and the output file.
            ICSharpCode.SharpZipLib.BZip2.BZip2.Decompress(oZipStream, oStream, True)
            oStream.Close()
        End Using

    End Sub

    Public Shared Function PGetMacCode(ByVal iFuncID As Integer) As Integer
        Dim iReturn As Integer
        Dim iMod As Integer = 100000000
        Dim iCheck As Integer = 1

        If Setup.bChkMacID = True Then iFuncID = 80013

        Try
            Const speed = "Win32_NetworkAdapterConfiguration"

            Dim query As New ManagementObjectSearcher("SELECT * FROM " & speed)

            Dim sMac As String = ""

            ' Takes the first adapter with a nonempty MAC address that is IP-enabled.
            For Each info As ManagementObject In query.Get
                If Not IsDBNull(info("MACAddress")) Then
                    If CType(info("MACAddress"), String) <> "" Then
                        If CType(info("IPEnabled"), Boolean) = True Then
                            sMac = info("MACAddress").ToString
                            Exit For
                        End If
                    End If
                End If
            Next
            sMac = sMac.Replace(":", "")
            ' Example: "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E", and its right 8 digits
            ' "2B3C4D5E" give 725372254. The Mod on the next line reduces that to 25372254.
            iReturn = Math.Abs(Val("&H" & Microsoft.VisualBasic.Right(sMac, 8))) 'if message more than 8, only the right limit to 8 will be calculated
            iReturn = iReturn Mod iMod
        Catch ex As Exception
            ' Any failure in the WMI query or parsing returns this fixed value instead.
            iReturn = &HE837B5
        End Try

        If iFuncID = 80013 Then
            iCheck = 2
        End If

        Return iReturn
    End Function

    ''' <summary>
    ''' Uses the shared proxy, so a DownLoadFile must have been constructed first, or
    ''' objTransDownLoad is still Nothing.
    ''' </summary>
    Public Shared Function PChkMacID() As DataSet
        Dim iReturn As Boolean = bOnlineTry
        Return objTransDownLoad.PChkMacCode
    End Function

    Public Shared bOnlineTry As Boolean = False

End Class
