' Stand-in for WMI (System.Management): Mono's own throws NotImplementedException. It answers the
' query for Win32_NetworkAdapterConfiguration from System.Net.NetworkInformation, one object for
' each adapter: MACAddress as colon-separated hex (DBNull where there is none), IPEnabled where it is up.
Imports System.Net.NetworkInformation

Namespace System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly sQuery As String

        Public Sub New(ByVal queryString As String)
            sQuery = queryString
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            If Not sQuery.Contains("Win32_NetworkAdapterConfiguration") Then Throw New NotSupportedException(sQuery)
            Dim oAdapters As New List(Of ManagementObject)
            For Each oNic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                Dim sMac As String = String.Join(":", oNic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
                oAdapters.Add(New ManagementObject(If(sMac = "", DBNull.Value, sMac), oNic.OperationalStatus = OperationalStatus.Up))
            Next
            Return oAdapters
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly oProperties As New Dictionary(Of String, Object)

        Friend Sub New(ByVal oMacAddress As Object, ByVal bIPEnabled As Boolean)
            oProperties("MACAddress") = oMacAddress
            oProperties("IPEnabled") = bIPEnabled
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return oProperties(propertyName)
            End Get
        End Property
    End Class

End Namespace
