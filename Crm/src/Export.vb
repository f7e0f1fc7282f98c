' Collects rows of item tables into one DataSet and saves that DataSet as XML. Each Export method
' asks the matching Cls list class for the rows whose ID column equals the given Guid. It then
' gives the table a name not yet used in DatasetExport and adds a copy of it. writeToFile lets the
' user pick a file and writes everything gathered so far. Tables pile up across calls and none are
' ever removed, so one instance builds one growing export.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class Export
       ''' <summary>
       ''' Shared store for every Export method and the only thing writeToFile serializes; it keeps
       ''' growing for the life of the instance.
       ''' </summary>
       Public DatasetExport As New DataSet


       Public Sub ExportClouds(ByVal CloudID As Guid)
           Dim tbl As New ClsClouds
           Dim dv As DataView

           dv = tbl.GetListClouds("CloudID = '" & CloudID.ToString & "'")
           ' The name is set on the view's source table before copying, so the copy carries it; a
           ' second cloud export is named Clouds1, because Tables.Add rejects a name already in
           ' the DataSet.
           dv.Table.TableName = GetFreeNamme("Clouds")
           ' Copy adds a separate table with the same structure and rows, leaving the view's own
           ' table outside DatasetExport.
           DatasetExport.Tables.Add(dv.Table.Copy)
       End Sub

       Public Sub ExportFavorites(ByVal FavoriteID As Guid)
           Dim tbl As New ClsFavorites
           Dim dv As DataView

           dv = tbl.GetListFavorites("FavoriteID = '" & FavoriteID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("Favorites")
           ' Nothing checks whether an ID was exported before, so the same row can appear in
           ' several tables, such as Favorites and Favorites1.
           DatasetExport.Tables.Add(dv.Table.Copy)
       End Sub

       Public Sub ExportGroups(ByVal GroupID As Guid)
           Dim tbl As New ClsGroups
           Dim dv As DataView

           dv = tbl.GetListGroups("GroupID = '" & GroupID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("Groups")
           DatasetExport.Tables.Add(dv.Table.Copy)
       End Sub

       Public Sub ExportMap(ByVal MapID As Guid)
           Dim tbl As New ClsMap
           Dim dv As DataView

           dv = tbl.GetListMap("MapID = '" & MapID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("Map")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportMultipleLink(ByVal MutipleLinkID As Guid)
           Dim tbl As New ClsMultipleLink
           Dim dv As DataView

           dv = tbl.GetListMultipleLink("MutipleLinkID = '" & MutipleLinkID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("MultipleLink")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportMultipleLink_To_Link(ByVal MultipleToLinkID As Guid)
           Dim tbl As New ClsMultipleLink_To_Link
           Dim dv As DataView

           dv = tbl.GetListMultipleLink_To_Link("MultipleToLinkID = '" & MultipleToLinkID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("MultipleLink_To_Link")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportMultipleSearch(ByVal MultipeSearchID As Guid)
           Dim tbl As New ClsMultipleSearch
           Dim dv As DataView

           dv = tbl.GetListMultipleSearch("MultipeSearchID = '" & MultipeSearchID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("MultipleSearch")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportMultipleSearch_To_Search(ByVal MultipleSearch_To_SearchID As Guid)
           Dim tbl As New ClsMultipleSearch_To_Search
           Dim dv As DataView

           dv = tbl.GetListMultipleSearch_To_Search("MultipleSearch_To_SearchID = '" & MultipleSearch_To_SearchID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("MultipleSearch_To_Search")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportRssFeed(ByVal RssFeedID As Guid)
           Dim tbl As New ClsRssFeed
           Dim dv As DataView

           dv = tbl.GetListRssFeed("RssFeedID = '" & RssFeedID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("RssFeed")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportSearch(ByVal SearchID As Guid)
           Dim tbl As New ClsSearch
           Dim dv As DataView

           dv = tbl.GetListSearch("SearchID = '" & SearchID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("Search")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportSearchRobots(ByVal SearchRobotsID As Guid)
           Dim tbl As New ClsSearchRobots
           Dim dv As DataView

           dv = tbl.GetListSearchRobots("SearchRobotsID = '" & SearchRobotsID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("SearchRobots")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       Public Sub ExportWindowsProgram(ByVal WindowProgramID As Guid)
           Dim tbl As New ClsWindowsProgram
           Dim dv As DataView

           dv = tbl.GetListWindowsProgram("WindowProgramID = '" & WindowProgramID.ToString & "'")
           dv.Table.TableName = GetFreeNamme("WindowsProgram")
           DatasetExport.Tables.Add(dv.Table.Copy)


       End Sub

       ''' <summary>
       ''' Declared without a return type and never assigned, so it returns Nothing.
       ''' </summary>
       Public Function writeToFile()

           ' The file is written only when the dialog returns True, to the name the dialog holds;
           ' DatasetExport is not cleared afterwards, so a later write repeats these tables.
           If CommonLib.Dialog.saveFileDialog("Xml", "Xml File Albatross", options.MapDocuments) Then
               DatasetExport.WriteXml(CommonLib.Dialog.FileName)
           End If

       End Function

       ''' <summary>
       ''' Returns Name itself when it is free, otherwise Name followed by the smallest free counter
       ''' from 1: with Clouds and Clouds1 present, it tries Clouds, then Clouds1, and returns
       ''' Clouds2.
       ''' </summary>
       Function GetFreeNamme(ByVal Name As String) As String
           Dim i As Integer
           Dim Newname As String

           Newname = Name
           While Existname(Newname) = True
               i = i + 1
               Newname = Name & Trim(CStr(i))
           End While

           GetFreeNamme = Newname


       End Function

       ''' <summary>
       ''' Scans the DatasetExport table names one by one; having no declared type, it returns an
       ''' Object holding True or False, which GetFreeNamme compares with True.
       ''' </summary>
       Function Existname(ByVal Name As String)
           Dim i As Integer

           For i = 0 To DatasetExport.Tables.Count - 1
               If DatasetExport.Tables.Item(i).TableName = Name Then
                   Existname = True
                   Exit Function
               End If
           Next

           Existname = False
       End Function

   End Class
