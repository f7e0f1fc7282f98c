Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media.Animation
Imports System.Windows.Browser

Partial Public Class App
    Inherits Application

    Dim TheDownloadFile As String
    Public ClsState As New ClsStateItems

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Sub startDownload(FileNameDownload As String)
        ' Kept so the menu page receives the setup file's address.
        TheDownloadFile = FileNameDownload
        Dim client = New System.Net.WebClient()
        AddHandler client.DownloadStringCompleted, AddressOf DownloadCompleted
        client.DownloadStringAsync(New Uri(FileNameDownload))
    End Sub
    Sub DownloadCompleted(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)
        Try
            Me.ClsState = New ClsStateItems("State", SourceXML.localFile)
            ' If the download failed, reading e.Result throws and the empty page is shown with the error.
            Dim s As New ClsSetup(e.Result, SourceXML.XMLString)
            If Not s.FrameLayout Then
                Me.RootVisual = New MainPage(s, Me.ClsState)
            Else
                Me.RootVisual = New rssmenu(s, Me.ClsState, TheDownloadFile)
            End If
        Catch ex As Exception
            Me.RootVisual = New blanco
            MessageBox.Show(ex.Message)

        End Try
    End Sub
    Function ReplaceIS(txt As String) As String
        ' For example "a&#61b" becomes "a=b".
        Return txt.Replace("&#61", "=")
    End Function
    Private Sub Application_Startup(ByVal o As Object, ByVal e As StartupEventArgs) Handles Me.Startup

        If Not IsNothing(e.InitParams.Keys) Then
            For Each k As String In e.InitParams.Keys
                ' Keys are stored upper-cased so the lookups below match any casing of the
                ' start-up parameter names.
                Resources.Add(k.ToUpper, (ReplaceIS(e.InitParams(k))))
            Next
        End If


        Me.ClsState = New ClsStateItems("State", SourceXML.localFile)
        ' Order of precedence: FEEDURL in the query string, then a FEEDURL start-up parameter,
        ' then an XML setup file, otherwise an empty page.
        If HtmlPage.Document.QueryString.ContainsKey("FEEDURL") Then
            Dim rssfeed As String = HtmlPage.Document.QueryString("FEEDURL")
            ' True marks a feed taken from the query string.
            Me.RootVisual = New MainPage(rssfeed, True, Me.ClsState)
        ElseIf Application.Current.Resources.Contains("FEEDURL") Then
            Me.RootVisual = New MainPage(Application.Current.Resources("FEEDURL").ToString, False, Me.ClsState)
        ElseIf Application.Current.Resources.Contains("XML") Then
            startDownload(Application.Current.Resources("XML").ToString)
        Else
            Me.RootVisual = New blanco

        End If
    End Sub

    Private Sub Application_Exit(ByVal o As Object, ByVal e As EventArgs) Handles Me.Exit

    End Sub

	Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles Me.UnhandledException
		' If the app is running outside of the debugger then report the exception using
		' the browser's exception mechanism. On IE this will display it a yellow alert 
		' icon in the status bar and Firefox will display a script error.
		If Not System.Diagnostics.Debugger.IsAttached Then

			' NOTE: This will allow the application to continue running after an exception has been thrown
			' but not handled. 
			' For production applications this error handling should be replaced with something that will 
			' report the error to the website and stop the application.
			e.Handled = True

			' The report is queued on the dispatcher; setting Handled above keeps the application
			' running.
			Deployment.Current.Dispatcher.BeginInvoke(New Action(Of ApplicationUnhandledExceptionEventArgs)(AddressOf ReportErrorToDOM), e)

		End If
	End Sub

	Private Sub ReportErrorToDOM(ByVal e As ApplicationUnhandledExceptionEventArgs)
		Try
			Dim errorMsg As String = e.ExceptionObject.Message + e.ExceptionObject.StackTrace
			' Double quotes become single quotes and line breaks become the two characters \n, so
			' the message stays inside the one JavaScript string literal passed to Eval.
			errorMsg = errorMsg.Replace(""""c, "'"c).Replace(ControlChars.CrLf, "\n")

			System.Windows.Browser.HtmlPage.Window.Eval("throw new Error(""Unhandled Error in Silverlight Application " + errorMsg + """);")
		Catch
		End Try
	End Sub

End Class
