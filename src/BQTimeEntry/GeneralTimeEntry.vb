Imports System.Data.OleDb

Namespace BQTimeEntry

    ' Writes a time entry as one row of the TimeEntry table.
    Public Class GeneralTimeEntry
        ''' <summary>
        ''' Held but never opened or closed here: InsertTimeEntry runs its command on it as it
        ''' stands, so the caller must open it first.
        ''' </summary>
        Private ReadOnly myConnection As OleDbConnection

        Public Sub New(ByVal pConnection As OleDbConnection)
            myConnection = pConnection
        End Sub

        Public Sub InsertTimeEntry(ByVal pEntry As TimeEntry)
            With pEntry
                ' The 22 values bind by position to the 22 ? marks, so their order must follow the
                ' column list exactly; the three IDs come from the first row of each lookup table,
                ' so an empty EmployeeTable, ProjectTable or ActivityTable makes Rows(0) throw
                ' before any row is written.
                gf_NewCommand("INSERT INTO TimeEntry (TEDate, EmployeeID, ProjectID, ActivityID, Description, Memo, TEHours, aHours, " &
                    "HourlyRate, HourlyCost, Billable, IsOverTime, ExtraWork, Tax1, Tax2, Tax3, StartTime, StopTime, ShowMemoOnInvoice, " &
                    "ShowMemoOnJournal, IsApproved, ApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", myConnection,
                    New Object() {.TEDate, .EmployeeTable.Rows(0)("EmployeeID"), .ProjectTable.Rows(0)("ProjectID"),
                        .ActivityTable.Rows(0)("ActivityID"), .Description, .Memo, .TEHours, .aHours, .HourlyRate, .HourlyCost, .Billable,
                        .IsOverTime, .ExtraWork, .Tax1, .Tax2, .Tax3, .StartTime, .StopTime, .ShowMemoOnInvoice, .ShowMemoOnJournal,
                        .IsApproved, .ApprovalStatus}).ExecuteNonQuery()
            End With
        End Sub
    End Class

End Namespace
