' Hosts a browser panel that stacks one MainPage feed control per entry in the setup's ColSetup
' list and sizes it to the browser window. The constructor builds the panels through start, then
' resizecontrols shares the vertical space among them whenever a panel changes state or the host
' resizes. The panel width is kept in currentwidht and saved to isolated storage under a key
' derived from the download file, so the next load restores it. Dominmax switches between the full
' panel and a narrow strip, and the size buttons change the width in 75-pixel steps.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Browser
Imports System.IO.IsolatedStorage
Partial Public Class rssmenu

    ''' <summary>
    ''' Replaced by the instance passed to the constructor before start reads it.
    ''' </summary>
    Private setupFile As New ClsSetup
    ''' <summary>
    ''' Holds the feed controls in ColSetup order, so index i here matches ColSetup(i) and each
    ''' control's mainindex.
    ''' </summary>
    Private lstMain As New List(Of MainPage)
    Private RefFile As String
    Private ClsState As ClsStateItems
    ''' <summary>
    ''' The loading flag stays True while start runs, so statechange events raised while the panels
    ''' are built do not start a layout pass.
    ''' </summary>
    Public Sub New(ByVal TmpsetupFile As ClsSetup, ByVal tmpState As ClsStateItems, ByVal TheDownloadFile As String)

        InitializeComponent()
        ClsState = tmpState
        ' The setting key for the saved width comes from the download file, so each feed file
        ' keeps its own width.
        RefFile = FeedTextHelpers.getnameHistoryfile(TheDownloadFile)

        setupFile = TmpsetupFile
        loading = True
        start()
        ' The handler is added only after start has built lstMain, because resizecontrols indexes
        ' into that list.
        AddHandler Application.Current.Host.Content.Resized, AddressOf Content_Resized
        loading = False
    End Sub

    ''' <summary>
    ''' Re-runs the layout for the panel that was opened last, or does the default pass when
    ''' LastOpened is still -1.
    ''' </summary>
    Public Sub Content_Resized(ByVal sender As System.Object, ByVal a As System.EventArgs)
        resizecontrols(LastOpened)

    End Sub
    ''' <summary>
    ''' Setting the width also writes it to isolated storage under RefFile, so each assignment
    ''' outlives the session.
    ''' </summary>
    Public Property currentwidht() As Integer
        Get
            Return _currentwidht
        End Get
        Set(ByVal value As Integer)
            _currentwidht = value
            IsoSettings.Savesetting(RefFile, value.ToString)
        End Set
    End Property
    Private _currentwidht As Integer
    Dim startpage As String
    Dim loading As Boolean
    Public Sub start()
        ' A saved width takes priority over the width in the setup; the defaults of 400 and 350
        ' apply only when the value is "0".
        If IsoSettings.SettingExists(RefFile) = True Then

            setupFile.Width = IsoSettings.GetSetting(RefFile)
        End If
        If setupFile.Width = "0" Then
            setupFile.Width = "400"
        End If
        If setupFile.MinimumHeightItem = "0" Then
            setupFile.MinimumHeightItem = "350"
        End If
        If setupFile.StartPage <> "" Then
            imghome.Visibility = Windows.Visibility.Visible
            hpStart.Visibility = Windows.Visibility.Visible
            startpage = setupFile.StartPage

        Else
            imghome.Visibility = Windows.Visibility.Collapsed
            hpStart.Visibility = Windows.Visibility.Collapsed
        End If
        If setupFile.FrameBackground <> "" Then

            Try
                StackBasic.Background = New SolidColorBrush(ColorName.GetColorFromString(setupFile.FrameBackground))
            Catch ex As Exception


            End Try

        End If
        ' Assigning currentwidht here also saves the width, even when it only came from the setup.
        currentwidht = setupFile.Width
        setWidthControl(setupFile.Width)
        For i As Integer = 0 To setupFile.ColSetup.Count - 1
            ' Each feed control shares ClsState, is 20 pixels narrower than the host width, and
            ' reports its index back through statechange.
            Dim obj As New MainPage(ClsState)
            obj.SetParameters(setupFile.ColSetup(i))
            obj.mainindex = i
            obj.WidthHost = setupFile.Width
            obj.Width = setupFile.Width - 20
            obj.HorizontalAlignment = Windows.HorizontalAlignment.Left
            obj.Margin = New Thickness(3)
            StackBasic.Children.Add(obj)
            lstMain.Add(obj)
            AddHandler obj.statechange, AddressOf statechange
        Next
        resizecontrols(-1)

    End Sub
    ''' <summary>
    ''' -1 means that no panel has changed state yet.
    ''' </summary>
    Dim LastOpened As Integer = -1
    Public Sub statechange(ByVal state As controlstate, ByVal mainIndex As Integer)
        If loading = True Then
            Exit Sub
        End If
        LastOpened = mainIndex
        lstMain(mainIndex).StateCurrent = state
        resizecontrols(mainIndex)
    End Sub

    Public Sub ReadStatus()
    End Sub
    ''' <summary>
    ''' ActiveElement is the panel the user just toggled, or -1 when the layout is only being
    ''' refreshed. In fit-to-page mode with -1, the first maximized panel is treated as the active
    ''' one so that it is kept open.
    ''' </summary>
    Public Sub resizecontrols(ByVal ActiveElement As Integer)

        If ActiveElement = -1 Then
            If setupFile.FitToPage = True Then
                For i As Integer = 0 To setupFile.ColSetup.Count - 1
                    If lstMain(i).StateCurrent = controlstate.MaxState Then
                        ActiveElement = i
                        Exit For
                    End If
                Next
            End If
        End If
        ' With a window 800 high, the control is 765 high, the stack is 725 high, and 720 remains
        ' to share out.
        Height = ScreenHeight() - 15 - 20
        Dim svalue As Integer = ScreenHeight() - 30 - 30 - 15
        If svalue > 0 Then
            StackBasic.Height = svalue
        End If
        svalue = svalue - 5
        If setupFile.MinimumHeightItem = 0 Then
            setupFile.MinimumHeightItem = 200
        End If
        If setupFile.FitToPage = True Then

            ' Each pass splits the free height evenly among panels that are not minimized. A
            ' minimized panel uses its height plus twice its left margin, and each open panel has
            ' 8 pixels reserved. Example: 720 free, two minimized panels of 30 with margin 3 (72),
            ' and two open panels (16) give (720-72-16)/2 = 316 each.
            Do
                Dim itemstate As Integer = 0
                Dim itemmax As Integer = 0
                Dim currentpos As Integer = 0
                Dim newpos As Integer
                Dim newmax As Integer
                For i As Integer = 0 To setupFile.ColSetup.Count - 1
                    If lstMain(i).StateCurrent = controlstate.Minstate Then
                        currentpos = currentpos + lstMain(i).Height + CInt(lstMain(i).Margin.Left) * 2
                    Else
                        itemstate = itemstate + 1
                        itemmax = itemmax + 8

                    End If
                Next
                If itemstate = 0 Then
                    Exit Sub
                End If
                newpos = svalue - currentpos - itemmax
                newmax = newpos / itemstate
                ' If the even share is below the minimum item height and more than one panel is
                ' open, the last maximized panel other than the active one is minimized, and the
                ' loop measures again. With a minimum of 350, the 316 from the example triggers
                ' this, and the next pass gives the one remaining panel the whole space.
                If itemstate > 1 And newmax < setupFile.MinimumHeightItem Then
                    For i As Integer = setupFile.ColSetup.Count - 1 To 0 Step -1
                        If i <> ActiveElement And lstMain(i).StateCurrent = controlstate.MaxState Then
                            lstMain(i).StateCurrent = controlstate.Minstate
                            lstMain(i).SetState(controlstate.Minstate, True)
                            Exit For
                        End If

                    Next
                Else

                    For i As Integer = 0 To setupFile.ColSetup.Count - 1
                        If lstMain(i).StateCurrent = controlstate.MaxState Then
                            lstMain(i).HeightTarget = newmax
                            lstMain(i).setheight()
                            lstMain(i).StateCurrent = controlstate.MaxState
                            ' A feed is loaded only when its panel first receives height.
                            If lstMain(i).FeedLoaded = False Then
                                lstMain(i).Load()
                            End If

                        Else
                            lstMain(i).StateCurrent = controlstate.Minstate
                        End If
                    Next
                    Exit Do
                End If
            Loop
        Else
            Dim height As Integer
            height = ScreenHeight() - 75
            ' Outside fit-to-page mode the stack sizes to its content, and only one panel is shown
            ' at a time.
            StackBasic.Height = Double.NaN

            If ActiveElement = -1 Then
                For i As Integer = 0 To setupFile.ColSetup.Count - 1
                    lstMain(i).StateCurrent = controlstate.Minstate
                    lstMain(i).SetState(controlstate.Minstate, False)

                Next
            Else
                ' When the active panel has just been minimized, every panel returns to a visible,
                ' minimized header.
                If lstMain(ActiveElement).StateCurrent = controlstate.Minstate Then

                    For i As Integer = 0 To setupFile.ColSetup.Count - 1
                        lstMain(i).StateCurrent = controlstate.Minstate
                        lstMain(i).SetState(controlstate.Minstate, False)
                        lstMain(i).Visibility = Windows.Visibility.Visible
                    Next
                Else
                    For i As Integer = 0 To setupFile.ColSetup.Count - 1
                        If i <> ActiveElement Then

                            ' The panels that are not active are hidden and set to zero height,
                            ' and the active panel receives the window height less 95.
                            lstMain(i).Height = 0
                            lstMain(i).Visibility = Windows.Visibility.Collapsed
                            lstMain(i).HeightTarget = 0
                            lstMain(i).setheight()
                        Else
                            lstMain(i).Visibility = Windows.Visibility.Visible
                            lstMain(i).HeightTarget = height - 20
                            lstMain(i).setmaxHeight(StackBasic.Height)
                            lstMain(i).StateCurrent = controlstate.MaxState
                            If lstMain(i).FeedLoaded = False Then
                                lstMain(i).Load()
                            End If
                            lstMain(i).setheight()
                            lstMain(i).updateLayoutScreen()
                        End If
                    Next
                End If
            End If


        End If
    End Sub
    ''' <summary>
    ''' Resizes both the HTML element with id "host" and this control. A failure is ignored, and a
    ''' failure before the last line leaves Me.Width unchanged.
    ''' </summary>
    Private Sub setWidthControl(ByVal width As Integer)
        Try
            Dim document As HtmlDocument = HtmlPage.Document
            Dim theElement As HtmlElement = document.GetElementById("host")

            theElement.SetAttribute("width", (width).ToString())
            Me.Width = width
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Browsers whose name contains "Netscape" report window.innerHeight, and the others report
    ''' body.clientHeight. Any failure returns 0, which makes the layout heights negative.
    ''' </summary>
    Public Function ScreenHeight() As Integer
        Dim h As Integer
        Try
            If HtmlPage.BrowserInformation.Name.Contains("Netscape") Then
                h = CInt((HtmlPage.Window.GetProperty("innerHeight")))
            Else
                h = CInt((HtmlPage.Document.Body.GetProperty("clientHeight")))
            End If
        Catch
        End Try
        Return h
    End Function

    Private Sub rssmenu_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    ''' <summary>
    ''' Uses the same browser test as ScreenHeight and returns 0 on failure.
    ''' </summary>
    Public Function ScreenWidth() As Integer
        Dim w As Integer
        Try
            If HtmlPage.BrowserInformation.Name.Contains("Netscape") Then
                w = CInt((HtmlPage.Window.GetProperty("innerWidth")))
            Else
                w = CInt((HtmlPage.Document.Body.GetProperty("clientWidth")))
            End If
        Catch
        End Try
        Return w
    End Function
    Private Sub hpSmaller_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpSmaller.Click
        smaller()
    End Sub
    ''' <summary>
    ''' Narrows the panel by 75 pixels. Below 100 it collapses the panel to the strip and stores
    ''' 300, so reopening starts at that width. For example, 150 becomes 75, which collapses the
    ''' panel and saves 300.
    ''' </summary>
    Public Sub smaller()
        currentwidht = currentwidht - 75
        If currentwidht < 100 Then
            Dominmax()
            currentwidht = 300
        Else
            resizecontrolonthefly()

        End If


    End Sub

    Private Sub Smaller_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles hpSmaller.MouseLeftButtonDown
    End Sub

    Private Sub hpBigger_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpBigger.Click
        biggger()
    End Sub
    ''' <summary>
    ''' Widens the panel by 75 pixels with no upper limit, and the new width is saved.
    ''' </summary>
    Public Sub biggger()
        currentwidht = currentwidht + 75

        resizecontrolonthefly()
    End Sub
    ''' <summary>
    ''' Each feed control is 35 pixels narrower than this control and also receives the raw width
    ''' through setwidth2.
    ''' </summary>
    Public Sub resizecontrolonthefly()
        setWidthControl(currentwidht)
        For i As Integer = 0 To setupFile.ColSetup.Count - 1
            lstMain(i).Width = Me.Width - 35
            lstMain(i).setwidth2(currentwidht)

        Next
    End Sub

    ''' <summary>
    ''' True while the full panel is shown, and False while only the narrow strip is shown.
    ''' </summary>
    Private Normalstate As Boolean = True

    ''' <summary>
    ''' Collapsing shows a 20-pixel column with the open image and hides the feeds and size buttons,
    ''' leaving the host 25 pixels wide. Restoring reverses this and raises the saved width to at
    ''' least 200.
    ''' </summary>
    Public Sub Dominmax()
        If Normalstate = True Then
            c1.Width = New GridLength(20)
            hpBigger.Visibility = Windows.Visibility.Collapsed
            hpSmaller.Visibility = Windows.Visibility.Collapsed
            imgopen.Visibility = Windows.Visibility.Visible
            For i As Integer = 0 To setupFile.ColSetup.Count - 1
                lstMain(i).Visibility = Windows.Visibility.Collapsed
            Next
            setWidthControl(25)
            Normalstate = False
        Else
            hpBigger.Visibility = Windows.Visibility.Visible
            hpSmaller.Visibility = Windows.Visibility.Visible
            imgopen.Visibility = Windows.Visibility.Collapsed
            For i As Integer = 0 To setupFile.ColSetup.Count - 1
                lstMain(i).Visibility = Windows.Visibility.Visible
            Next
            If currentwidht < 200 Then currentwidht = 200
            setWidthControl(currentwidht)
            resizecontrolonthefly()
            c1.Width = New GridLength(0)
            Normalstate = True
        End If
    End Sub

    Private Sub imgopen_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgopen.MouseLeftButtonDown
        Dominmax()
    End Sub

    ''' <summary>
    ''' Points the src of the HTML element with id "webalbatross" at the configured start page, and
    ''' ignores any failure.
    ''' </summary>
    Private Sub hpStart_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpStart.Click
        Try
            Dim document As HtmlDocument = HtmlPage.Document
            Dim theElement As HtmlElement = document.GetElementById("webalbatross")

            theElement.SetAttribute("src", startpage)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub imgclose_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgclose.MouseLeftButtonDown
        Dominmax()
    End Sub

    ''' <summary>
    ''' Any click on the collapsed strip restores the full panel.
    ''' </summary>
    Private Sub StackBasic_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles StackBasic.MouseLeftButtonDown
        If Normalstate = False Then
            Dominmax()
        End If

    End Sub

    Private Sub imgBigger_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgBigger.MouseLeftButtonDown
        biggger()
    End Sub

    Private Sub imgSmall_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgSmall.MouseLeftButtonDown
        smaller()
    End Sub
End Class
