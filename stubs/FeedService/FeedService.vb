' Stand-in for the feed web service that RssFeed's ServiceReference1.Service1Client calls: a remote
' server that is not shipped and cannot be had. It answers the feed operations that MainPage.openfeed
' sends: it downloads the feed at the address it is given and decodes the bytes in the encoding the
' operation names (GetFeedXmlStandard keeps the WebClient's own choice). It listens at the address the
' client's configuration names (RssFeed/src/app.config, a localhost address).
Imports System.ServiceModel
Imports System.ServiceModel.Configuration

' The operations as the service receives them (the client calls them as Begin/End pairs).
<ServiceContract(Name:="IService1", [Namespace]:="http://tempuri.org/")>
Public Interface IService1
    <OperationContract> Function GetFeedXmlUTF7(ByVal value As String) As String
    <OperationContract> Function GetFeedXmlUTF8(ByVal value As String) As String
    <OperationContract> Function GetFeedXmlUnicode(ByVal value As String) As String
    <OperationContract> Function GetFeedXmlUTF32(ByVal value As String) As String
    <OperationContract> Function GetFeedXmlStandard(ByVal value As String) As String
    <OperationContract> Function GetFeedXmlAscii(ByVal value As String) As String
End Interface

Public Class Service1
    Implements IService1

    Private Shared Function Fetch(ByVal url As String, ByVal enc As System.Text.Encoding) As String
        Using wc As New System.Net.WebClient
            If enc Is Nothing Then Return wc.DownloadString(url)
            ' A reader over the bytes, as a server reads a file: a byte-order mark is not part of the text.
            Using rd As New IO.StreamReader(New IO.MemoryStream(wc.DownloadData(url)), enc)
                Return rd.ReadToEnd()
            End Using
        End Using
    End Function

    Public Function GetFeedXmlUTF7(ByVal value As String) As String Implements IService1.GetFeedXmlUTF7
        Return Fetch(value, System.Text.Encoding.UTF7)
    End Function
    Public Function GetFeedXmlUTF8(ByVal value As String) As String Implements IService1.GetFeedXmlUTF8
        Return Fetch(value, System.Text.Encoding.UTF8)
    End Function
    Public Function GetFeedXmlUnicode(ByVal value As String) As String Implements IService1.GetFeedXmlUnicode
        Return Fetch(value, System.Text.Encoding.Unicode)
    End Function
    Public Function GetFeedXmlUTF32(ByVal value As String) As String Implements IService1.GetFeedXmlUTF32
        Return Fetch(value, System.Text.Encoding.UTF32)
    End Function
    Public Function GetFeedXmlStandard(ByVal value As String) As String Implements IService1.GetFeedXmlStandard
        Return Fetch(value, Nothing)
    End Function
    Public Function GetFeedXmlAscii(ByVal value As String) As String Implements IService1.GetFeedXmlAscii
        Return Fetch(value, System.Text.Encoding.ASCII)
    End Function
End Class

Public Module FeedHost
    ' Opens the service at the given address (BasicHttpBinding, as the client's configuration uses).
    Public Function Start(ByVal address As Uri) As ServiceHost
        Dim host As New ServiceHost(GetType(Service1), address)
        host.AddServiceEndpoint(GetType(IService1), New BasicHttpBinding(), "")
        host.Open()
        Return host
    End Function

    ' Runs the service at the address of the client's configured endpoint until Enter is pressed.
    Public Sub Main()
        Dim client = CType(System.Configuration.ConfigurationManager.GetSection("system.serviceModel/client"), ClientSection)
        Dim host = Start(client.Endpoints(0).Address)
        Console.WriteLine("Feed service at " & client.Endpoints(0).Address.ToString & "; Enter stops it.")
        Console.ReadLine()
        host.Close()
    End Sub
End Module
