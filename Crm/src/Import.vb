' Loads an exported XML file into a DataSet and hands each table to the matching entity class's
' ImportDataView. CleanName normalises table names by stripping digits and upper-casing, so
' "Favorites1" maps to "FAVORITES". Tables are processed in the DataSet's order. An unknown name
' is shown in a message box and skipped. Import returns True only when every table has been passed
' on, and False if reading the file or any ImportDataView call throws.
Imports System.Xml

Public Class Import
    Public Function [Import](ByVal XmlFile As String) As Boolean
        Dim ds As DataSet
        Dim i As Integer
        Dim oViewTest As ClsClouds
        Dim oView As ClsFavorites
        Dim oViewGroup As ClsGroups
        Dim oViewMap As ClsMap
        Dim oViewMultipleLink As ClsMultipleLink
        Dim oViewMultipleLink_To_Link As ClsMultipleLink_To_Link
        Dim oViewMultipleSearch As ClsMultipleSearch
        Dim oViewMultipleSearch_To_Search As ClsMultipleSearch_To_Search
        Dim oViewRssFeed As ClsRssFeed
        Dim oViewSearchRobots As ClsSearchRobots
        Dim oViewWindowsProgram As ClsWindowsProgram
        Dim oViewSearch As ClsSearch
        Dim oViewMultipleSearchToSearch As ClsMultipleSearch_To_Search
        Dim msg As String

        Try


            ds = New DataSet
            Dim settings As New XmlReaderSettings
            ' DTDs are refused and no resolver is set, so the reader does not fetch external
            ' documents while parsing.
            settings.DtdProcessing = DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            Using reader As XmlReader = XmlReader.Create(XmlFile, settings)
                ' Each table of the resulting DataSet is passed on as its DefaultView.
                ds.ReadXml(reader)
            End Using
            For i = 0 To ds.Tables.Count - 1
                ' The case labels are upper-case because CleanName upper-cases the table name
                ' before the comparison.
                Select Case CleanName(ds.Tables(i).TableName)
                    Case "Clouds".ToUpper
                        oViewTest = New ClsClouds
                        oViewTest.ImportDataView(ds.Tables(i).DefaultView)
                    Case "Favorites".ToUpper
                        oView = New ClsFavorites
                        oView.ImportDataView(ds.Tables(i).DefaultView)
                    Case "Groups".ToUpper
                        oViewGroup = New ClsGroups
                        oViewGroup.ImportDataView(ds.Tables(i).DefaultView)
                    Case "Map".ToUpper
                        oViewMap = New ClsMap
                        oViewMap.ImportDataView(ds.Tables(i).DefaultView)
                    Case "MultipleLink".ToUpper
                        oViewMultipleLink = New ClsMultipleLink
                        oViewMultipleLink.ImportDataView(ds.Tables(i).DefaultView)
                    Case "MultipleLink_To_Link".ToUpper
                        oViewMultipleLink_To_Link = New ClsMultipleLink_To_Link
                        oViewMultipleLink_To_Link.ImportDataView(ds.Tables(i).DefaultView)
                    Case "MultipleSearch".ToUpper
                        oViewMultipleSearch = New ClsMultipleSearch
                        oViewMultipleSearch.ImportDataView(ds.Tables(i).DefaultView)
                    Case "MultipleSearch_To_Search".ToUpper
                        oViewMultipleSearch_To_Search = New ClsMultipleSearch_To_Search
                        oViewMultipleSearch_To_Search.ImportDataView(ds.Tables(i).DefaultView)
                    Case "RssFeed".ToUpper
                        oViewRssFeed = New ClsRssFeed
                        oViewRssFeed.ImportDataView(ds.Tables(i).DefaultView)
                    Case "SearchRobots".ToUpper
                        oViewSearchRobots = New ClsSearchRobots
                        oViewSearchRobots.ImportDataView(ds.Tables(i).DefaultView)
                    Case "WindowsProgram".ToUpper
                        oViewWindowsProgram = New ClsWindowsProgram
                        oViewWindowsProgram.ImportDataView(ds.Tables(i).DefaultView)
                    Case "Search".ToUpper
                        oViewSearch = New ClsSearch
                        oViewSearch.ImportDataView(ds.Tables(i).DefaultView)
                    Case "MultipleSearch_To_Search".ToUpper
                        oViewMultipleSearchToSearch = New ClsMultipleSearch_To_Search
                        oViewMultipleSearchToSearch.ImportDataView(ds.Tables(i).DefaultView)
                    Case Else
                        MsgBox(CleanName(ds.Tables(i).TableName))
                End Select
            Next i
            ' Reached only when every table was handled without an exception.
            [Import] = True
        Catch ex As Exception
            ' Any failure, including a malformed file, reaches the caller only as a False result.
            msg = ex.Message
            Return False
        End Try
    End Function

    Public Function CleanName(ByVal Name As String)
        Dim j As Integer

        ' Trim(j) turns each digit from 0 to 9 into its one-character string, so each pass removes
        ' every occurrence of that digit.
        For j = 0 To 9
            Name = Replace(Name, Trim(j), "")
        Next
        Name = Name.ToUpper
        Return Name
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

End Class
