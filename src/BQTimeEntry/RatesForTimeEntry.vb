Imports System.Data.OleDb

Namespace BQTimeEntry

    ' The hourly rate and cost of a time entry: plainly the employee's bill rate and cost rate.
    Public Class RatesForTimeEntry
        Private ReadOnly myConnection As OleDbConnection

        Public Sub New(ByVal pConnection As OleDbConnection)
            myConnection = pConnection
        End Sub

        Public Sub GetHourlyRates(ByVal pEmployeeID As String, ByRef pHourlyRate As Double, ByRef pHourlyCost As Double)
            Dim reader As OleDbDataReader = gf_NewCommand("SELECT BillRate, CostRate FROM Employee WHERE EmployeeID = ?", myConnection, {pEmployeeID}).ExecuteReader()
            If reader.Read() Then
                pHourlyRate = reader("BillRate")
                pHourlyCost = reader("CostRate")
            End If
            reader.Close()
        End Sub
    End Class

End Namespace
