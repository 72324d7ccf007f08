Option Strict Off
Option Explicit On 
Imports System.IO

#Region " 程序集注释 "
''' <summary>
''' 更新文件
''' </summary>
#End Region
''' <summary>
''' Progress form that downloads the files reported by the download service one per timer tick. It
''' can then copy a staged Upgrade folder over the install directory, and it rebuilds the desktop
''' shortcut before closing.
''' </summary>
Public Class DownLoadStatus

    ''' <summary>
    ''' iUpdateID starts at 1 so the first tick takes the first-attempt branch. Callers must set the
    ''' public fields before the form loads, and must also fill sUpdateFiles when they set
    ''' bUpdateFile to True.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        iUpdateID = 1
        bUpdate = False
        bUpdateFile = False

        '该调用是 Windows 窗体设计器所必须的。
        InitializeComponent()
    End Sub

    Public sFilePath As String
    Public iEnID As Integer
    Public iFunctionID As Integer
    ''' <summary>
    ''' Each message chooses Chinese when iEnID is 0 and English for any other value, but
    ''' PSetEnglish only relabels the form when iEnID is exactly 1.
    ''' </summary>
    Public iUserCode As Integer

    Private sIP As String
    Private sPort As String
    Private iMachineCode As Integer
    ''' <summary>
    ''' Holds the last result of PRecStreamAndZipFile, where 1 means the file succeeded. The tick
    ''' handler only acts on 1 or -1, so any other value matches no case and leaves the timer off.
    ''' </summary>
    Private iUpdateID As Integer
    Private oDownLoad As DownLoadFile
    

    ''' <summary>
    ''' Passed to every download call; when True, the Upgrade folder is copied over the install tree
    ''' after the last file.
    ''' </summary>
    Public bUpdate As Boolean
    Public bUpdateFile As Boolean
    ''' <summary>
    ''' Count of files finished so far, also used directly as the progress bar value.
    ''' </summary>
    Private iFileIndex As Integer
    Private iFileCount As Integer
    Public sUpdateFiles() As String
    Private sCurFileName As String
    Public sVersion As String
    ''' <summary>
    ''' The form stays hidden while connecting. PGetIPPort must run first because it creates
    ''' oDownLoad, which PGetUpdateFiles and the tick handler both use.
    ''' </summary>
    Private Sub DownLoadStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Hide()
        If Not (PGetIPPort()) Then
            Me.Close()
            Exit Sub
        End If

        PSetEnglish()

        If bUpdateFile = False Then
            sUpdateFiles = oDownLoad.PGetUpdateFiles(iFunctionID)
        End If

        ' With bUpdateFile True this needs sUpdateFiles already assigned, otherwise Length fails
        ' on Nothing.
        iFileCount = sUpdateFiles.Length
        If iFileCount = 0 Then
            Me.Close()
            Exit Sub
        End If
        ' The maximum equals the file count, so the bar is full exactly when iFileIndex reaches
        ' iFileCount; with 4 files, three successes show 3 of 4.
        pgbCurrent.Maximum = iFileCount
        Me.Show()
        ' Starts the download loop, and each tick handles at most one file.
        tmeUpdate.Enabled = True

    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' An empty client area is skipped because a gradient brush cannot be built from a
        ' zero-size rectangle.
        If Me.ClientRectangle <> Rectangle.Empty Then
            Dim Brush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.FromArgb(252, 252, 254), Color.FromArgb(236, 233, 216), 45)
            e.Graphics.FillRectangle(Brush, Me.ClientRectangle)
            Brush.Dispose()
        End If
    End Sub
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' The timer is disabled before closing so no pending tick starts another download.
        tmeUpdate.Enabled = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Picks the shortcut name from iFunctionID (0, 80008 or 80013), iEnID and sVersion, where "1"
    ''' and "2" select two variant names and other values fall back to the plain name. For any other
    ''' iFunctionID, sName and sAppName stay empty strings.
    ''' </summary>
    Private Sub PCreateShortCut(ByVal sPath As String)
        Dim shell As New IWshRuntimeLibrary.WshShell
        Dim sName As String = ""
        Dim sAppName As String = ""
        ' sPath must be set before PGetOEMID and any OEM lookup, because both read files under it.
        ' iOEMID then controls the name replacement and the icon choice below.
        GetOEMInfo.sPath = sPath
        GetOEMInfo.iOEMID = GetOEMInfo.PGetOEMID()

        Select Case iFunctionID
            Case 0
                If iEnID = 0 Then
                    ' One specific user code gets a different client name from every other user
                    ' code.
                    If iUserCode = 1009956943 Then
                        sName = "启网进销存.NET客户机"
                    Else
                        Select Case sVersion
                            Case "1"
                                sName = "启网分销.NET客户机在线试用"
                            Case "2"
                                sName = "启网分销.NET客户机在线版"
                            Case Else
                                sName = "启网分销.NET客户机"
                        End Select
                    End If
                Else
                    Select Case sVersion
                        Case "1"
                            sName = "TallaZo Client.NET Online Trial"
                        Case "2"
                            sName = "TallaZo Client.NET Online"
                        Case Else
                            sName = "TallaZo Client.NET"
                    End Select
                End If
                sAppName = "TSNET.EXE"
                ' When caspol.exe is in the install folder, it runs hidden and quiet to add a
                ' FullTrust user-level code group for a DLL in that folder. The process is not
                ' waited on.
                If File.Exists(sFilePath & "\Caspol.exe") Then
                    Dim myprocess As New Process
                    myprocess.StartInfo = New _
                        ProcessStartInfo(sFilePath & "\caspol.exe", " -q -u -ag All_Code -url """ & sFilePath & "\ExcelWorkbook.dll"" FullTrust -n myExcelApp")
                    myprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    myprocess.Start()
                End If
            Case 80008
                If iEnID = 0 Then
                    Select Case sVersion
                        Case "1"
                            sName = "启网POS.NET在线试用"
                        Case "2"
                            sName = "启网POS.NET在线版"
                        Case Else
                            sName = "启网POS.NET"
                    End Select
                Else
                    Select Case sVersion
                        Case "1"
                            sName = "TallaZo POS.NET Online Trial"
                        Case "2"
                            sName = "TallaZo POS.NET Online"
                        Case Else
                            sName = "TallaZo POS.NET"
                    End Select
                End If
                sAppName = "TSPOS.EXE"
            Case 80013
                If iEnID = 0 Then
                    Select Case sVersion
                        Case "1"
                            sName = "启网财务.NET在线试用"
                        Case "2"
                            sName = "启网财务.NET在线版"
                        Case Else
                            sName = "启网财务.NET"
                    End Select
                Else
                    Select Case sVersion
                        Case "1"
                            sName = "TallaZo ACC.NET Online Trial"
                        Case "2"
                            sName = "TallaZo ACC.NET Online"
                        Case Else
                            sName = "TallaZo ACC.NET"
                    End Select
                End If
                sAppName = "TSACC.EXE"
        End Select
        sName = GetOEMInfo.PRepleceOEMText(sName)
        Dim strpath As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\\" & sName & ".Lnk"
        ' The old link is deleted so nothing from an earlier shortcut carries over to the new one.
        If File.Exists(strpath) Then File.Delete(strpath)

        Dim shortcut As IWshRuntimeLibrary.IWshShortcut = CType(shell.CreateShortcut(strpath), _
                                                                IWshRuntimeLibrary.IWshShortcut)
        ' 应用程序的路径
        shortcut.TargetPath = sPath & "\" & sAppName
        ' In Windows Script Host, 1 is a normal window.
        shortcut.WindowStyle = 1
        shortcut.Description = sName
        ' Icon的路径
        If Not GetOEMInfo.iOEMID = 0 Then
            Dim oServerIcon As Icon = CType(GetOEMInfo.PGetOEMInfo("JServerIco"), Icon)
            Dim fs As New FileStream(sPath & "\SoftIcon.ico", FileMode.Create)
            oServerIcon.Save(fs)
            fs.Flush()
            fs.Close()
            shortcut.IconLocation = sPath & "\SoftIcon.ico"
        Else
            shortcut.IconLocation = sPath & "\" & sAppName
        End If

        ' 创建快捷方式
        shortcut.Save()
    End Sub

    Private Sub tmeUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmeUpdate.Tick
        ' The timer is disabled on entry so a slow download cannot overlap the next tick. Each
        ' branch re-enables it only when the loop should continue.
        tmeUpdate.Enabled = False
        If iFileIndex < iFileCount Then
            sCurFileName = sUpdateFiles(iFileIndex)
            If iEnID = 0 Then
                lblFileMsg.Text = "正在更新文件： " & sCurFileName
            Else
                lblFileMsg.Text = "Update file: " & sCurFileName
            End If

            Select Case iUpdateID
                Case 1
                    ' On a first-attempt failure the index does not advance, but the timer is
                    ' re-enabled anyway. If the result was -1, the next tick retries the same file
                    ' through the -1 branch.
                    iUpdateID = oDownLoad.PRecStreamAndZipFile(iFunctionID, sFilePath, sCurFileName, bUpdate)
                    If iUpdateID = 1 Then
                        iFileIndex = iFileIndex + 1
                    End If
                    pgbCurrent.Value = iFileIndex
                    tmeUpdate.Enabled = True
                Case -1
                    ' Retry: success resumes the loop, and a second failure reports the error and
                    ' closes.
                    iUpdateID = oDownLoad.PRecStreamAndZipFile(iFunctionID, sFilePath, sCurFileName, bUpdate)
                    If iUpdateID = 1 Then
                        iFileIndex = iFileIndex + 1
                        pgbCurrent.Value = iFileIndex
                        tmeUpdate.Enabled = True
                    Else
                        If iEnID = 0 Then
                            MsgBox("文件更新失败!", MsgBoxStyle.Information, "提示")
                        Else
                            MsgBox("File update failure!", MsgBoxStyle.Information, "prompt")
                        End If

                        Me.Close()

                    End If

            End Select

        End If

        ' Reached in the same tick that finishes the last file.
        If iFileIndex = iFileCount Then
            If bUpdate = True Then
                ' Upgrade mirrors the install tree, and each target is found by stripping the
                ' Upgrade prefix. For example, with sFilePath C:\App, the file
                ' C:\App\Upgrade\bin\a.dll becomes "\bin\a.dll" and is copied to C:\App\bin\a.dll,
                ' overwriting.
                Dim dir As New DirectoryInfo(sFilePath + "\Upgrade")
                If dir.Exists Then
                    Dim fiarr As FileInfo() = dir.GetFiles("*", SearchOption.AllDirectories)
                    Dim fri As FileInfo
                    Dim bCopied As Boolean = True
                    For Each fri In fiarr
                        Try
                            Directory.CreateDirectory(sFilePath + fri.DirectoryName.Substring(dir.FullName.Length))
                            fri.CopyTo(sFilePath + fri.FullName.Substring(dir.FullName.Length), True)
                        Catch ex As Exception
                            ' A failed copy does not stop the loop, so the remaining files are
                            ' still copied. The update is then reported as failed and the Upgrade
                            ' folder is kept.
                            bCopied = False
                        End Try
                    Next fri
                    If bCopied = False Then
                        If iEnID = 0 Then
                            MsgBox("文件更新失败!", MsgBoxStyle.Information, "提示")
                        Else
                            MsgBox("File update failure!", MsgBoxStyle.Information, "prompt")
                        End If

                        Me.Close()
                        Exit Sub
                    End If
                    ' The staging folder is deleted only when every copy succeeded.
                    dir.Delete(True)
                End If
            End If
            lblFileMsg.Text = ""
            ' The shortcut is rebuilt only after all files are in place.
            PCreateShortCut(sFilePath)
            tmeUpdate.Enabled = False
            If iEnID = 0 Then
                MsgBox("文件更新成功!", MsgBoxStyle.Information, "提示")
            Else
                MsgBox("File update success!", MsgBoxStyle.Information, "prompt")
            End If

            Me.Close()

        End If
    End Sub
    Private Sub PSetEnglish()
        If iEnID = 1 Then
            lblMessage.Text = "Loading…"
            btnStop.Text = "Stop"
            Me.Text = "Smart setup"
        End If

    End Sub

    ''' <summary>
    ''' Reads the first line of AStationPara.dat from the install folder and resolves the server
    ''' address through IPPort. It then builds oDownLoad and returns its connection check. Any
    ''' exception shows its details and returns False, and the Finally block closes the status form.
    ''' </summary>
    Private Function PGetIPPort() As Boolean
        PGetIPPort = True

        Dim frmStatus As StatusForm = Nothing
        Try
            Dim sStatus As String
            If iEnID = 0 Then
                sStatus = "正在连接服务器......"
            Else
                sStatus = "Connecting server......"
            End If

            frmStatus = New StatusForm
            frmStatus.Show(sStatus)

            Dim sr As New StreamReader(sFilePath + "\AStationPara.dat")
            Dim sSysPara As String
            sSysPara = sr.ReadLine()
            sr.Close()
            Dim ipObj As New IPPort
            ipObj.sPath = sFilePath
            sIP = ipObj.PClientLogin(sSysPara)
            sPort = ipObj.sHttpPort
            oDownLoad = New DownLoadFile(sIP, sPort)
            PGetIPPort = oDownLoad.PChkConnect()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Information, "提示")
            PGetIPPort = False
        Finally
            frmStatus.Close()
        End Try
        ' After an exception, this generic connection message follows the exception details, so
        ' the user sees two boxes.
        If PGetIPPort = False Then
            If iEnID = 0 Then
                MsgBox("未能连接服务器，请检查网络!", MsgBoxStyle.Information, "提示")
            Else
                MsgBox("Can not connect server, please inspect the network!", MsgBoxStyle.Information, "prompt")
            End If

        End If

    End Function
End Class
