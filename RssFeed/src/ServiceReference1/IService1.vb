Option Strict On
Option Explicit On


Namespace ServiceReference1

    ''' <summary>
    ''' The feed service's contract as the client sees it: each operation as a Begin/End pair, the
    ''' form Service1Client and its channel implement. The operation names are those the channel
    ''' passes to BeginInvoke/EndInvoke; the actions are the contract's defaults under tempuri.org.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="RssFeed.ServiceReference1.IService1, RssFeed")> _
    Public Interface IService1

        ''' <summary>
        ''' With AsyncPattern set, WCF treats BeginGetData and EndGetData as one operation named
        ''' GetData. The Begin method sends the request and returns at once. The callback runs when
        ''' the reply arrives, and asyncState comes back as the result's AsyncState.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetData", ReplyAction:="http://tempuri.org/IService1/GetDataResponse")> _
        Function BeginGetData(ByVal value As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        ''' <summary>
        ''' The End method has no attribute of its own and is matched to its Begin method by name.
        ''' It must be given the IAsyncResult that Begin returned, and it yields the reply or throws
        ''' the call's fault.
        ''' </summary>
        Function EndGetData(ByVal result As System.IAsyncResult) As String

        ''' <summary>
        ''' The feed operations below all take one string and return one string, and only their
        ''' names and actions differ. The service must use the same Action and ReplyAction strings
        ''' for each one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlUTF7", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlUTF7Response")> _
        Function BeginGetFeedXmlUTF7(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        ''' <summary>
        ''' The reply reaches the caller as an ordinary String taken from the response message.
        ''' </summary>
        Function EndGetFeedXmlUTF7(ByVal result As System.IAsyncResult) As String

        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlUTF8", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlUTF8Response")> _
        Function BeginGetFeedXmlUTF8(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetFeedXmlUTF8(ByVal result As System.IAsyncResult) As String

        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlUnicode", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlUnicodeResponse")> _
        Function BeginGetFeedXmlUnicode(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetFeedXmlUnicode(ByVal result As System.IAsyncResult) As String

        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlUTF32", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlUTF32Response")> _
        Function BeginGetFeedXmlUTF32(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetFeedXmlUTF32(ByVal result As System.IAsyncResult) As String

        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlStandard", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlStandardResponse")> _
        Function BeginGetFeedXmlStandard(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetFeedXmlStandard(ByVal result As System.IAsyncResult) As String

        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetFeedXmlAscii", ReplyAction:="http://tempuri.org/IService1/GetFeedXmlAsciiResponse")> _
        Function BeginGetFeedXmlAscii(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetFeedXmlAscii(ByVal result As System.IAsyncResult) As String

        ''' <summary>
        ''' The lower-case f in GetfeedXML is part of both the operation name and the action, which
        ''' are compared character by character, so it must stay as the service spells it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetfeedXML", ReplyAction:="http://tempuri.org/IService1/GetfeedXMLResponse")> _
        Function BeginGetfeedXML(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetfeedXML(ByVal result As System.IAsyncResult) As String

        ''' <summary>
        ''' Here the argument and the reply are both CompositeType, so both travel in that type's
        ''' serialized form, and both sides need a matching definition of it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=True, Action:="http://tempuri.org/IService1/GetDataUsingDataContract", ReplyAction:="http://tempuri.org/IService1/GetDataUsingDataContractResponse")> _
        Function BeginGetDataUsingDataContract(ByVal composite As CompositeType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult

        Function EndGetDataUsingDataContract(ByVal result As System.IAsyncResult) As CompositeType
    End Interface
End Namespace
