Imports System.Data.OleDb

' The globals and helpers that MyDatabase shares: the company database's connection, the user signed in and his rights.
Module modGlobal

    Public cnGlobal As OleDbConnection
    Public gs_UserID As String = ""
    Public gs_DataProvider As String = ""
    Public gb_SecurityOn As Boolean
    Public gi_MainSec(8) As Integer
    Public gi_TimeEntrySec(22) As Integer

    Private gs_ConnectString As String

    ' The OLE DB connection string kept in the environment variable pName; its Provider tells gs_DataProvider.
    Public Function getBQConnectString(ByVal pName As String, ByVal pDefault As String) As String
        gs_ConnectString = If(Environment.GetEnvironmentVariable(pName), pDefault)
        Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = gs_ConnectString}
        Dim provider As Object = Nothing
        builder.TryGetValue("Provider", provider)
        gs_DataProvider = If(UCase(provider & "") Like "MICROSOFT.JET*", "JET", If(UCase(provider & "") Like "MYSQL*", "MYSQL", "SQL"))
        Return gs_ConnectString
    End Function

    Public Sub gp_cnGlobal(ByVal pOpen As Boolean)
        If cnGlobal Is Nothing Then cnGlobal = New OleDbConnection(gs_ConnectString)
        If pOpen AndAlso cnGlobal.State <> ConnectionState.Open Then cnGlobal.Open()
        gb_SecurityOn = gf_ExecuteQueryScalar("SELECT Password FROM SecurityUser WHERE UserID = ?", cnGlobal, "SUPERVISOR") & "" <> ""
    End Sub

    ' pSQL as a command on pConnection, its ? bound to pValues in order.
    Public Function gf_NewCommand(ByVal pSQL As String, ByVal pConnection As OleDbConnection, ByVal pValues() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(pSQL, pConnection)
        For Each value As Object In pValues
            cmd.Parameters.AddWithValue("?", value)
        Next
        Return cmd
    End Function

    Public Function gf_ExecuteQueryScalar(ByVal pSQL As String, ByVal pConnection As OleDbConnection, ByVal ParamArray pValues() As Object) As Object
        Return gf_NewCommand(pSQL, pConnection, pValues).ExecuteScalar()
    End Function

    ' All rows of the query, its ? bound to pValues in order, or Nothing when it fails.
    Public Function gf_GetDataTable(ByVal pSQL As String, ByVal pConnection As OleDbConnection, ByVal ParamArray pValues() As Object) As DataTable
        Try
            Dim table As New DataTable
            Dim adapter As New OleDbDataAdapter(gf_NewCommand(pSQL, pConnection, pValues))
            adapter.Fill(table)
            Return table
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' With security off anyone may sign in; with it on, only with his own password.
    Public Function checkLogin(ByVal pUserID As String, ByVal pPassword As String) As Boolean
        gp_cnGlobal(True)
        If Not gb_SecurityOn Then Return True
        Return gf_ExecuteQueryScalar("SELECT count(*) FROM SecurityUser WHERE UserID = ? AND Password = ?", cnGlobal, pUserID, pPassword) > 0
    End Function

    Public Function gf_getSecuritySettings(ByVal pModule As Integer, ByVal pUserID As String, ByRef pModuleSettings As String, ByRef pModuleSettingsAsc As String) As Boolean
        Dim reader As OleDbDataReader = gf_NewCommand("SELECT ModuleSettings, ModuleSettingsAsc FROM SecuritySettings WHERE UserID = ? AND ModuleID = ?",
                                                      cnGlobal, {pUserID, pModule}).ExecuteReader()
        gf_getSecuritySettings = reader.Read()
        If gf_getSecuritySettings Then
            pModuleSettings = reader("ModuleSettings") & ""
            pModuleSettingsAsc = reader("ModuleSettingsAsc") & ""
        End If
        reader.Close()
    End Function

    ' Each character of pSettings is one right, "1" granted; module 0 (time entry) also fills gi_TimeEntrySec.
    Public Sub gp_SetModuleSettings(ByVal pModule As Integer, ByVal pSettings As String)
        gi_MainSec(pModule) = If(Mid(pSettings, 1, 1) = "1", 1, 0)
        If pModule = 0 Then
            For i As Integer = 0 To UBound(gi_TimeEntrySec)
                gi_TimeEntrySec(i) = If(Mid(pSettings, i + 1, 1) = "1", 1, 0)
            Next
        End If
    End Sub

End Module
