''' <summary>
''' Server address: the first line of AStationPara.dat holds the server's address and port as "address,port".
''' </summary>
Public Class IPPort
    Public sPath As String
    Public sHttpPort As String

    Public Function PClientLogin(ByVal sSysPara As String) As String
        Dim sPara() As String = sSysPara.Split(","c)
        sHttpPort = sPara(1).Trim()
        Return sPara(0).Trim()
    End Function
End Class
