' Describes one setting and loads or saves its text value, either from the current user's registry
' or from a database table. While Read is False, the Value getter reloads from the store on every
' read. It then falls back to DefaultValue and finally to an empty value for the type. The setter
' writes to the store and then caches the text. Both accessors build their lookups from Con,
' Table, Name, Root, TypeValue and TypeParameter, so these must be set before Value is used.
Imports Microsoft.Win32

''' <summary>
''' Stored in SettingParameter.TypeValue.
''' </summary>
Public Enum ETypeValue
    TString = 1
    TNumber = 2
    TBoolean = 3
End Enum

Public Enum SettingsType
    Registry = 1
    Table = 2
    ApplicationSetting = 3
End Enum
Public Class SettingParameter
    ''' <summary>
    ''' OLE DB connection string, used only by the Table kind.
    ''' </summary>
    Private _Con As String
    Public Property Con() As String
        Get
            Return _Con
        End Get
        Set(ByVal value As String)
            _Con = value
        End Set
    End Property
    Private _Value As String = ""
    Public Property Value() As String
        Get
            'Registry,Table,ApplicationSetting

            If Read = False Then
                Select Case TypeParameter
                    Case SettingsType.Registry
                        _Value = ClsRegistry.RegValue(RegistryHive.CurrentUser, Root, Name)
                    Case SettingsType.Table
                        _Value = ""
                        Dim Count As Integer
                        Dim cmd As New System.Data.OleDb.OleDbCommand
                        Dim acon As New System.Data.OleDb.OleDbConnection
                        acon.ConnectionString = Con
' Retry point for the connection. Each failed Open increments Count, so at most 10 attempts are
' made, and the tenth failure leaves the getter before the default rules below run.
Line1:
                        Try
                            acon.Open()
                        Catch
                            Count = Count + 1
                            If Count < 10 Then
                                GoTo Line1
                            Else
                                Exit Property
                            End If
                        End Try

                        cmd.Connection = acon
                        cmd.CommandType = CommandType.Text
                        ' Name and Table are joined into the SQL text exactly as given. The scalar
                        ' result is the first column of the first row.
                        cmd.CommandText = "Select " & Name & " from " & Table
                        Dim a1 As Object

                        ' A failed query is swallowed and leaves a1 as Nothing, so _Value stays
                        ' empty and the default rules apply.
                        Try
                            a1 = cmd.ExecuteScalar()
                        Catch ex As Exception
                        End Try

                        ' This parses as (a1 Is DBNull.Value) = False. A database null becomes "0"
                        ' only for numbers; other types keep the empty text and fall through to
                        ' DefaultValue.
                        If a1 Is DBNull.Value = False Then
                            If Not (a1 Is Nothing) Then
                                ' Runs the query a second time and converts its result to text.
                                _Value = cmd.ExecuteScalar
                            End If
                        Else
                            If TypeValue = ETypeValue.TNumber Then
                                _Value = "0"
                            End If
                        End If

                        acon.Close()
                    ' No load happens for this kind, so the value comes only from DefaultValue or
                    ' the fallback for its type.
                    Case SettingsType.ApplicationSetting
                End Select
                ' For example, a TBoolean setting with an empty store and no DefaultValue returns
                ' "False".
                If _Value = "" Then
                    _Value = DefaultValue
                End If
                If _Value = "" Then
                    If TypeValue = ETypeValue.TNumber Then
                        _Value = "0"
                    ElseIf TypeValue = ETypeValue.TBoolean Then
                        _Value = "False"
                    ElseIf TypeValue = ETypeValue.TString Then
                        _Value = ""

                    End If
                End If
            End If
            Return _Value
        End Get
        Set(ByVal value As String)
            'Registry,Table,ApplicationSetting
            Select Case TypeParameter
                Case SettingsType.Registry
                    ' Stores the text as a string value named Name under the Root subkey of the
                    ' current user hive.
                    Dim a As Boolean = ClsRegistry.WriteToRegistry(RegistryHive.CurrentUser, Root, Name, value)
                Case SettingsType.Table
                    Dim cm As New System.Data.OleDb.OleDbCommand
                    Dim acon As New System.Data.OleDb.OleDbConnection
                    acon.ConnectionString = Con
                    ' Open is outside any Try, so a connection failure reaches the caller and
                    ' _Value is not updated.
                    acon.Open()
                    cm.Connection = acon
                    cm.CommandType = CommandType.Text
                    Select Case TypeValue
                        Case ETypeValue.TString
                            ' Every update targets the row with ID 1, so the setting lives in that
                            ' one row.
                            cm.CommandText = "Update " & Table & " set " & Name & " = ? where ID = 1"
                            cm.Parameters.AddWithValue("@Value", If(value, ""))
                        Case ETypeValue.TNumber
                            cm.CommandText = "Update " & Table & " set " & Name & " = ? where ID = 1"
                            ' Val reads the leading number, so "12abc" gives 12 and "abc" gives 0.
                            cm.Parameters.AddWithValue("@Value", Val(value))
                        Case ETypeValue.TBoolean
                            ' Only the exact text "True" or "False" sets a command. Other text
                            ' leaves CommandText empty, the execute fails with an error, and nothing
                            ' is written.
                            Select Case value
                                Case "True"
                                    cm.CommandText = "Update " & Table & " set " & Name & " = 1 where ID = 1"
                                Case "False"
                                    cm.CommandText = "Update " & Table & " set " & Name & " = 0 where ID = 1"
                            End Select
                    End Select
                    ' The connection is closed before the error is rethrown, and _Value then stays
                    ' unchanged.
                    Try
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        acon.Close()
                        Throw
                    End Try
                    acon.Close()

            End Select
            ' The cached value is replaced even when the registry write above failed.
            _Value = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to TString, which selects the empty-text fallback.
    ''' </summary>
    Private _TypeValue As ETypeValue = ETypeValue.TString
    Public Property TypeValue() As ETypeValue
        Get
            Return _TypeValue
        End Get
        Set(ByVal value As ETypeValue)
            _TypeValue = value
        End Set
    End Property
    Private _Table As String
    Public Property Table() As String
        Get
            Return _Table
        End Get
        Set(ByVal value As String)
            _Table = value
        End Set
    End Property
    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    ''' <summary>
    ''' Registry subkey path under the current user hive, used only by the Registry kind.
    ''' </summary>
    Private _Root As String
    Public Property Root() As String
        Get
            Return _Root
        End Get
        Set(ByVal value As String)
            _Root = value
        End Set
    End Property
    Private _Read As Boolean
    Public Property [Read]() As Boolean
        Get
            Return _Read
        End Get
        Set(ByVal value As Boolean)
            _Read = value
        End Set
    End Property
    Private _defaultvalue As String
    Public Property DefaultValue() As String
        Get
            Return _defaultvalue
        End Get
        Set(ByVal value As String)
            _defaultvalue = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to Registry, so a new instance reads and writes the registry unless this is
    ''' changed.
    ''' </summary>
    Private _type As SettingsType = SettingsType.Registry
    Public Property TypeParameter() As SettingsType
        Get
            Return _type
        End Get
        Set(ByVal value As SettingsType)
            _type = value
        End Set
    End Property


End Class
