' Gives the program a client for a remote service whose contract exposes one integer operation,
' seven string operations and one CompositeType operation, all as Begin/End asynchronous pairs.
' Each operation can be called in two ways: the Begin/End pair on Service1Client, which forwards
' to the channel, or the XxxAsync method, which hands cached Begin, End and completion delegates
' to ClientBase.InvokeAsync and later raises the matching XxxCompleted event. Calls flow XxxAsync
' → OnBeginXxx → IService1.BeginXxx → Channel.BeginXxx → ChannelBase.BeginInvoke with the
' operation's name string. The End half then runs back through OnEndXxx to OnXxxCompleted.
' OpenAsync and CloseAsync use the same machinery against ICommunicationObject, and CreateChannel
' supplies the nested Service1ClientChannel that turns typed calls into name-based invocations.
Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    ''' <summary>
    ''' The debugger steps over this class's methods. Because the class both inherits ClientBase(Of
    ''' IService1) and implements IService1, it can hand itself to InvokeAsync through the interface
    ''' and also expose the raw Begin/End calls.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Public Class Service1Client
        
        Inherits System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1)
        Implements RssFeed.ServiceReference1.IService1
        
        ''' <summary>
        ''' Each operation has three delegate fields: Begin, End and completion callback. They start
        ''' as Nothing and are filled the first time the matching XxxAsync method runs, then reused
        ''' on every later call on this instance.
        ''' </summary>
        Private onBeginGetDataDelegate As BeginOperationDelegate
        
        Private onEndGetDataDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' This SendOrPostCallback is what InvokeAsync posts when the call finishes. The handler
        ''' therefore runs through the AsyncOperation that InvokeAsync creates, which targets the
        ''' SynchronizationContext current at the time of the XxxAsync call.
        ''' </summary>
        Private onGetDataCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlUTF7Delegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlUTF7Delegate As EndOperationDelegate
        
        Private onGetFeedXmlUTF7CompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlUTF8Delegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlUTF8Delegate As EndOperationDelegate
        
        Private onGetFeedXmlUTF8CompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlUnicodeDelegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlUnicodeDelegate As EndOperationDelegate
        
        Private onGetFeedXmlUnicodeCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlUTF32Delegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlUTF32Delegate As EndOperationDelegate
        
        Private onGetFeedXmlUTF32CompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlStandardDelegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlStandardDelegate As EndOperationDelegate
        
        Private onGetFeedXmlStandardCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetFeedXmlAsciiDelegate As BeginOperationDelegate
        
        Private onEndGetFeedXmlAsciiDelegate As EndOperationDelegate
        
        Private onGetFeedXmlAsciiCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetfeedXMLDelegate As BeginOperationDelegate
        
        Private onEndGetfeedXMLDelegate As EndOperationDelegate
        
        Private onGetfeedXMLCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetDataUsingDataContractDelegate As BeginOperationDelegate
        
        Private onEndGetDataUsingDataContractDelegate As EndOperationDelegate
        
        Private onGetDataUsingDataContractCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Open and Close get their own delegate triples, like the operations. Their End delegates
        ''' produce no result values.
        ''' </summary>
        Private onBeginOpenDelegate As BeginOperationDelegate
        
        Private onEndOpenDelegate As EndOperationDelegate
        
        Private onOpenCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginCloseDelegate As BeginOperationDelegate
        
        Private onEndCloseDelegate As EndOperationDelegate
        
        Private onCloseCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' With no arguments, ClientBase looks up the endpoint for the IService1 contract in
        ''' application configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The name selects one endpoint element from configuration. Address and binding both come
        ''' from that entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The binding comes from the named configuration endpoint, but the address string replaces
        ''' the configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address is already an EndpointAddress, so it can
        ''' carry identity or headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This overload needs no configuration file: the caller supplies both the binding and the
        ''' address in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Exposes the HTTP cookie store of the underlying channel. This works only when the
        ''' binding puts an IHttpCookieContainerManager on the channel; otherwise GetProperty yields
        ''' Nothing.
        ''' </summary>
        Public Property CookieContainer() As System.Net.CookieContainer
            Get
                ' Reading InnerChannel goes through ClientBase's channel, so the query runs
                ' against the live channel's property bag rather than the binding description.
                Dim cookieContainerManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
                If (Not (cookieContainerManager) Is Nothing) Then
                    Return cookieContainerManager.CookieContainer
                Else
                    ' A missing manager is not an error on read. Callers get Nothing and must
                    ' check for it before adding cookies.
                    Return Nothing
                End If
            End Get
            Set
                ' The setter repeats the same lookup, because the manager is not cached in a
                ' field.
                Dim cookieContainerManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
                If (Not (cookieContainerManager) Is Nothing) Then
                    cookieContainerManager.CookieContainer = value
                Else
                    ' Unlike the getter, assignment cannot be silently ignored. A binding without
                    ' cookie support makes the setter throw, so the caller learns that the
                    ' assigned cookies would never be sent.
                    Throw New System.InvalidOperationException("Unable to set the CookieContainer. Please make sure the binding contains an HttpC"& _ 
                            "ookieContainerBindingElement.")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by OnGetDataCompleted once a GetDataAsync call finishes. The handler must read
        ''' the error and cancel flags from the event arguments before using the result.
        ''' </summary>
        Public Event GetDataCompleted As System.EventHandler(Of GetDataCompletedEventArgs)
        
        Public Event GetFeedXmlUTF7Completed As System.EventHandler(Of GetFeedXmlUTF7CompletedEventArgs)
        
        Public Event GetFeedXmlUTF8Completed As System.EventHandler(Of GetFeedXmlUTF8CompletedEventArgs)
        
        Public Event GetFeedXmlUnicodeCompleted As System.EventHandler(Of GetFeedXmlUnicodeCompletedEventArgs)
        
        Public Event GetFeedXmlUTF32Completed As System.EventHandler(Of GetFeedXmlUTF32CompletedEventArgs)
        
        Public Event GetFeedXmlStandardCompleted As System.EventHandler(Of GetFeedXmlStandardCompletedEventArgs)
        
        Public Event GetFeedXmlAsciiCompleted As System.EventHandler(Of GetFeedXmlAsciiCompletedEventArgs)
        
        Public Event GetfeedXMLCompleted As System.EventHandler(Of GetfeedXMLCompletedEventArgs)
        
        Public Event GetDataUsingDataContractCompleted As System.EventHandler(Of GetDataUsingDataContractCompletedEventArgs)
        
        ''' <summary>
        ''' Open and Close report only error, cancellation and user state, so they use the plain
        ''' AsyncCompletedEventArgs with no result payload.
        ''' </summary>
        Public Event OpenCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        Public Event CloseCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
        
        ''' <summary>
        ''' Hidden from the editor's member lists as an advanced member. It forwards straight to the
        ''' channel, so callers who use it must call EndGetData with the returned IAsyncResult
        ''' themselves.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetData(ByVal value As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetData
            Return MyBase.Channel.BeginGetData(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result passed in must be the IAsyncResult that BeginGetData returned. The string
        ''' comes back from the channel's EndInvoke.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetData(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetData
            Return MyBase.Channel.EndGetData(result)
        End Function
        
        ''' <summary>
        ''' Matches the BeginOperationDelegate shape that InvokeAsync needs. It unpacks the Object
        ''' array built in GetDataAsync and calls the typed Begin method through the IService1
        ''' interface, which is implemented by this class's own BeginGetData.
        ''' </summary>
        Private Function OnBeginGetData(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Option Strict forces this explicit unboxing. inValues(0) holds the boxed Integer
            ' that GetDataAsync put in the array, so the cast always matches.
            Dim value As Integer = CType(inValues(0),Integer)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetData(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Runs when the channel call completes. It turns the typed string into the Object array
        ''' that InvokeAsync stores as the completed event's Results.
        ''' </summary>
        Private Function OnEndGetData(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetData(result)
            ' The single-element array puts the return value at index 0. A null string from the
            ' service stays Nothing in that slot.
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' state is the InvokeAsyncCompletedEventArgs that ClientBase posts through
        ''' onGetDataCompletedDelegate.
        ''' </summary>
        Private Sub OnGetDataCompleted(ByVal state As Object)
            ' GetDataCompletedEvent is the hidden backing field of the GetDataCompleted event. It
            ' is Nothing when no handler is attached, and in that case the outcome, including any
            ' error, is dropped without a cast.
            If (Not (Me.GetDataCompletedEvent) Is Nothing) Then
                ' The cast is needed under Option Strict, because the callback signature only
                ' gives an Object.
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are handed unchanged to
                ' GetDataCompletedEventArgs. An exception from EndGetData reaches handlers here
                ' through Error instead of being thrown to the caller of GetDataAsync.
                RaiseEvent GetDataCompleted(Me, New GetDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Convenience overload: with no user state, handlers cannot tell apart overlapping GetData
        ''' calls by UserState.
        ''' </summary>
        Public Overloads Sub GetDataAsync(ByVal value As Integer)
            Me.GetDataAsync(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is passed to InvokeAsync and comes back as e.UserState, which lets a caller
        ''' match completions to requests when several GetDataAsync calls are in flight.
        ''' </summary>
        Public Overloads Sub GetDataAsync(ByVal value As Integer, ByVal userState As Object)
            ' The delegates are created lazily, so instances that never use GetDataAsync allocate
            ' nothing for it. After the first call the same three delegates are reused.
            If (Me.onBeginGetDataDelegate Is Nothing) Then
                Me.onBeginGetDataDelegate = AddressOf Me.OnBeginGetData
            End If
            If (Me.onEndGetDataDelegate Is Nothing) Then
                Me.onEndGetDataDelegate = AddressOf Me.OnEndGetData
            End If
            If (Me.onGetDataCompletedDelegate Is Nothing) Then
                Me.onGetDataCompletedDelegate = AddressOf Me.OnGetDataCompleted
            End If
            ' Worked trace for GetDataAsync(5): the array {5} goes to InvokeAsync, OnBeginGetData
            ' unboxes 5 and calls BeginGetData(5), and the channel sends operation "GetData" with
            ' args {5}. On completion, OnEndGetData wraps the reply in a one-element array, and
            ' OnGetDataCompleted raises GetDataCompleted with that array as Results.
            MyBase.InvokeAsync(Me.onBeginGetDataDelegate, New Object() {value}, Me.onEndGetDataDelegate, Me.onGetDataCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Same forwarding pattern as BeginGetData, but the argument is a string that goes through
        ''' as it is, including Nothing.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlUTF7(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF7
            Return MyBase.Channel.BeginGetFeedXmlUTF7(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlUTF7(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF7
            Return MyBase.Channel.EndGetFeedXmlUTF7(result)
        End Function
        
        ''' <summary>
        ''' CType on a null Object yields a null String, so a GetFeedXmlUTF7Async(Nothing) call
        ''' reaches the channel with a null argument instead of failing here.
        ''' </summary>
        Private Function OnBeginGetFeedXmlUTF7(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlUTF7(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The reply string from EndGetFeedXmlUTF7 becomes element 0 of the Results array that
        ''' GetFeedXmlUTF7CompletedEventArgs receives.
        ''' </summary>
        Private Function OnEndGetFeedXmlUTF7(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlUTF7(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' With no subscriber to GetFeedXmlUTF7Completed, the finished call's result and error are
        ''' discarded.
        ''' </summary>
        Private Sub OnGetFeedXmlUTF7Completed(ByVal state As Object)
            If (Not (Me.GetFeedXmlUTF7CompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlUTF7Completed(Me, New GetFeedXmlUTF7CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlUTF7Async(ByVal value As String)
            Me.GetFeedXmlUTF7Async(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' Each call builds a fresh one-element array, so concurrent calls do not share argument
        ''' storage; only the cached delegates are shared.
        ''' </summary>
        Public Overloads Sub GetFeedXmlUTF7Async(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlUTF7Delegate Is Nothing) Then
                Me.onBeginGetFeedXmlUTF7Delegate = AddressOf Me.OnBeginGetFeedXmlUTF7
            End If
            If (Me.onEndGetFeedXmlUTF7Delegate Is Nothing) Then
                Me.onEndGetFeedXmlUTF7Delegate = AddressOf Me.OnEndGetFeedXmlUTF7
            End If
            If (Me.onGetFeedXmlUTF7CompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlUTF7CompletedDelegate = AddressOf Me.OnGetFeedXmlUTF7Completed
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlUTF7Delegate, New Object() {value}, Me.onEndGetFeedXmlUTF7Delegate, Me.onGetFeedXmlUTF7CompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards to the channel's BeginGetFeedXmlUTF8. The operation name the channel uses is
        ''' "GetFeedXmlUTF8".
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlUTF8(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF8
            Return MyBase.Channel.BeginGetFeedXmlUTF8(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlUTF8(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF8
            Return MyBase.Channel.EndGetFeedXmlUTF8(result)
        End Function
        
        Private Function OnBeginGetFeedXmlUTF8(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlUTF8(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The End delegate runs on the completion path. Any exception thrown by EndGetFeedXmlUTF8
        ''' is caught by InvokeAsync and comes back as e.Error in OnGetFeedXmlUTF8Completed.
        ''' </summary>
        Private Function OnEndGetFeedXmlUTF8(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlUTF8(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetFeedXmlUTF8Completed(ByVal state As Object)
            If (Not (Me.GetFeedXmlUTF8CompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlUTF8Completed(Me, New GetFeedXmlUTF8CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlUTF8Async(ByVal value As String)
            Me.GetFeedXmlUTF8Async(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy setup as GetDataAsync. The three UTF8 delegate fields are filled together, and
        ''' from then on they are only read.
        ''' </summary>
        Public Overloads Sub GetFeedXmlUTF8Async(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlUTF8Delegate Is Nothing) Then
                Me.onBeginGetFeedXmlUTF8Delegate = AddressOf Me.OnBeginGetFeedXmlUTF8
            End If
            If (Me.onEndGetFeedXmlUTF8Delegate Is Nothing) Then
                Me.onEndGetFeedXmlUTF8Delegate = AddressOf Me.OnEndGetFeedXmlUTF8
            End If
            If (Me.onGetFeedXmlUTF8CompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlUTF8CompletedDelegate = AddressOf Me.OnGetFeedXmlUTF8Completed
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlUTF8Delegate, New Object() {value}, Me.onEndGetFeedXmlUTF8Delegate, Me.onGetFeedXmlUTF8CompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards to the channel call named "GetFeedXmlUnicode". The client sees only the
        ''' returned string.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlUnicode(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUnicode
            Return MyBase.Channel.BeginGetFeedXmlUnicode(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlUnicode(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUnicode
            Return MyBase.Channel.EndGetFeedXmlUnicode(result)
        End Function
        
        Private Function OnBeginGetFeedXmlUnicode(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlUnicode(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Packs the string result for InvokeAsync. Index 0 is the only slot that
        ''' GetFeedXmlUnicodeCompletedEventArgs receives in Results.
        ''' </summary>
        Private Function OnEndGetFeedXmlUnicode(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlUnicode(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetFeedXmlUnicodeCompleted(ByVal state As Object)
            If (Not (Me.GetFeedXmlUnicodeCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlUnicodeCompleted(Me, New GetFeedXmlUnicodeCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlUnicodeAsync(ByVal value As String)
            Me.GetFeedXmlUnicodeAsync(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' The single-argument overload lands here with userState Nothing.
        ''' </summary>
        Public Overloads Sub GetFeedXmlUnicodeAsync(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlUnicodeDelegate Is Nothing) Then
                Me.onBeginGetFeedXmlUnicodeDelegate = AddressOf Me.OnBeginGetFeedXmlUnicode
            End If
            If (Me.onEndGetFeedXmlUnicodeDelegate Is Nothing) Then
                Me.onEndGetFeedXmlUnicodeDelegate = AddressOf Me.OnEndGetFeedXmlUnicode
            End If
            If (Me.onGetFeedXmlUnicodeCompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlUnicodeCompletedDelegate = AddressOf Me.OnGetFeedXmlUnicodeCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlUnicodeDelegate, New Object() {value}, Me.onEndGetFeedXmlUnicodeDelegate, Me.onGetFeedXmlUnicodeCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards to the "GetFeedXmlUTF32" channel invocation. Callers using this directly must
        ''' pair it with EndGetFeedXmlUTF32.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlUTF32(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF32
            Return MyBase.Channel.BeginGetFeedXmlUTF32(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlUTF32(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF32
            Return MyBase.Channel.EndGetFeedXmlUTF32(result)
        End Function
        
        Private Function OnBeginGetFeedXmlUTF32(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlUTF32(value, callback, asyncState)
        End Function
        
        Private Function OnEndGetFeedXmlUTF32(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlUTF32(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' The raised event args carry e.Cancelled from InvokeAsync along with the result array, so
        ''' handlers should check it before reading the result.
        ''' </summary>
        Private Sub OnGetFeedXmlUTF32Completed(ByVal state As Object)
            If (Not (Me.GetFeedXmlUTF32CompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlUTF32Completed(Me, New GetFeedXmlUTF32CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlUTF32Async(ByVal value As String)
            Me.GetFeedXmlUTF32Async(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the UTF32 call without blocking. The return from this Sub does not mean the
        ''' request has completed.
        ''' </summary>
        Public Overloads Sub GetFeedXmlUTF32Async(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlUTF32Delegate Is Nothing) Then
                Me.onBeginGetFeedXmlUTF32Delegate = AddressOf Me.OnBeginGetFeedXmlUTF32
            End If
            If (Me.onEndGetFeedXmlUTF32Delegate Is Nothing) Then
                Me.onEndGetFeedXmlUTF32Delegate = AddressOf Me.OnEndGetFeedXmlUTF32
            End If
            If (Me.onGetFeedXmlUTF32CompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlUTF32CompletedDelegate = AddressOf Me.OnGetFeedXmlUTF32Completed
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlUTF32Delegate, New Object() {value}, Me.onEndGetFeedXmlUTF32Delegate, Me.onGetFeedXmlUTF32CompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards to the channel call named "GetFeedXmlStandard".
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlStandard(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlStandard
            Return MyBase.Channel.BeginGetFeedXmlStandard(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlStandard(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlStandard
            Return MyBase.Channel.EndGetFeedXmlStandard(result)
        End Function
        
        Private Function OnBeginGetFeedXmlStandard(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlStandard(value, callback, asyncState)
        End Function
        
        Private Function OnEndGetFeedXmlStandard(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlStandard(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' The completion handler follows the same null-subscriber check as the other operations
        ''' before casting state.
        ''' </summary>
        Private Sub OnGetFeedXmlStandardCompleted(ByVal state As Object)
            If (Not (Me.GetFeedXmlStandardCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlStandardCompleted(Me, New GetFeedXmlStandardCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlStandardAsync(ByVal value As String)
            Me.GetFeedXmlStandardAsync(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' Hands InvokeAsync the Standard-operation delegates and the boxed argument array.
        ''' </summary>
        Public Overloads Sub GetFeedXmlStandardAsync(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlStandardDelegate Is Nothing) Then
                Me.onBeginGetFeedXmlStandardDelegate = AddressOf Me.OnBeginGetFeedXmlStandard
            End If
            If (Me.onEndGetFeedXmlStandardDelegate Is Nothing) Then
                Me.onEndGetFeedXmlStandardDelegate = AddressOf Me.OnEndGetFeedXmlStandard
            End If
            If (Me.onGetFeedXmlStandardCompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlStandardCompletedDelegate = AddressOf Me.OnGetFeedXmlStandardCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlStandardDelegate, New Object() {value}, Me.onEndGetFeedXmlStandardDelegate, Me.onGetFeedXmlStandardCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards to the channel call named "GetFeedXmlAscii".
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetFeedXmlAscii(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlAscii
            Return MyBase.Channel.BeginGetFeedXmlAscii(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetFeedXmlAscii(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlAscii
            Return MyBase.Channel.EndGetFeedXmlAscii(result)
        End Function
        
        Private Function OnBeginGetFeedXmlAscii(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetFeedXmlAscii(value, callback, asyncState)
        End Function
        
        Private Function OnEndGetFeedXmlAscii(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetFeedXmlAscii(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' The cast to InvokeAsyncCompletedEventArgs runs only when a handler exists, so an
        ''' unsubscribed client never inspects the state object.
        ''' </summary>
        Private Sub OnGetFeedXmlAsciiCompleted(ByVal state As Object)
            If (Not (Me.GetFeedXmlAsciiCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetFeedXmlAsciiCompleted(Me, New GetFeedXmlAsciiCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetFeedXmlAsciiAsync(ByVal value As String)
            Me.GetFeedXmlAsciiAsync(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' The single-argument overload lands here with userState Nothing, and every call reuses
        ''' the same three Ascii delegates once they exist.
        ''' </summary>
        Public Overloads Sub GetFeedXmlAsciiAsync(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetFeedXmlAsciiDelegate Is Nothing) Then
                Me.onBeginGetFeedXmlAsciiDelegate = AddressOf Me.OnBeginGetFeedXmlAscii
            End If
            If (Me.onEndGetFeedXmlAsciiDelegate Is Nothing) Then
                Me.onEndGetFeedXmlAsciiDelegate = AddressOf Me.OnEndGetFeedXmlAscii
            End If
            If (Me.onGetFeedXmlAsciiCompletedDelegate Is Nothing) Then
                Me.onGetFeedXmlAsciiCompletedDelegate = AddressOf Me.OnGetFeedXmlAsciiCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetFeedXmlAsciiDelegate, New Object() {value}, Me.onEndGetFeedXmlAsciiDelegate, Me.onGetFeedXmlAsciiCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' The lower-case f in GetfeedXML is carried through to the operation name string in the
        ''' channel class. A change in casing here must be matched there and in the contract.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetfeedXML(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetfeedXML
            Return MyBase.Channel.BeginGetfeedXML(value, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetfeedXML(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetfeedXML
            Return MyBase.Channel.EndGetfeedXML(result)
        End Function
        
        Private Function OnBeginGetfeedXML(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim value As String = CType(inValues(0),String)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetfeedXML(value, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Same result packing as the other string operations: one reply string at index 0.
        ''' </summary>
        Private Function OnEndGetfeedXML(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As String = CType(Me,RssFeed.ServiceReference1.IService1).EndGetfeedXML(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetfeedXMLCompleted(ByVal state As Object)
            If (Not (Me.GetfeedXMLCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetfeedXMLCompleted(Me, New GetfeedXMLCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetfeedXMLAsync(ByVal value As String)
            Me.GetfeedXMLAsync(value, Nothing)
        End Sub
        
        ''' <summary>
        ''' Entry point for the GetfeedXML operation. Names of the delegates, handler and event all
        ''' follow that exact spelling.
        ''' </summary>
        Public Overloads Sub GetfeedXMLAsync(ByVal value As String, ByVal userState As Object)
            If (Me.onBeginGetfeedXMLDelegate Is Nothing) Then
                Me.onBeginGetfeedXMLDelegate = AddressOf Me.OnBeginGetfeedXML
            End If
            If (Me.onEndGetfeedXMLDelegate Is Nothing) Then
                Me.onEndGetfeedXMLDelegate = AddressOf Me.OnEndGetfeedXML
            End If
            If (Me.onGetfeedXMLCompletedDelegate Is Nothing) Then
                Me.onGetfeedXMLCompletedDelegate = AddressOf Me.OnGetfeedXMLCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetfeedXMLDelegate, New Object() {value}, Me.onEndGetfeedXMLDelegate, Me.onGetfeedXMLCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' The only operation that sends and returns a CompositeType instead of a primitive or
        ''' string.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function BeginGetDataUsingDataContract(ByVal composite As CompositeType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetDataUsingDataContract
            Return MyBase.Channel.BeginGetDataUsingDataContract(composite, callback, asyncState)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function EndGetDataUsingDataContract(ByVal result As System.IAsyncResult) As CompositeType Implements RssFeed.ServiceReference1.IService1.EndGetDataUsingDataContract
            Return MyBase.Channel.EndGetDataUsingDataContract(result)
        End Function
        
        ''' <summary>
        ''' inValues(0) is the CompositeType reference placed in the array by
        ''' GetDataUsingDataContractAsync. A Nothing composite passes through the cast unchanged.
        ''' </summary>
        Private Function OnBeginGetDataUsingDataContract(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim composite As CompositeType = CType(inValues(0),CompositeType)
            Return CType(Me,RssFeed.ServiceReference1.IService1).BeginGetDataUsingDataContract(composite, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The CompositeType returned by the service becomes element 0 of Results for
        ''' GetDataUsingDataContractCompletedEventArgs.
        ''' </summary>
        Private Function OnEndGetDataUsingDataContract(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As CompositeType = CType(Me,RssFeed.ServiceReference1.IService1).EndGetDataUsingDataContract(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetDataUsingDataContractCompleted(ByVal state As Object)
            If (Not (Me.GetDataUsingDataContractCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent GetDataUsingDataContractCompleted(Me, New GetDataUsingDataContractCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetDataUsingDataContractAsync(ByVal composite As CompositeType)
            Me.GetDataUsingDataContractAsync(composite, Nothing)
        End Sub
        
        ''' <summary>
        ''' Boxes the composite into a one-element array like the string operations. Serialising it
        ''' is left to the channel call.
        ''' </summary>
        Public Overloads Sub GetDataUsingDataContractAsync(ByVal composite As CompositeType, ByVal userState As Object)
            If (Me.onBeginGetDataUsingDataContractDelegate Is Nothing) Then
                Me.onBeginGetDataUsingDataContractDelegate = AddressOf Me.OnBeginGetDataUsingDataContract
            End If
            If (Me.onEndGetDataUsingDataContractDelegate Is Nothing) Then
                Me.onEndGetDataUsingDataContractDelegate = AddressOf Me.OnEndGetDataUsingDataContract
            End If
            If (Me.onGetDataUsingDataContractCompletedDelegate Is Nothing) Then
                Me.onGetDataUsingDataContractCompletedDelegate = AddressOf Me.OnGetDataUsingDataContractCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetDataUsingDataContractDelegate, New Object() {composite}, Me.onEndGetDataUsingDataContractDelegate, Me.onGetDataUsingDataContractCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Open takes no arguments, so inValues is ignored; OpenAsync passes Nothing for it. The
        ''' call goes through ICommunicationObject, which ClientBase implements, so the client's own
        ''' open logic runs.
        ''' </summary>
        Private Function OnBeginOpen(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return CType(Me,System.ServiceModel.ICommunicationObject).BeginOpen(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndOpen rethrows any failure from opening, which InvokeAsync then reports as e.Error.
        ''' </summary>
        Private Function OnEndOpen(ByVal result As System.IAsyncResult) As Object()
            CType(Me,System.ServiceModel.ICommunicationObject).EndOpen(result)
            ' Returning Nothing is valid because OpenCompleted carries no Results.
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Raises OpenCompleted only when a handler is attached, passing through error,
        ''' cancellation and user state.
        ''' </summary>
        Private Sub OnOpenCompleted(ByVal state As Object)
            If (Not (Me.OpenCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent OpenCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub OpenAsync()
            Me.OpenAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Opening asynchronously lets a caller establish the channel before the first operation
        ''' call without blocking the calling thread.
        ''' </summary>
        Public Overloads Sub OpenAsync(ByVal userState As Object)
            If (Me.onBeginOpenDelegate Is Nothing) Then
                Me.onBeginOpenDelegate = AddressOf Me.OnBeginOpen
            End If
            If (Me.onEndOpenDelegate Is Nothing) Then
                Me.onEndOpenDelegate = AddressOf Me.OnEndOpen
            End If
            If (Me.onOpenCompletedDelegate Is Nothing) Then
                Me.onOpenCompletedDelegate = AddressOf Me.OnOpenCompleted
            End If
            ' Nothing is passed as the argument array because OnBeginOpen never reads it.
            MyBase.InvokeAsync(Me.onBeginOpenDelegate, Nothing, Me.onEndOpenDelegate, Me.onOpenCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' Starts a graceful close through ICommunicationObject. Like OnBeginOpen, it ignores
        ''' inValues, which CloseAsync passes as Nothing.
        ''' </summary>
        Private Function OnBeginClose(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return CType(Me,System.ServiceModel.ICommunicationObject).BeginClose(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndClose surfaces any failure from closing. The Nothing return matches the result-less
        ''' CloseCompleted event.
        ''' </summary>
        Private Function OnEndClose(ByVal result As System.IAsyncResult) As Object()
            CType(Me,System.ServiceModel.ICommunicationObject).EndClose(result)
            Return Nothing
        End Function
        
        ''' <summary>
        ''' The same subscriber check as OnOpenCompleted. CloseCompleted tells handlers whether the
        ''' close failed or was cancelled.
        ''' </summary>
        Private Sub OnCloseCompleted(ByVal state As Object)
            If (Not (Me.CloseCompletedEvent) Is Nothing) Then
                Dim e As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).InvokeAsyncCompletedEventArgs)
                RaiseEvent CloseCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub CloseAsync()
            Me.CloseAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the same InvokeAsync pipeline as the operations, so CloseCompleted is posted
        ''' through the same AsyncOperation mechanism.
        ''' </summary>
        Public Overloads Sub CloseAsync(ByVal userState As Object)
            If (Me.onBeginCloseDelegate Is Nothing) Then
                Me.onBeginCloseDelegate = AddressOf Me.OnBeginClose
            End If
            If (Me.onEndCloseDelegate Is Nothing) Then
                Me.onEndCloseDelegate = AddressOf Me.OnEndClose
            End If
            If (Me.onCloseCompletedDelegate Is Nothing) Then
                Me.onCloseCompletedDelegate = AddressOf Me.OnCloseCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginCloseDelegate, Nothing, Me.onEndCloseDelegate, Me.onCloseCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' ClientBase calls this override when it builds the channel behind MyBase.Channel.
        ''' Returning Service1ClientChannel makes every Begin/End call above go through the
        ''' name-based invocations below.
        ''' </summary>
        Protected Overrides Function CreateChannel() As RssFeed.ServiceReference1.IService1
            Return New Service1ClientChannel(Me)
        End Function
        
        ''' <summary>
        ''' Implements IService1 on top of ChannelBase by calling BeginInvoke and EndInvoke with the
        ''' operation's name string. Each name must match an operation of the IService1 contract, or
        ''' the invocation cannot find it.
        ''' </summary>
        Private Class Service1ClientChannel
            
            Inherits System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1).ChannelBase(Of RssFeed.ServiceReference1.IService1)
            Implements RssFeed.ServiceReference1.IService1
            
            ''' <summary>
            ''' The channel is tied to the client that created it. ChannelBase uses that client to
            ''' reach the underlying channel.
            ''' </summary>
            Public Sub New(ByVal client As System.ServiceModel.ClientBase(Of RssFeed.ServiceReference1.IService1))
                MyBase.New(client)
            End Sub
            
            ''' <summary>
            ''' One-parameter operations pack their argument into an array whose order matches the
            ''' contract's parameter list.
            ''' </summary>
            Public Function BeginGetData(ByVal value As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetData
                ' In Visual Basic the bound is the upper index, so _args(0) creates an array of
                ' length 1 holding the single argument.
                Dim _args(0) As Object
                _args(0) = value
                ' The callback and asyncState given here are the ones InvokeAsync supplied, so
                ' completion flows back into ClientBase's pipeline.
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetData", _args, callback, asyncState)
                Return _result
            End Function
            
            Public Function EndGetData(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetData
                ' _args(-1) creates an empty array, because GetData has no out or ByRef parameters
                ' for EndInvoke to fill.
                Dim _args(-1) As Object
                ' EndInvoke returns the reply as Object. The explicit cast to String is needed
                ' under Option Strict.
                Dim _result As String = CType(MyBase.EndInvoke("GetData", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Same one-argument packing as BeginGetData, with a string value and the operation
            ''' name "GetFeedXmlUTF7".
            ''' </summary>
            Public Function BeginGetFeedXmlUTF7(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF7
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlUTF7", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' An empty argument array again, since only the return value comes back from this
            ''' operation.
            ''' </summary>
            Public Function EndGetFeedXmlUTF7(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF7
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlUTF7", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Sends the string under the operation name "GetFeedXmlUTF8".
            ''' </summary>
            Public Function BeginGetFeedXmlUTF8(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF8
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlUTF8", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' Completes "GetFeedXmlUTF8" and casts the returned Object to String.
            ''' </summary>
            Public Function EndGetFeedXmlUTF8(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF8
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlUTF8", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Sends the string under the operation name "GetFeedXmlUnicode".
            ''' </summary>
            Public Function BeginGetFeedXmlUnicode(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUnicode
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlUnicode", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' The name passed to EndInvoke must be the same one used in the matching BeginInvoke.
            ''' </summary>
            Public Function EndGetFeedXmlUnicode(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUnicode
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlUnicode", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Sends the string under the operation name "GetFeedXmlUTF32".
            ''' </summary>
            Public Function BeginGetFeedXmlUTF32(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlUTF32
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlUTF32", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' Completes "GetFeedXmlUTF32"; a failure in the call is rethrown from EndInvoke here.
            ''' </summary>
            Public Function EndGetFeedXmlUTF32(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlUTF32
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlUTF32", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Sends the string under the operation name "GetFeedXmlStandard".
            ''' </summary>
            Public Function BeginGetFeedXmlStandard(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlStandard
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlStandard", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' Completes "GetFeedXmlStandard" and casts the reply to String.
            ''' </summary>
            Public Function EndGetFeedXmlStandard(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlStandard
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlStandard", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' Sends the string under the operation name "GetFeedXmlAscii".
            ''' </summary>
            Public Function BeginGetFeedXmlAscii(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetFeedXmlAscii
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetFeedXmlAscii", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' Completes "GetFeedXmlAscii" with an empty out-argument array.
            ''' </summary>
            Public Function EndGetFeedXmlAscii(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetFeedXmlAscii
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetFeedXmlAscii", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' The name "GetfeedXML" keeps the lower-case f, matching the method names on the
            ''' client class.
            ''' </summary>
            Public Function BeginGetfeedXML(ByVal value As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetfeedXML
                Dim _args(0) As Object
                _args(0) = value
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetfeedXML", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' Completes "GetfeedXML" and casts the reply to String.
            ''' </summary>
            Public Function EndGetfeedXML(ByVal result As System.IAsyncResult) As String Implements RssFeed.ServiceReference1.IService1.EndGetfeedXML
                Dim _args(-1) As Object
                Dim _result As String = CType(MyBase.EndInvoke("GetfeedXML", _args, result),String)
                Return _result
            End Function
            
            ''' <summary>
            ''' The CompositeType reference is placed as the single argument for the
            ''' "GetDataUsingDataContract" operation.
            ''' </summary>
            Public Function BeginGetDataUsingDataContract(ByVal composite As CompositeType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements RssFeed.ServiceReference1.IService1.BeginGetDataUsingDataContract
                Dim _args(0) As Object
                _args(0) = composite
                Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetDataUsingDataContract", _args, callback, asyncState)
                Return _result
            End Function
            
            ''' <summary>
            ''' The reply is cast to CompositeType. A reply of any other type would make this CType
            ''' throw InvalidCastException.
            ''' </summary>
            Public Function EndGetDataUsingDataContract(ByVal result As System.IAsyncResult) As CompositeType Implements RssFeed.ServiceReference1.IService1.EndGetDataUsingDataContract
                Dim _args(-1) As Object
                Dim _result As CompositeType = CType(MyBase.EndInvoke("GetDataUsingDataContract", _args, result),CompositeType)
                Return _result
            End Function
        End Class
    End Class
End Namespace
