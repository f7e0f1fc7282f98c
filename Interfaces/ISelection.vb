Imports System.Collections.Generic
Imports System.Windows

''' <summary>
''' A side panel listing the items of one table: the host loads it, shows or hides it, and follows
''' the clicks it reports. Its data connection comes from IDataConnection.
''' </summary>
Public Interface ISelection
    Inherits IDataConnection

    Event ClickItem(ByVal ID As Guid)
    Event ClickItemLong(ByVal ID As Guid)
    Event ClickItemUrl(ByVal Url As String)
    Event ClickItemListUrl(ByVal Urls As List(Of String))
    Event ClickEdit()
    Event ClickClose()

    Property Hidden As Boolean
    Property ExtraFilter As String
    Property ReturnOk As Boolean

    Sub Load()
    Sub Refresh()
    Sub SetVisibility(ByVal VisState As Visibility)
    Sub SetFocusText()
    Function IsItemSelected() As Boolean
End Interface
