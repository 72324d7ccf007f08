Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports ICSharpCode.SharpZipLib.BZip2

''' <summary>
''' Starts the download server's stand-in, TDownLoad.exe, on a folder of several files, one in a
''' subfolder. DownLoadFile keeps its first connection for the whole run, so all these tests share it.
''' </summary>
Public Class StubServer
    Implements IDisposable

    ''' <summary>
    ''' The folder the server serves, and a desktop folder where the installer's shortcut files can
    ''' be read back.
    ''' </summary>
    Public ReadOnly sFolder As String = NewFolder()
    Public ReadOnly sDesktop As String = NewFolder()
    ''' <summary>
    ''' One port for remoting, which AStationPara.dat names, and one for the SOAP service.
    ''' </summary>
    Public ReadOnly iPort As Integer = FreePort()
    Public ReadOnly iHttpPort As Integer = FreePort()
    Private oProcess As Process

    Public Sub New()
        File.WriteAllText(Path.Combine(sFolder, "TSPOS.EXE"), "new pos")
        ' 300000 bytes of (i*7) Mod 251: byte 40, for example, is 280 Mod 251 = 29. This gives a
        ' file much larger than the others, with varied bytes, for the compression round trip.
        File.WriteAllBytes(Path.Combine(sFolder, "Big.dll"), Enumerable.Range(0, 300000).Select(Function(i) CByte(i * 7 Mod 251)).ToArray())
        ' The server lists this file as "Data\Para.xml" because it joins relative names with "\".
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(sFolder, "Data")).FullName, "Para.xml"), "<para/>")
        ' Points the desktop at sDesktop, so the tests can find the shortcut files there.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", sDesktop)
        Start(sFolder)
    End Sub

    Public Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    Private Shared Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        ' Port 0 lets the system pick a free port. The listener stops at once so that the server
        ' can bind that port.
        FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    ' Serves sServed; returns once the server listens.
    Public Sub Start(ByVal sServed As String)
        Dim sExe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TDownLoad.exe")
        ' The arguments follow TDownLoad.exe's order: folder, remoting port, SOAP port.
        oProcess = Process.Start(New ProcessStartInfo("mono", $"""{sExe}"" ""{sServed}"" {iPort} {iHttpPort}") With {
                                 .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The server prints its "Serving" line only after both channels listen, so reading it
        ' waits until the server is ready.
        Assert.StartsWith("Serving", oProcess.StandardOutput.ReadLine())
    End Sub

    Public Sub [Stop]()
        oProcess.Kill()
        ' Waiting for exit frees both ports before Start binds them again.
        oProcess.WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub
End Class

Public Class InstallTests
    Implements IClassFixture(Of StubServer)

    Private ReadOnly oServer As StubServer

    Public Sub New(ByVal oServer As StubServer)
        Me.oServer = oServer
    End Sub

    ' A DownLoadStatus set up as Setup.Main sets it, in a new folder whose AStationPara.dat points at the stand-in.
    Private Function NewWindow(ByVal iFunctionID As Integer, ByVal sVersion As String, Optional ByVal bWithPara As Boolean = True) As DownLoadStatus
        ' These settings mirror what Setup.Main sets: a fresh folder, the function ID, EnID 1 and
        ' the version.
        Dim frm As New DownLoadStatus With {.sFilePath = StubServer.NewFolder(), .iFunctionID = iFunctionID, .iEnID = 1, .sVersion = sVersion}
        ' A single "address,port" line, which IPPort splits and trims, dropping the CRLF.
        If bWithPara Then File.WriteAllText(Path.Combine(frm.sFilePath, "AStationPara.dat"), "127.0.0.1," & oServer.iPort & vbCrLf)
        Return frm
    End Function

    ' Runs the window on a thread of its own, as Application.Run does, and answers each message box as a
    ' user would, with its first button; returns what they said. The window must close within a minute.
    Private Shared Function RunWindow(ByVal frm As DownLoadStatus, Optional ByVal bClickStop As Boolean = False) As List(Of String)
        Dim sSaid As New List(Of String)
        Dim oFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim oThread As New Thread(
            Sub()
                ' A forms timer ticks on this thread, and it keeps ticking while a modal message
                ' box runs its own loop on the same thread.
                Dim tmeAnswer As New Windows.Forms.Timer With {.Interval = 50}
                AddHandler tmeAnswer.Tick,
                    Sub()
                        ' ToList copies the open forms first, because clicking a button closes the
                        ' box and changes Application.OpenForms.
                        For Each oBox As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                            ' Reads the message box's private text and buttons fields by
                            ' reflection.
                            sSaid.Add(CStr(oBox.GetType().GetField("msgbox_text", oFlags).GetValue(oBox)))
                            CType(oBox.GetType().GetField("buttons", oFlags).GetValue(oBox), Button())(0).PerformClick()
                        Next
                    End Sub
                ' Clicks Stop as soon as the window is shown, before the download can finish.
                If bClickStop Then AddHandler frm.Shown, Sub() frm.Controls.OfType(Of Button)().Single(Function(b) b.Text = "Stop").PerformClick()
                tmeAnswer.Start()
                Application.Run(frm)
                tmeAnswer.Dispose()
            End Sub) With {.IsBackground = True}
        oThread.Start()
        ' Because the thread is a background one, a window that never closes fails the test
        ' without keeping the process alive.
        Assert.True(oThread.Join(60000), "the window did not close")
        Return sSaid
    End Function

    Private Function ServedFile(ByVal sName As String) As Byte()
        ' The server's copy of a file, to compare each download against.
        Return File.ReadAllBytes(Path.Combine(oServer.sFolder, sName))
    End Function

    <Fact>
    Public Sub InstallFetchesEveryFileAndPutsTheShortcutOnTheDesktop()
        Dim frm As DownLoadStatus = NewWindow(80008, "2")

        ' The only message is the success one, and every served file, the subfolder one included,
        ' arrives byte for byte.
        Assert.Equal({"File update success!"}, RunWindow(frm))
        For Each sName As String In {"TSPOS.EXE", "Big.dll", Path.Combine("Data", "Para.xml")}
            Assert.Equal(ServedFile(sName), File.ReadAllBytes(Path.Combine(frm.sFilePath, sName)))
        Next
        ' Both target and icon point at the executable, with paths joined by "\".
        Assert.Equal({"TargetPath=" & frm.sFilePath & "\TSPOS.EXE", "WindowStyle=1", "Description=TallaZo POS.NET Online", "IconLocation=" & frm.sFilePath & "\TSPOS.EXE"},
                     File.ReadAllLines(Path.Combine(oServer.sDesktop, "TallaZo POS.NET Online.Lnk")))
    End Sub

    <Fact>
    Public Sub UpdateModeCopiesUpgradeOverTheFolderAndRemovesIt()
        Dim frm As DownLoadStatus = NewWindow(80013, "1")
        frm.bUpdate = True
        ' An old copy that the update must replace.
        File.WriteAllText(Path.Combine(frm.sFilePath, "TSPOS.EXE"), "old pos")

        Assert.Equal({"File update success!"}, RunWindow(frm))
        Assert.Equal("new pos", File.ReadAllText(Path.Combine(frm.sFilePath, "TSPOS.EXE")))
        Assert.Equal(ServedFile("Big.dll"), File.ReadAllBytes(Path.Combine(frm.sFilePath, "Big.dll")))
        Assert.Equal("<para/>", File.ReadAllText(Path.Combine(frm.sFilePath, "Data", "Para.xml")))
        ' After a good update the Upgrade folder the files were fetched into is gone.
        Assert.False(Directory.Exists(Path.Combine(frm.sFilePath, "Upgrade")))
        Assert.True(File.Exists(Path.Combine(oServer.sDesktop, "TallaZo ACC.NET Online Trial.Lnk")))
    End Sub

    <Fact>
    Public Sub UpdateModeKeepsUpgradeAndFailsWhenAFileCannotBeCopied()
        Dim frm As DownLoadStatus = NewWindow(80013, "")
        frm.bUpdate = True
        File.WriteAllText(Path.Combine(frm.sFilePath, "TSPOS.EXE"), "old pos")

        ' FileShare.None keeps TSPOS.EXE locked for the whole run, so copying over it fails.
        Using New FileStream(Path.Combine(frm.sFilePath, "TSPOS.EXE"), FileMode.Open, FileAccess.Read, FileShare.None)
            Assert.Equal({"File update failure!"}, RunWindow(frm))
        End Using
        ' When the copy fails, the fetched file stays in Upgrade.
        Assert.Equal("new pos", File.ReadAllText(Path.Combine(frm.sFilePath, "Upgrade", "TSPOS.EXE")))
        Assert.False(File.Exists(Path.Combine(oServer.sDesktop, "TallaZo ACC.NET.Lnk")))
    End Sub

    <Fact>
    Public Sub GivenFilesAreTheOnlyOnesFetched()
        Dim frm As DownLoadStatus = NewWindow(80008, "")
        frm.bUpdateFile = True
        ' The name uses "\", as the server's list does.
        frm.sUpdateFiles = {"Data\Para.xml"}

        Assert.Equal({"File update success!"}, RunWindow(frm))
        Assert.Equal("<para/>", File.ReadAllText(Path.Combine(frm.sFilePath, "Data", "Para.xml")))
        Assert.False(File.Exists(Path.Combine(frm.sFilePath, "TSPOS.EXE")))
    End Sub

    <Fact>
    Public Sub WithoutServerOrAStationParaTheWindowSaysItCannotConnectAndCloses()
        Const sCannotConnect As String = "Can not connect server, please inspect the network!"
        ' Without AStationPara.dat the window has no server address.
        Dim frmNoPara As DownLoadStatus = NewWindow(0, "", False)
        Assert.Equal(sCannotConnect, RunWindow(frmNoPara).Last())
        Assert.True(frmNoPara.IsDisposed)

        oServer.Stop()
        Try
            Dim frmNoServer As DownLoadStatus = NewWindow(0, "")
            Assert.Equal(sCannotConnect, RunWindow(frmNoServer).Last())
            ' AStationPara.dat is the folder's only file, so nothing was fetched.
            Assert.Equal({"AStationPara.dat"}, Directory.GetFiles(frmNoServer.sFilePath).Select(Function(s) Path.GetFileName(s)))
        Finally
            ' Restarts the server on the same ports, because DownLoadFile keeps its first
            ' connection and the other tests still need it.
            oServer.Start(oServer.sFolder)
        End Try
    End Sub

    <Fact>
    Public Sub AnEmptyListClosesTheWindowSilently()
        oServer.Stop()
        Try
            ' An empty folder makes the server return an empty file list.
            oServer.Start(StubServer.NewFolder())
            Dim frm As DownLoadStatus = NewWindow(0, "")
            Assert.Empty(RunWindow(frm))
            Assert.True(frm.IsDisposed)
        Finally
            oServer.Stop()
            oServer.Start(oServer.sFolder)
        End Try
    End Sub

    <Fact>
    Public Sub AFileThatFailsIsTriedOnceMoreThenTheUpdateFails()
        Dim frm As DownLoadStatus = NewWindow(0, "")
        ' A directory at TSPOS.EXE's path makes writing that file fail on every try.
        Directory.CreateDirectory(Path.Combine(frm.sFilePath, "TSPOS.EXE"))

        Dim sSaid As List(Of String) = RunWindow(frm)
        ' Three messages are shown, and the last is the failure one.
        Assert.Equal(3, sSaid.Count)
        Assert.Equal("File update failure!", sSaid(2))
        Assert.False(File.Exists(Path.Combine(oServer.sDesktop, "TallaZo Client.NET.Lnk")))
    End Sub

    <Fact>
    Public Sub StopEndsTheDownloadAndClosesTheWindow()
        Dim frm As DownLoadStatus = NewWindow(0, "")

        Assert.Empty(RunWindow(frm, True))
        Assert.True(frm.IsDisposed)
        ' AStationPara.dat plus the three served files would make 4, so fewer than 4 shows the
        ' download stopped early.
        Assert.True(Directory.GetFiles(frm.sFilePath, "*", SearchOption.AllDirectories).Length < 4, "the download went on")
    End Sub

    <Fact>
    Public Sub MachineCheckIsRefusedByTheServer()
        ' The remoting port is passed as a string, as IPPort returns it.
        Dim oDownLoad As New DownLoadFile("127.0.0.1", oServer.iPort.ToString())
        Assert.True(oDownLoad.PChkConnect())
        Assert.Equal(0, DownLoadFile.PChkMacID().Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SoapClientListsReadsAndIsRefused()
        Dim oClient As New oTDownLoad.TDownLoad With {.Url = "http://127.0.0.1:" & oServer.iHttpPort & "/"}

        ' The proxy's Begin/End pair, ended at once so the call runs synchronously.
        Assert.True(oClient.EndPChkConnect(oClient.BeginPChkConnect(Nothing, Nothing)))
        Assert.Contains("Data\Para.xml", oClient.PUpGradeBag(0))
        Dim iTotalByte As Integer
        ' iTotalByte goes in as 0 and comes back as the compressed length.
        Dim byteZipped() As Byte = oClient.EndPReadStreamFile(oClient.BeginPReadStreamFile("Big.dll", 0, Nothing, Nothing), iTotalByte)
        Assert.Equal(byteZipped.Length, iTotalByte)
        Dim oFile As New MemoryStream
        ' Decompressing must give back exactly the served bytes.
        BZip2.Decompress(New MemoryStream(byteZipped), oFile, True)
        Assert.Equal(ServedFile("Big.dll"), oFile.ToArray())
        ' For a missing file the server writes no Result element, so the proxy returns Nothing.
        Assert.Null(oClient.PReadStreamFile("Missing.dll", iTotalByte))
        Assert.Equal(0, oClient.PChkMacCode().Tables("Machine").Rows.Count)
    End Sub

End Class
