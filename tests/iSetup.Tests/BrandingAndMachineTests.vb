Imports System.Net.NetworkInformation
Imports System.Resources

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests here set shared fields of GetOEMInfo, which is why test parallelization is turned off for
''' the whole assembly.
''' </summary>
Public Class BrandingAndMachineTests

    <Fact>
    Public Sub MachineCodeComesFromTheFirstIPEnabledAdapter()
        Dim sMac As String = NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.OperationalStatus = OperationalStatus.Up) _
            .Select(Function(n) n.GetPhysicalAddress().ToString()).First(Function(s) s <> "")
        ' The expected code is the address's last 8 hex digits read as a signed Integer, made
        ' positive and cut to 8 decimal digits: an address ending 2C3D4E5F gives 742215263, then
        ' 42215263.
        Assert.Equal(Math.Abs(CInt("&H" & Microsoft.VisualBasic.Right(sMac, 8))) Mod 100000000, DownLoadFile.PGetMacCode(0))
    End Sub

    <Fact>
    Public Sub OEMBrandingIsReadForTheCallersOEMID()
        Dim sPath As String = StubServer.NewFolder()
        Using oWriter As New ResourceWriter(Path.Combine(sPath, "OFile.dll"))
            oWriter.AddResource("JEnName7", "Acme")
            oWriter.AddResource("JShortName7", "acme")
            ' An entry under another OEM ID, so the test shows that only the keys ending in 7 are
            ' read.
            oWriter.AddResource("JEnName2", "Other")
        End Using
        GetOEMInfo.sPath = sPath
        GetOEMInfo.iOEMID = 7
        Dim btnLogo As New Button

        Assert.Equal("Acme POS.NET, acme", GetOEMInfo.PRepleceOEMText("TallaZo POS.NET, selvilor"))
        Assert.Equal("Acme", GetOEMInfo.PGetOEMInfo("TallaZo", "JEnName"))
        GetOEMInfo.PIsVisible(btnLogo)
        Assert.False(btnLogo.Visible)
        ' Without OPara.dat the installer is unbranded.
        Assert.Equal(0, GetOEMInfo.PGetOEMID())
    End Sub

End Class
