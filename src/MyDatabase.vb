Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Jayrock.Json

Imports BQVistaGadget100.BQTimeEntry

<ComClass(MyDatabase.ClassId, MyDatabase.InterfaceId, MyDatabase.EventsId)> _
Public Class MyDatabase

#Region "COM GUIDs"
 Public Const ClassId As String = "ebd70c8a-a427-42fd-a760-7beefe251b95"
 Public Const InterfaceId As String = "8ca9b7b3-1550-4aac-9709-ee280a844c41"
 Public Const EventsId As String = "9191176c-ecba-4161-ae3d-f19cb0cc4b11"
#End Region

 Public IsLoggedIn As Boolean = False
 Public Function Login(ByVal pUserID As String, ByVal pPassword As String) As String

   'After all Vista Gadget issue commands to JS the output of this method is sent back to JS. JS invokes this method after on load is called.
   Dim myDataBaseType As DataBaseType = DataBaseType.MSAccess
   Dim myBQConnectionString As String = getBQConnectString("BQ100", "")

   Dim myReturnMessage As String

   Dim savedUserId As String
   Dim myModuleAliasAC As String
   Dim intRecCount As Integer
   Dim logedIn As Boolean
   Try

     If pUserID = String.Empty Then
       myReturnMessage = "User ID cannot be blank."
       Return myReturnMessage
     End If

     'ensure that the user is not locked out by the fact that he's username has been unmarked as a BQUser in the employee record
     If pUserID.Trim.ToUpper <> "SUPERVISOR" Then
       gp_cnGlobal(True)
       Select Case UCase$(gs_DataProvider)
         Case "MYSQL"
           intRecCount = gf_ExecuteQueryScalar("SELECT count(EmployeeID) FROM Employee WHERE EmployeeID = ? AND BQUser <> 0;", cnGlobal, pUserID.Trim)
         Case Else
           Dim sqlstr As String
           sqlstr = "SELECT count(EmployeeID) FROM Employee WHERE employeeID='" & pUserID.Trim.Replace("'", "''")
           sqlstr += "' And BQUser <> 0;"
           Dim cmd As New OleDbCommand(sqlstr, cnGlobal)
           intRecCount = cmd.ExecuteScalar()
       End Select

       If intRecCount = 0 Then
         myReturnMessage = "Employee not marked as VelroVio user. Login denied."
         Return myReturnMessage
       End If

     End If

     savedUserId = gs_UserID
     gs_UserID = pUserID.Trim

     Try
       If gs_UserID.ToUpper <> "SUPERVISOR" Then
         gs_UserID = gf_ExecuteQueryScalar("SELECT EmployeeID from Employee WHERE EmployeeID = '" & pUserID.Trim.Replace("'", "''") & "';", cnGlobal)
       Else
         gs_UserID = "SUPERVISOR"
       End If
     Catch ex As Exception

     End Try

     logedIn = checkLogin(pUserID.Trim, pPassword.Trim)

     If logedIn Then

       'Now this is important - Do not disrupt the logon process of the Table Entry Form
       Dim ModuleSettings As String
       Dim ModuleSettingsAsc As String
       gf_getSecuritySettings(0, gs_UserID, ModuleSettings, ModuleSettingsAsc)
       gp_SetModuleSettings(0, ModuleSettings)

       'Do the same for the Activity Table - this way the gadget can save to Activities table

       ModuleSettings = ""
       ModuleSettingsAsc = ""
       gf_getSecuritySettings(8, gs_UserID, ModuleSettings, ModuleSettingsAsc)
       gp_SetModuleSettings(8, ModuleSettings)

       IsLoggedIn = True
       myReturnMessage = String.Empty

     Else
       'Revert to last user
       gs_UserID = savedUserId
       myReturnMessage = "Incorrect Logon Parameters"
     End If

   Catch ex As Exception
     myReturnMessage = "Error Logging in."
   End Try

   Return myReturnMessage
 End Function

 Public Function Logout()
   'After all Vista Gadget issue commands to JS the output of this method is sent back to JS. For example JS RefreshProjects() is invoked to repopulate the project drop down

   If (cnGlobal IsNot Nothing) AndAlso (cnGlobal.State = ConnectionState.Open) Then
     'End Current instance of the database
     cnGlobal.Close()
   End If

   Return Nothing
 End Function

 Public Shared Function ArrayToJSON(ByVal array As DataRow()) As String
   Dim jsonWriter As JsonTextWriter
   jsonWriter = New JsonTextWriter
   jsonWriter.WriteStartArray()

   Dim i As Integer
   For i = 0 To array.Length - 2
     jsonWriter.WriteString(array(i).Item(0))
   Next i

   jsonWriter.WriteEndArray()
   Return jsonWriter.ToString
 End Function

 Public Function GetProjects() As String
   'The choice text is the ProjectID followed by the ProjectName

   Dim cmdJet As OleDbCommand
   Dim cmdSQL As SqlCommand
   Dim readerJet As OleDbDataReader
   Dim readerSQL As SqlDataReader

   Const gTE_Project_Descr_Width As Integer = 50

   Dim SQLstr As String = "SELECT ProjectID + ' ; ' + ProjectName As ID FROM Project ORDER BY ProjectID;"
   Dim SQLvalues() As Object = {}

   If gs_UserID.ToUpper <> "SUPERVISOR" And gb_SecurityOn Then
     'Don't do further constricted (non-super-user) security on projects.
     If gi_MainSec(8) = 0 Or gi_TimeEntrySec(0) = 0 Then  'First Check if the user has application security settings to write to the Project Table
       Return "No Permission to Record Time"
     End If

     If gi_TimeEntrySec(22) = 0 Then
       SQLstr = "SELECT ProjectID + ' ; ' + ProjectName As ID FROM Project "
       SQLstr += "INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
       SQLstr += "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = ? "
       SQLstr += "ORDER BY ProjectID;"
       SQLvalues = {gs_UserID}
     End If
   End If

   Dim dt As New DataTable

   dt = gf_GetDataTable(SQLstr, cnGlobal, SQLvalues)
   If Not dt Is Nothing Then
     Dim projects(dt.Rows.Count) As DataRow
     dt.Rows.CopyTo(projects, 0)
     Return ArrayToJSON(projects)
   Else
     Return ("[]")
   End If

 End Function

 Public Function GetEmployees() As String

   Dim cmdSQL As SqlCommand
   Dim readerSQL As SqlDataReader

   Dim SQLstr As String = "SELECT EmployeeID + ' ; ' + EmpFName + ' ' + EmpLName as ID FROM Employee ORDER BY EmployeeID;"

   If gs_UserID.ToUpper <> "SUPERVISOR" And gb_SecurityOn Then
     'Don't do further constricted (non-super-user) security on employees.
     If gi_MainSec(8) = 0 Or gi_TimeEntrySec(0) = 0 Then  'First Check if the user has application security settings to write to the Project Table
       Return "No Permission to Record Time"
     End If

     If gi_TimeEntrySec(4) = 0 Then
       SQLstr = "SELECT EmployeeID + ' ; ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
       SQLstr += "WHERE EmployeeID = '" & gs_UserID.Replace("'", "''") & "';"

     End If

   End If
   Dim dt As New DataTable

   dt = gf_GetDataTable(SQLstr, cnGlobal)
   If Not dt Is Nothing Then
     Dim employees(dt.Rows.Count) As DataRow
     dt.Rows.CopyTo(employees, 0)
     Return ArrayToJSON(employees)
   Else
     Return ("[]")
   End If

 End Function

 Public Function GetActivities() As String

   Dim cmdSQL As SqlCommand
   Dim readerSQL As SqlDataReader

   Dim SQLstr As String = "SELECT ActivityID + ' ; ' + ActivityDescription as ID FROM Activity ORDER BY ActivityID;"
   Dim SQLvalues() As Object = {}

   'Modify string if only user can use assigned activities and he's not super
   If gs_UserID.ToUpper <> "SUPERVISOR" And gb_SecurityOn Then
     'Don't do further constricted (non-super-user) security on activities.
     If gi_MainSec(8) = 0 Or gi_TimeEntrySec(0) = 0 Then  'First Check if the user has application security settings to write to the Project Table
       Return "No Permission to Record Time"
     End If

     If gi_TimeEntrySec(22) = 0 Then
       SQLstr = "SELECT ActivityID + ' ; ' + ActivityDescription as ID FROM Activity "
       SQLstr += "INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Activity.ActivityID "
       SQLstr += "WHERE ControlType = 2 AND EmployeeControl.EmployeeID = ? "
       SQLstr += "ORDER BY ActivityID;"
       SQLvalues = {gs_UserID}

     End If

   End If

   Dim dt As New DataTable

   dt = gf_GetDataTable(SQLstr, cnGlobal, SQLvalues)
   If Not dt Is Nothing Then
     Dim activities(dt.Rows.Count) As DataRow
     dt.Rows.CopyTo(activities, 0)
     Return ArrayToJSON(activities)
   Else
     Return ("[]")
   End If

 End Function

 Public Function Log(ByVal hours As Integer, ByVal minutes As Integer, ByVal seconds As Integer,
               ByVal projectId As String, ByVal employeeId As String, ByVal activityId As String,
               ByVal description As String, ByVal pMemo As String)

   Return saveTimeEntry(Today.ToShortDateString, hours + minutes / 60 + seconds / 3600, activityId, employeeId, projectId, description, pMemo)

 End Function
 Public Function saveTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String,
                   ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByVal pMemo As String,
                   Optional pStartTime As String = " 8:00 AM", Optional pStopTime As String = " 8:00 AM") As String
   Dim TEDate$ = pDate
   Dim HourlyRate As Double
   Dim HourlyCost As Double
   Dim aHours As Double
   Dim IsOverTime As Boolean = False
   Dim Billable As Integer
   Dim Description As String

   Dim myMessage As String

   '===============================================================
   'This is a stripped down version of TimeEntry form

   '---------------------------------
   '-- Pre Validation of Time Entry

   If (pHours = "" OrElse pHours = 0) And IsOverTime = False Then
     Return "Zero hour Time Entry is not allowed."
   ElseIf pHours < 0 Then
     Return "Negative Time Entry is not allowed."
   End If

   Description = pActivity
   Dim MyTimeEntry As BQVistaGadget100.BQTimeEntry.TimeEntry
   If gs_DataProvider.ToUpper = "JET" Then
     MyTimeEntry = New BQVistaGadget100.BQTimeEntry.TimeEntry(cnGlobal, BQVistaGadget100.BQTimeEntry.DataBaseType.MSAccess)

   Else
     MyTimeEntry = New BQVistaGadget100.BQTimeEntry.TimeEntry(cnGlobal, BQVistaGadget100.BQTimeEntry.DataBaseType.SQL)

   End If

   Dim strActivityCodeRecord() As String
   strActivityCodeRecord = pActivity.Split(" ")
   Dim strEmployeeIDRecord() As String
   strEmployeeIDRecord = pEmployee.Split(" ")
   Dim strProjectIDRecord() As String
   strProjectIDRecord = pProject.Split(" ")
   strActivityCodeRecord(0) = strActivityCodeRecord(0).Replace("""", "")
   strEmployeeIDRecord(0) = strEmployeeIDRecord(0).Replace("""", "")
   strProjectIDRecord(0) = strProjectIDRecord(0).Replace("""", "")


   MyTimeEntry.ActivityTable = gf_GetDataTable("Select * FROM Activity WHERE ActivityID='" & strActivityCodeRecord(0).Replace("'", "''") & "'", cnGlobal)

   MyTimeEntry.EmployeeTable = gf_GetDataTable("Select * FROM Employee WHERE EmployeeID='" & strEmployeeIDRecord(0).Replace("'", "''") & "'", cnGlobal)
   MyTimeEntry.ProjectTable = gf_GetDataTable("Select * FROM Project WHERE ProjectID='" & strProjectIDRecord(0).Replace("'", "''") & "'", cnGlobal)

   MyTimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True

   If MyTimeEntry.ActivityTable IsNot Nothing Then
     If MyTimeEntry.ActivityTable.Rows.Count <= 0 Then
       Return "Incorrect Activity Code"
     End If

   Else
     Return "Incorrect Activity Code"
   End If

   If MyTimeEntry.EmployeeTable IsNot Nothing Then
     If MyTimeEntry.EmployeeTable.Rows.Count <= 0 Then
       Return "Incorrect Employee Code"
     End If

   Else
     Return "Incorrect Employee Code"
   End If


   If MyTimeEntry.ProjectTable IsNot Nothing Then
     If MyTimeEntry.ProjectTable.Rows.Count <= 0 Then
       Return "Incorrect Project Code"
     End If

   Else
     Return "Incorrect Project Code"
   End If


   If pTEDescription <> String.Empty Then
     If pTEDescription.Length > 50 Then
       pTEDescription = pTEDescription.Substring(0, 50)
     End If

   End If

   MyTimeEntry.Description = pTEDescription
   MyTimeEntry.GeneralTimeEntry = New BQVistaGadget100.BQTimeEntry.GeneralTimeEntry(cnGlobal)
   MyTimeEntry.GetCorrectRates = New BQVistaGadget100.BQTimeEntry.RatesForTimeEntry(cnGlobal)

   MyTimeEntry.IsOverTime = False

   MyTimeEntry.ExtraWork = 0


   '*********************************************************************************************
   'Billable is taken from the activity
   MyTimeEntry.Billable = CInt(MyTimeEntry.ActivityTable.Rows(0).Item("ActivityBillable"))

   '*********************************************************************************************
   MyTimeEntry.Tax1 = 0
   MyTimeEntry.Tax2 = 0
   MyTimeEntry.Tax3 = 0

   MyTimeEntry.StartTime = (TEDate & pStartTime)

   MyTimeEntry.StopTime = (TEDate & pStopTime)

   If pMemo <> "" Then
     'Set the memo in the TE object directly in the class TimeEntry
     MyTimeEntry.Memo = pMemo

   End If

   MyTimeEntry.ShowMemoOnInvoice = True
   MyTimeEntry.ShowMemoOnJournal = False

   If pHours <> "" Then
     MyTimeEntry.aHours = CDbl(pHours)
     MyTimeEntry.TEHours = CDbl(pHours)

   End If
   MyTimeEntry.IsApproved = 0
   MyTimeEntry.TEDate = CDate("#" & pDate & "#")
   MyTimeEntry.ApprovalStatus = 0

   Dim OkInsert As Boolean = MyTimeEntry.InsertTimeEntry
   myMessage = MyTimeEntry.ReturnMessage


   If OkInsert Then Return OkInsert
   Return myMessage
 End Function
End Class
