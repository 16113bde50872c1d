Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System




Namespace BQTimeEntry

    Public Enum DataBaseType
        MSAccess
        SQL
        MSDE
        Oracle

    End Enum
    Public Enum CompTimeFrequency
        Daily
        Weekly
        BiWeekly
        SemiMonthly
        Monthly
        Yearly

    End Enum

    ' One time entry as saveTimeEntry fills it; InsertTimeEntry records it with the employee's rates.
    Public Class TimeEntry
        ''' <summary>
        ''' Both are fixed for the object's life once the constructor sets them.
        ''' </summary>
        Public ReadOnly Connection As OleDbConnection
        Public ReadOnly DataBaseType As DataBaseType

        Public ActivityTable As DataTable
        Public EmployeeTable As DataTable
        Public ProjectTable As DataTable
        Public IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean
        Public GeneralTimeEntry As GeneralTimeEntry
        Public GetCorrectRates As RatesForTimeEntry
        Public Description As String = ""
        Public Memo As String = ""
        Public TEDate As Date
        Public StartTime As Date
        Public StopTime As Date
        Public aHours As Double
        Public TEHours As Double
        Public HourlyRate As Double
        Public HourlyCost As Double
        Public Billable As Integer
        Public IsOverTime As Boolean
        Public ExtraWork As Integer
        Public Tax1 As Integer
        Public Tax2 As Integer
        Public Tax3 As Integer
        Public ShowMemoOnInvoice As Boolean
        Public ShowMemoOnJournal As Boolean
        Public IsApproved As Integer
        Public ApprovalStatus As Integer
        Public ReturnMessage As String = ""

        Public Sub New(ByVal pConnection As OleDbConnection, ByVal pDataBaseType As DataBaseType)
            Connection = pConnection
            DataBaseType = pDataBaseType
        End Sub

        ''' <summary>
        ''' Returns True on success, or False with the exception text in ReturnMessage. Callers must
        ''' set EmployeeTable, GetCorrectRates and GeneralTimeEntry first, since a missing one
        ''' throws and ends up as False.
        ''' </summary>
        Public Function InsertTimeEntry() As Boolean
            Try
                ' The rate lookup runs before the insert and uses only row 0's EmployeeID, so an
                ' empty EmployeeTable throws here and nothing is inserted.
                GetCorrectRates.GetHourlyRates(EmployeeTable.Rows(0)("EmployeeID"), HourlyRate, HourlyCost)
                ' Passes the whole object, so the insert receives every public field as the caller
                ' filled it.
                GeneralTimeEntry.InsertTimeEntry(Me)
                ' Clears any message left by an earlier failed call on the same object.
                ReturnMessage = ""
                Return True
            Catch ex As Exception
                ReturnMessage = ex.Message
                Return False
            End Try
        End Function
    End Class

End Namespace
