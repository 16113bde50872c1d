' Runs MyDatabase against the database that stubs/postgres.sh stands up (BQ100); the tests of this one class run one at a time.
Public Class MyDatabaseTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so the constructor reseeds the tables every time,
    ''' but module globals such as cnGlobal carry over from test to test.
    ''' </summary>
    Private ReadOnly database As New BQVistaGadget100.MyDatabase
    ''' <summary>
    ''' The tests' own connection, apart from cnGlobal, used only to reset and read the tables; the
    ''' OleDb stub drops any Provider and opens it on PostgreSQL.
    ''' </summary>
    Private ReadOnly connection As New OleDbConnection(Environment.GetEnvironmentVariable("BQ100"))

    Public Sub New()
        connection.Open()
        ' Leaves SUPERVISOR the only security user, with a blank password, so security starts off;
        ' E2's 0 in Employee gets it refused as unmarked, E1's 80 and 40 and A1's 1 come back as a
        ' saved entry's HourlyRate, HourlyCost and Billable, and E1's EmployeeControl rows P2 and
        ' A2 are what its restricted lists show.
        Run("TRUNCATE Employee, Project, Activity, EmployeeControl, SecuritySettings, TimeEntry; " &
            "DELETE FROM SecurityUser WHERE UserID <> 'SUPERVISOR'; UPDATE SecurityUser SET Password = ''; " &
            "INSERT INTO Project VALUES ('P1', 'Alpha'), ('P2', 'Beta'); " &
            "INSERT INTO Activity VALUES ('A1', 'Design', 1), ('A2', 'Build', 0); " &
            "INSERT INTO Employee VALUES ('E1', 'Ann', 'Lee', -1, 80, 40), ('E2', 'Bob', 'Roe', 0, 70, 35); " &
            "INSERT INTO EmployeeControl VALUES ('E1', 'P2', 1), ('E1', 'A2', 2), ('E2', 'P1', 1), ('E2', 'P2', 1), ('E2', 'A1', 2)")
    End Sub

    Private Function Run(ByVal sql As String) As String
        ' Appending "" turns a Nothing or DBNull result, as from a statement returning no rows,
        ' into an empty string.
        Return New OleDbCommand(sql, connection).ExecuteScalar() & ""
    End Function

    Private Sub TurnSecurityOn()
        ' A non-blank SUPERVISOR password is what gp_cnGlobal reads as security on at the next
        ' login; E1 gets password e1.
        Run("UPDATE SecurityUser SET Password = 'pw'; INSERT INTO SecurityUser VALUES ('E1', 'e1')")
    End Sub

    <Fact>
    Public Sub SupervisorSignsInAndGetsEveryRow()
        Assert.Equal("", database.Login("SUPERVISOR", ""))
        Assert.Equal("[""P1 ; Alpha"",""P2 ; Beta""]", database.GetProjects())
        Assert.Equal("[""E1 ; Ann Lee"",""E2 ; Bob Roe""]", database.GetEmployees())
        Assert.Equal("[""A1 ; Design"",""A2 ; Build""]", database.GetActivities())
    End Sub

    <Fact>
    Public Sub LoginRefusesBlankUnmarkedAndWrongPassword()
        Assert.Equal("User ID cannot be blank.", database.Login("", ""))
        Assert.Equal("Employee not marked as VelroVio user. Login denied.", database.Login("E2", ""))
        Assert.Equal("", database.Login("E1", "anything"))
        TurnSecurityOn()
        Assert.Equal("Incorrect Logon Parameters", database.Login("E1", "bad"))
        Assert.Equal("Incorrect Logon Parameters", database.Login("SUPERVISOR", ""))
        Assert.Equal("", database.Login("E1", "e1"))
        Dim settings As String = Environment.GetEnvironmentVariable("BQ100")
        ' Provider MySQLProv makes getBQConnectString pick the MYSQL branch while the stub strips
        ' it again, so the same database answers; the variable is restored afterwards for the
        ' other tests.
        Environment.SetEnvironmentVariable("BQ100", settings & ";Provider=MySQLProv")
        Assert.Equal("", database.Login("E1", "e1"))
        Environment.SetEnvironmentVariable("BQ100", settings)
    End Sub

    <Fact>
    Public Sub ListsFollowTheUsersRights()
        TurnSecurityOn()
        database.Login("E1", "e1")
        Assert.Equal("No Permission to Record Time", database.GetProjects())
        ' Rights are read at login, hence a new Login after each change; modules 0 and 8 fill
        ' gi_MainSec(0) and gi_MainSec(8), the array's last slot.
        Run("INSERT INTO SecuritySettings VALUES ('E1', 0, '1', '1'), ('E1', 8, '1', '1')")
        database.Login("E1", "e1")
        Assert.Equal("[""P2 ; Beta""]", database.GetProjects())
        Assert.Equal("[""A2 ; Build""]", database.GetActivities())
        Assert.Equal("[""E1 ; Ann Lee""]", database.GetEmployees())
        ' Sets gi_TimeEntrySec(0), (4) and (22), the first, fifth and last of its 23 slots, which
        ' widens both lists to every row.
        Run("UPDATE SecuritySettings SET ModuleSettings = '10001000000000000000001' WHERE ModuleID = 0")
        database.Login("E1", "e1")
        Assert.Equal("[""P1 ; Alpha"",""P2 ; Beta""]", database.GetProjects())
        Assert.Equal("[""E1 ; Ann Lee"",""E2 ; Bob Roe""]", database.GetEmployees())
    End Sub

    <Fact>
    Public Sub LogoutClosesTheConnectionAndSupervisorSignsInAgain()
        database.Login("SUPERVISOR", "")
        database.Logout()
        Assert.Equal(ConnectionState.Closed, BQVistaGadget100.cnGlobal.State)
        Assert.Equal("", database.Login("SUPERVISOR", ""))
        ' With cnGlobal cleared, GetProjects answers an empty list rather than throwing.
        BQVistaGadget100.cnGlobal = Nothing
        Assert.Equal("[]", database.GetProjects())
    End Sub

    <Fact>
    Public Sub SaveTimeEntryStoresTheRowWithTheEmployeesRates()
        database.Login("SUPERVISOR", "")
        ' Codes may arrive as the lists' "code ; name" items and only the code is stored; the date
        ' is read month first.
        Assert.Equal("True", database.saveTimeEntry("12/15/2026", "2.5", "A1 ; Design", "E1 ; Ann Lee", "P1 ; Alpha", "Design review", "memo"))
        Assert.Equal("2026-12-15 E1 P1 A1 Design review memo 2.5 80 40 1",
                     Run("SELECT TEDate || ' ' || EmployeeID || ' ' || ProjectID || ' ' || ActivityID || ' ' || Description || ' ' || Memo || ' ' || " &
                         "TEHours || ' ' || HourlyRate || ' ' || HourlyCost || ' ' || Billable FROM TimeEntry"))
    End Sub

    <Fact>
    Public Sub LogStoresTheTimersHoursForToday()
        database.Login("SUPERVISOR", "")
        ' 1 hour and 30 minutes give 1.5 hours, dated today.
        Assert.Equal("True", CStr(database.Log(1, 30, 0, "P1", "E1", "A1", "Timer", "")))
        Assert.Equal(Today.ToString("yyyy-MM-dd") & " 1.5", Run("SELECT TEDate || ' ' || TEHours FROM TimeEntry"))
    End Sub

    <Fact>
    Public Sub SaveTimeEntryRefusesBadEntries()
        database.Login("SUPERVISOR", "")
        Assert.Equal("Zero hour Time Entry is not allowed.", database.saveTimeEntry("12/15/2026", "0", "A1", "E1", "P1", "", ""))
        Assert.Equal("Zero hour Time Entry is not allowed.", database.saveTimeEntry("12/15/2026", "", "A1", "E1", "P1", "", ""))
        Assert.Equal("Incorrect Activity Code", database.saveTimeEntry("12/15/2026", "1", "A9", "E1", "P1", "", ""))
        Assert.Equal("Incorrect Employee Code", database.saveTimeEntry("12/15/2026", "1", "A1", "E9", "P1", "", ""))
        Assert.Equal("Incorrect Project Code", database.saveTimeEntry("12/15/2026", "1", "A1", "E1", "P9", "", ""))
        ' None of the refused calls left a row.
        Assert.Equal("0", Run("SELECT count(*) FROM TimeEntry"))
    End Sub

End Class
