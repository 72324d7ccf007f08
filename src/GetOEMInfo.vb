Imports System.Security.Cryptography
Imports System.IO
Imports System.Resources
''' <summary>
''' Shared OEM settings. Set sPath first, then set iOEMID from PGetOEMID; every lookup afterwards
''' reads from the cached resource data.
''' </summary>
Public Class GetOEMInfo
    Public Shared sPath As String
    ''' <summary>
    ''' Filled on first lookup and never reloaded, so later changes to sPath or iOEMID do not change
    ''' the cached values.
    ''' </summary>
    Private Shared dsOEM As DataSet
    Public Shared iOEMID As Integer = 0
    ''' <summary>
    ''' Throws when the resource file cannot be read or sColName is not one of the table's columns.
    ''' </summary>
    Public Shared Overloads Function PGetOEMInfo(ByVal sColName As String) As Object

        If dsOEM Is Nothing Then
            dsOEM = PReadOEMFile("OFile.dll")
        End If
        Return dsOEM.Tables(0).Rows(0).Item(sColName)

    End Function
    ''' <summary>
    ''' Returns oldContent when no OEM is set or when the lookup fails for any reason.
    ''' </summary>
    Public Shared Overloads Function PGetOEMInfo(ByVal oldContent As String, ByVal sColName As String) As Object
        Try
            If iOEMID = 0 Then
                Return oldContent
            Else
                Return PGetOEMInfo(sColName)
            End If
        Catch ex As Exception
            Return oldContent
        End Try
    End Function
    Public Shared Overloads Function PRepleceOEMText(ByVal txt As String) As String
        Try
            If Not iOEMID = 0 Then
                ' Swaps the fixed brand words for the OEM short and English names. An iOEMID of 0,
                ' or any error, returns txt unchanged.
                Return txt.Replace("selvilor", PGetOEMInfo("JShortName").ToString()).Replace("TallaZo", PGetOEMInfo("JEnName").ToString()).Replace("Tallazo", PGetOEMInfo("JEnName").ToString()).Replace("tallazo", PGetOEMInfo("JEnName").ToString())
            Else
                Return txt
            End If
        Catch ex As Exception
            Return txt
        End Try
    End Function
    Public Shared Sub PIsVisible(ByRef oControl As Control)
        If iOEMID <> 0 Then
            oControl.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Reads OPara.dat under sPath, Base64-decodes it, and DES-decrypts it with key and IV taken
    ''' from the same ASCII string. The decrypted text becomes the integer result, and any failure
    ''' along the way yields 0.
    ''' </summary>
    Public Shared Function PGetOEMID() As Integer
        Dim sFileName As String = "OPara.dat"
        Dim Str As String = ""
        Try
            Dim sPutID As String = System.IO.File.ReadAllText(sPath & "\" & sFileName)

            Dim desDecry As New DESCryptoServiceProvider()

            Dim decrypto As ICryptoTransform = desDecry.CreateDecryptor(System.Text.Encoding.ASCII.GetBytes("TallaZo"), System.Text.Encoding.ASCII.GetBytes("TallaZo"))
            Dim ms As New MemoryStream
            Dim cs As New CryptoStream(ms, decrypto, CryptoStreamMode.Write)
            Dim inBytes As Byte() = Convert.FromBase64String(sPutID)

            cs.Write(inBytes, 0, inBytes.Length)
            cs.FlushFinalBlock()
            Str = System.Text.Encoding.ASCII.GetString(ms.ToArray())
            PGetOEMID = Str

        Catch ex As Exception

            PGetOEMID = 0
        End Try
    End Function
    ''' <summary>
    ''' Builds a one-row table from a resource file whose keys end in an OEM id. Only entries whose
    ''' id equals iOEMID are stored.
    ''' </summary>
    Private Shared Function PReadOEMFile(ByVal sFileName As String) As DataSet
        Dim rsr As System.Resources.ResourceReader
        rsr = New ResourceReader(sPath & "/" & sFileName)

        Dim dsInfo As New DataSet
        Dim dt As New DataTable
        dt.Columns.Add("JID", GetType(String))
        dt.Columns.Add("JCnName", GetType(String))
        dt.Columns.Add("JShortName", GetType(String))
        dt.Columns.Add("JEnName", GetType(String))
        dt.Columns.Add("JPhone", GetType(String))
        dt.Columns.Add("JWeb", GetType(String))
        dt.Columns.Add("JStarLogo", GetType(Bitmap))
        dt.Columns.Add("JLoginLogo", GetType(Bitmap))
        dt.Columns.Add("JDeptLogo", GetType(Bitmap))
        dt.Columns.Add("JFormLogo", GetType(Bitmap))
        dt.Columns.Add("JLogo", GetType(Bitmap))
        dt.Columns.Add("JServerIco", GetType(Icon))
        dt.Columns.Add("JMemo", GetType(String))
        dsInfo.Tables.Add(dt)
        Dim dr As DataRow = dsInfo.Tables(0).Rows.Add()

        Dim di As Integer = 0
        For Each entry As DictionaryEntry In rsr
            ' Finds the numeric tail of the key by scanning from index 3. For "JEnName12",
            ' Substring(7) is "12", so di is 12, and with iOEMID 12 the value goes into column
            ' "JEnName". If a key has no numeric tail, di keeps the previous entry's value.
            For i As Integer = 3 To entry.Key.ToString.Length()
                If IsNumeric(entry.Key.ToString.Substring(i)) Then
                    di = entry.Key.ToString.Substring(i)
                    Exit For
                End If
            Next
            If iOEMID = di Then dr(entry.Key.ToString.Replace(di.ToString, "")) = entry.Value

        Next
        rsr.Close()
        Return dsInfo

    End Function
End Class
