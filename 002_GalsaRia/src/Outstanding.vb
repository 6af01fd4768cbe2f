Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
''' <summary>
''' Data access for the Outstanding table. It inherits cmdText, recordAffect, the Execute_ and
''' Fill_DataSet helpers, Save_Log and _ERR_MSG from Database. Each method writes its full SQL into
''' the shared cmdText field before calling a helper that takes no arguments, so the statement must
''' be complete before that call.
''' </summary>
Public Class Outstanding
    Inherits Database
    ''' <summary>
    ''' Holds the last failure text from the _Import methods only; the other methods report failures
    ''' in a message box instead and leave this unchanged.
    ''' </summary>
    Private _ERR As String
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property

    ''' <summary>
    ''' One Outstanding row, keyed by CustNo plus InvNumber. Completely is the value that
    ''' GetOutstandingByTripGroupByDateByStatus matches against iStatus.
    ''' </summary>
    Public Structure OutstandingType
        Dim CustNo As String
        Dim InvNumber As String
        Dim InvDate As String
        Dim Balance As Double
        Dim PayTotal As Double
        Dim Completely As Short
    End Structure

    ''' <summary>
    ''' Counts rows for the customer and invoice pair; any count above zero gives True, so 1 or 2
    ''' matching rows both return True.
    ''' </summary>
    Public Function IsExistOutstanding(ByVal _custNo As String, ByVal _InvNumber As String) As Boolean
        Dim _num As Integer
        ' If the query throws, the message box is shown and _num keeps its default of 0, so the
        ' function returns False as if no row existed.
        Try
            cmdText = "select count(*) from Outstanding "
            cmdText = cmdText + " where CustNo = " & CSQ(_custNo)
            cmdText = cmdText + " and InvNumber = " & CSQ(_InvNumber)
            _num = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsExistOutstanding")
        End Try

        Return IIf(_num = 0, False, True)
    End Function

    ''' <summary>
    ''' Inserts one row and returns the affected count, 1 on success and 0 on failure. A successful
    ''' insert is also logged.
    ''' </summary>
    Public Function AddOutstanding(ByVal record As OutstandingType) As Short
        Try
            cmdText = "INSERT INTO Outstanding(CustNo, InvNumber, InvDate, Balance, PayTotal, Completely)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.CustNo)
            cmdText = cmdText & ", " & CSQ(record.InvNumber)
            cmdText = cmdText & ", " & CSQ(record.InvDate)
            ' Invariant formatting keeps the decimal point fixed, so 1234.5 is always written as
            ' 1234.5 whatever the regional settings of the machine are.
            cmdText = cmdText & ", " & record.Balance.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText = cmdText & ", " & record.PayTotal.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText = cmdText & ", " & record.Completely
            cmdText = cmdText & ")"
            recordAffect = Execute_NonQuery()
            ' Save_Log receives the exact SQL text. Among its flag arguments, the 1 sits second
            ' for an insert, third for an update and fourth for a delete.
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to outstanding!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Import variant of AddOutstanding. It never shows a message box and never logs; the caller
    ''' checks the Boolean result and reads ERR for the reason.
    ''' </summary>
    Public Function AddOutstanding_Import(ByVal record As OutstandingType) As Boolean
        Try
            cmdText = "INSERT INTO Outstanding(CustNo, InvNumber, InvDate, Balance, PayTotal, Completely)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.CustNo)
            cmdText = cmdText & ", " & CSQ(record.InvNumber)
            cmdText = cmdText & ", " & CSQ(record.InvDate)
            ' Balance and PayTotal are appended with default string conversion here, not with the
            ' invariant formatting used by AddOutstanding.
            cmdText = cmdText & ", " & record.Balance
            cmdText = cmdText & ", " & record.PayTotal
            cmdText = cmdText & ", " & record.Completely
            cmdText = cmdText & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                ' A statement that runs but changes no row takes the base class's _ERR_MSG, so ERR
                ' is still set when no exception occurred.
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the date, amounts and status of the row matched by CustNo and InvNumber; those two
    ''' keys cannot be changed here (see EditCustNoOfOutstanding). If no row matches, it returns 0
    ''' and writes no log.
    ''' </summary>
    Public Function EditOutstanding(ByVal record As OutstandingType) As Short
        Try
            cmdText = "UPDATE Outstanding SET"
            cmdText = cmdText & " InvDate = " & CSQ(record.InvDate)
            cmdText = cmdText & ", Balance = " & record.Balance
            cmdText = cmdText & ", PayTotal = " & record.PayTotal
            cmdText = cmdText & ", Completely = " & record.Completely
            cmdText = cmdText & " WHERE CustNo = " & CSQ(record.CustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(record.InvNumber)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to outstanding!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Same update as EditOutstanding, but with the silent import error handling of
    ''' AddOutstanding_Import: False plus ERR, and no log.
    ''' </summary>
    Public Function EditOutstanding_Import(ByVal record As OutstandingType) As Boolean
        Try
            cmdText = "UPDATE Outstanding SET"
            cmdText = cmdText & " InvDate = " & CSQ(record.InvDate)
            cmdText = cmdText & ", Balance = " & record.Balance
            cmdText = cmdText & ", PayTotal = " & record.PayTotal
            cmdText = cmdText & ", Completely = " & record.Completely
            cmdText = cmdText & " WHERE CustNo = " & CSQ(record.CustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(record.InvNumber)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every invoice of the customer, so the returned count can be greater than 1. Unlike
    ''' the single-invoice delete, nothing is passed to Save_Log.
    ''' </summary>
    Public Function DeleteOutstandingByCust(ByVal iCustNo As String) As Short
        Try
            cmdText = "DELETE FROM Outstanding"
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record from outstanding!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Deletes at most the row for one customer and invoice pair, and logs only when a row was
    ''' actually removed.
    ''' </summary>
    Public Function DeleteOutstandingByCustByInv(ByVal iCustNo As String, ByVal iInvNo As String) As Short
        Try
            cmdText = "DELETE FROM Outstanding"
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iCustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(iInvNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from outstanding!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Moves one invoice from the old customer number to the new one. The WHERE clause needs both
    ''' the old CustNo and the invoice number, so a wrong old number updates nothing and returns 0.
    ''' No log is written.
    ''' </summary>
    Public Function EditCustNoOfOutstanding(ByVal iInvNo As String, ByVal iOldCustNo As String, ByVal iNewCustNo As String) As Short
        Try
            cmdText = "UPDATE Outstanding SET "
            cmdText = cmdText & " CustNo = " & CSQ(iNewCustNo)
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iOldCustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(iInvNo)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Outstanding!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Fills a DataSet with a single table named "Outstanding". On error, the return value is
    ''' Nothing rather than an empty DataSet, so callers must check for Nothing before reading
    ''' Tables.
    ''' </summary>
    Public Function GetOutstandingByCust(ByVal iCustNo As String) As DataSet
        Try
            cmdText = "SELECT CustNo, InvNumber, InvDate, Balance, PayTotal, Completely"
            cmdText = cmdText & " FROM Outstanding"
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iCustNo)
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read outstanding data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the same table shape as GetOutstandingByCust, limited to one invoice; when there is
    ''' no match, the table simply has zero rows.
    ''' </summary>
    Public Function GetOutstandingByCustByInv(ByVal iCustNo As String, ByVal iInvNo As String) As DataSet
        Try
            cmdText = "SELECT CustNo, InvNumber, InvDate, Balance, PayTotal, Completely"
            cmdText = cmdText & " FROM Outstanding"
            cmdText = cmdText & " WHERE CustNo = " & CSQ(iCustNo)
            cmdText = cmdText & " AND InvNumber = " & CSQ(iInvNo)
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read outstanding data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds CustName from the join. The row filter comes from the IN subquery on Customer.RouteNo,
    ''' so only customers on the given route are returned.
    ''' </summary>
    Public Function GetOutstandingByRoute(ByVal iRouteNo As String) As DataSet
        Try
            cmdText = "SELECT o.CustNo, c.CustName, o.InvNumber, o.InvDate, o.Balance, o.PayTotal, o.Completely"
            cmdText = cmdText & " FROM Outstanding o"
            cmdText = cmdText & " INNER JOIN Customer c ON o.CustNo = c.CustNo"
            cmdText = cmdText & " WHERE o.CustNo IN (SELECT c.CustNo FROM Customer c WHERE RouteNo = " & CSQ(iRouteNo) & ")"
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read outstanding data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Limits rows to customers whose GroupCode matches. Between includes both ends, so an invoice
    ''' dated exactly iFromDate or iToDate is returned. The dates go through CSQ, so the comparison
    ''' follows however InvDate is stored.
    ''' </summary>
    Public Function GetOutstandingByTripGroupByDate(ByVal iGroupCode As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            cmdText = "SELECT o.CustNo, c.CustName, c.OneTime, o.InvNumber, o.InvDate, o.Balance, o.PayTotal, o.Completely"
            cmdText = cmdText & " FROM Outstanding o"
            cmdText = cmdText & " INNER JOIN Customer c ON o.CustNo = c.CustNo"
            cmdText = cmdText & " WHERE o.CustNo IN (SELECT c.CustNo FROM Customer c WHERE GroupCode = " & CSQ(iGroupCode) & ")"
            cmdText = cmdText & " AND o.InvDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            cmdText = cmdText & " ORDER BY InvNumber"
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read outstanding data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query as GetOutstandingByTripGroupByDate, plus an exact match of Completely to iStatus.
    ''' iStatus is appended as a number, so only rows with that status value come back.
    ''' </summary>
    Public Function GetOutstandingByTripGroupByDateByStatus(ByVal iGroupCode As String, ByVal iFromDate As String, ByVal iToDate As String, ByVal iStatus As Short) As DataSet
        Try
            cmdText = "SELECT o.CustNo, c.CustName, c.OneTime, o.InvNumber, o.InvDate, o.Balance, o.PayTotal, o.Completely"
            cmdText = cmdText & " FROM Outstanding o"
            cmdText = cmdText & " INNER JOIN Customer c ON o.CustNo = c.CustNo"
            cmdText = cmdText & " WHERE o.CustNo IN (SELECT c.CustNo FROM Customer c WHERE GroupCode = " & CSQ(iGroupCode) & ")"
            cmdText = cmdText & " AND o.InvDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            cmdText = cmdText & " AND o.Completely = " & iStatus
            cmdText = cmdText & " ORDER BY InvNumber"
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read outstanding data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Filters on the first 10 characters of o.last_modified, not on InvDate. iFromDate and iToDate
    ''' must therefore use the same leading format as that column's text. Customers come from
    ''' CustomerRoute, reached through the route of the salesperson.
    ''' </summary>
    Public Function GetOutstandingBySalesByTime(ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            cmdText = "SELECT o.CustNo, c.CustName, c.OneTime, o.InvNumber, o.InvDate, o.Balance, o.PayTotal, o.Completely"
            cmdText = cmdText & " FROM Outstanding o"
            cmdText = cmdText & " INNER JOIN Customer c ON o.CustNo = c.CustNo"
            ' The route lookup uses "=" against a subquery. If RouteInfo holds several rows for
            ' one SalesNo, the database rejects the statement, and the catch below returns
            ' Nothing.
            cmdText = cmdText & " WHERE o.CustNo IN (SELECT CustNo FROM CustomerRoute WHERE RouteNo = (SELECT RouteNo FROM RouteInfo WHERE SalesNo = " & CSQ(iSalesNo) & "))"
            cmdText = cmdText & " AND left(o.last_modified, 10) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            cmdText = cmdText & " ORDER BY o.InvNumber"
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same columns and last_modified window as GetOutstandingByTime's sales variant, but for every
    ''' customer. The inner join still drops any outstanding row whose CustNo has no Customer
    ''' record.
    ''' </summary>
    Public Function GetOutstandingByTime(ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            cmdText = "SELECT o.CustNo, c.CustName, c.OneTime, o.InvNumber, o.InvDate, o.Balance, o.PayTotal, o.Completely"
            cmdText = cmdText & " FROM Outstanding o"
            cmdText = cmdText & " INNER JOIN Customer c ON o.CustNo = c.CustNo"
            cmdText = cmdText & " WHERE left(o.last_modified, 10) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            cmdText = cmdText & " ORDER BY o.InvNumber"
            Dim _ds As New DataSet
            Fill_DataSet(_ds, "Outstanding")
            Return _ds
        Catch ex As Exception
            MessageBox.Show("Could not read payment data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
End Class
