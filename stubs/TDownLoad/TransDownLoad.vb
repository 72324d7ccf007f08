' Stand-in for the download server (TSDAL), which can't be had here. It serves one folder, given
' on its command line, to every client type: over TCP remoting as TSDAL_TransDownLoad, and as the
' SOAP 1.1 web service (document/literal, namespace http://download.example) that
' oTDownLoad.TDownLoad calls. Its machine-code check always refuses.
'
' Start: TDownLoad.exe <folder> <remoting port> <http port>
Imports System.Net
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Xml
Imports System.Xml.Serialization
Imports ICSharpCode.SharpZipLib.BZip2

Namespace TDownLoad

    Public Class TransDownLoad
        Inherits MarshalByRefObject

        Public Shared sFolder As String

        Public Function PChkConnect() As Boolean
            Return True
        End Function

        ' Every file of the folder, subfolders included, as a name relative to it joined with "\".
        Public Function PUpGradeBag(ByVal iClientType As Integer) As String()
            Return Directory.GetFiles(sFolder, "*", SearchOption.AllDirectories).Select( _
                Function(s) s.Substring(sFolder.Length + 1).Replace(Path.DirectorySeparatorChar, "\"c)).ToArray()
        End Function

        ' The named file, BZip2-compressed; iTotalByte is the compressed length. Nothing for a file it lacks.
        Public Function PReadStreamFile(ByVal sFileName As String, ByRef iTotalByte As Integer) As Byte()
            Dim sFile As String = Path.Combine(sFolder, sFileName.Replace("\"c, Path.DirectorySeparatorChar))
            If Not File.Exists(sFile) Then Return Nothing
            Dim oZipped As New MemoryStream
            BZip2.Compress(File.OpenRead(sFile), oZipped, True, 9)
            Dim byteFile() As Byte = oZipped.ToArray()
            iTotalByte = byteFile.Length
            Return byteFile
        End Function

        ' Always refuses: a machine table with no machine in it.
        Public Function PChkMacCode() As DataSet
            Dim dsMac As New DataSet("MacCode")
            dsMac.Tables.Add("Machine").Columns.Add("MacCode", GetType(Integer))
            Return dsMac
        End Function
    End Class

    Public Module Server
        Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Const DownLoadNs As String = "http://download.example"

        Public Sub Main(ByVal args() As String)
            TransDownLoad.sFolder = Path.GetFullPath(args(0)).TrimEnd(Path.DirectorySeparatorChar)
            Dim oProps As New Hashtable From {{"port", args(1)}, {"bindTo", "127.0.0.1"}}
            ChannelServices.RegisterChannel(New TcpChannel(oProps, Nothing, Nothing), False)
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(TransDownLoad), "TSDAL_TransDownLoad", WellKnownObjectMode.Singleton)

            Dim oListener As New HttpListener
            oListener.Prefixes.Add("http://127.0.0.1:" & args(2) & "/")
            oListener.Start()
            Console.WriteLine("Serving " & TransDownLoad.sFolder & " on 127.0.0.1, remoting port " & args(1) & ", SOAP port " & args(2))
            Do
                PAnswerSoap(oListener.GetContext())
            Loop
        End Sub

        ' Answers one SOAP request with the response element that the client's proxy reads.
        Private Sub PAnswerSoap(ByVal oContext As HttpListenerContext)
            Dim oServer As New TransDownLoad
            Dim oRequest As New XmlDocument
            oRequest.Load(oContext.Request.InputStream)
            Dim oCall As XmlElement = oRequest.DocumentElement("Body", SoapNs).FirstChild
            oContext.Response.ContentType = "text/xml; charset=utf-8"
            Using w As XmlWriter = XmlWriter.Create(oContext.Response.OutputStream, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
                w.WriteStartElement("soap", "Envelope", SoapNs)
                w.WriteStartElement("soap", "Body", SoapNs)
                w.WriteStartElement(oCall.LocalName & "Response", DownLoadNs)
                Select Case oCall.LocalName
                    Case "PChkConnect"
                        w.WriteElementString("PChkConnectResult", DownLoadNs, XmlConvert.ToString(oServer.PChkConnect()))
                    Case "PUpGradeBag"
                        w.WriteStartElement("PUpGradeBagResult", DownLoadNs)
                        For Each sFile As String In oServer.PUpGradeBag(CInt(oCall("iClientType", DownLoadNs).InnerText))
                            w.WriteElementString("string", DownLoadNs, sFile)
                        Next
                        w.WriteEndElement()
                    Case "PReadStreamFile"
                        Dim iTotalByte As Integer = CInt(oCall("iTotalByte", DownLoadNs).InnerText)
                        Dim byteFile() As Byte = oServer.PReadStreamFile(oCall("sFileName", DownLoadNs).InnerText, iTotalByte)
                        If byteFile IsNot Nothing Then
                            w.WriteStartElement("PReadStreamFileResult", DownLoadNs)
                            w.WriteBase64(byteFile, 0, byteFile.Length)
                            w.WriteEndElement()
                        End If
                        w.WriteElementString("iTotalByte", DownLoadNs, iTotalByte.ToString())
                    Case "PChkMacCode"
                        w.WriteStartElement("PChkMacCodeResult", DownLoadNs)
                        CType(oServer.PChkMacCode(), IXmlSerializable).WriteXml(w)
                        w.WriteEndElement()
                End Select
                w.WriteEndDocument()
            End Using
            oContext.Response.Close()
        End Sub
    End Module

End Namespace
