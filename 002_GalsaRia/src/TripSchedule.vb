Option Compare Text

Imports System.Data.SqlClient
''' <summary>
''' Every method writes its SQL into the inherited cmdText and only then calls Execute_NonQuery or
''' Fill_DataTable, which take no SQL argument, so that order must be kept. cmdText still holds the
''' statement afterward, and that text is what gets passed to LANRERO.Save_Log. Each value goes
''' through CSQ before it is concatenated into the statement.
''' </summary>
Public Class TripSchedule
    Inherits Database
#Region "TYPE"
    ''' <summary>
    ''' Holds one schedule row; the insert methods below read only SalesNo, GroupCode and VisitDate
    ''' from it.
    ''' </summary>
    Public Structure TripScheduleType
        Friend IsRecord As Boolean
        Friend SalesNo As String
        Friend GroupCode As String
        Friend VisitDate As String
    End Structure
#End Region
#Region "VARIABLE"
    ''' <summary>
    ''' Last error text for the import path, which reports failures here instead of in a dialog;
    ''' callers read it through ERR.
    ''' </summary>
    Dim _ERR As String
    ''' <summary>
    ''' Assigning any value through this property clears the message rather than storing the
    ''' assigned value, so setting ERR is how a caller resets it between import rows.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(value As String)
            _ERR = ""
        End Set
    End Property
#End Region
#Region "FUNCTION & SUB"
    ''' <summary>
    ''' Interactive insert: returns True only when at least one row was written, and logs the
    ''' statement only in that case; on an exception it shows a dialog and returns False.
    ''' </summary>
    Public Function AddTripSchedule(ByVal record As TripScheduleType) As Boolean
        Try
            cmdText = " INSERT INTO TripSchedule(SalesNo, GroupCode, VisitDate) VALUES(" & CSQ(record.SalesNo) & ", " & CSQ(record.GroupCode) & ", " & CSQ(record.VisitDate) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                AddTripSchedule = True
                ' The 1 sits in the second numeric argument for inserts, the third for updates and
                ' the fourth for deletes throughout these classes.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                AddTripSchedule = False
            End If
        Catch ex As Exception
            AddTripSchedule = False
            MessageBox.Show("Could not add new record to TripSchedule!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same insert as AddTripSchedule but silent, for bulk import: it writes no log entry and shows
    ''' no dialog, and on failure it leaves the reason in _ERR so the caller can collect it row by
    ''' row.
    ''' </summary>
    Public Function AddTripSchedule_Import(ByVal record As TripScheduleType) As Boolean
        Try
            cmdText = "INSERT INTO TripSchedule(SalesNo, GroupCode, VisitDate) VALUES(" & CSQ(record.SalesNo) & ", " & CSQ(record.GroupCode) & ", " & CSQ(record.VisitDate) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddTripSchedule_Import = True
            Else
                AddTripSchedule_Import = False
                ' Zero rows came back without an exception, so the reason is taken from the base
                ' class's _ERR_MSG.
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddTripSchedule_Import = False
        End Try
    End Function
    ''' <summary>
    ''' Removes every visit of one salesperson within one trip group and returns the row count held
    ''' in recordAffect; a log entry is written only when something was deleted.
    ''' </summary>
    Public Function DeleteTripSchedule_TripGroup(ByVal iSalesNo As String, ByVal iGroupCode As String) As Int16
        Try
            cmdText = "DELETE FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND GroupCode = " & CSQ(iGroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of TripSchedule!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteTripSchedule_TripGroup = recordAffect
    End Function
    ''' <summary>
    ''' Removes all of a salesperson's schedule rows, whatever their group or date.
    ''' </summary>
    Public Function DeleteTripSchedule(ByVal iSalesNo As String) As Int16
        Try
            cmdText = "DELETE FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of TripSchedule!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteTripSchedule = recordAffect
    End Function
    ''' <summary>
    ''' Deletes one salesperson's rows on one date across all groups; unlike the single-key
    ''' overload, this overload and the three-key one write no log entry.
    ''' </summary>
    Public Function DeleteTripSchedule(ByVal iSalesNo As String, ByVal iVisitDate As String) As Int16
        Try
            cmdText = "DELETE FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND VisitDate = " & CSQ(iVisitDate)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of TripSchedule!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteTripSchedule = recordAffect
    End Function
    ''' <summary>
    ''' Narrowest delete: matches a single salesperson, group and date together.
    ''' </summary>
    Public Function DeleteTripSchedule(ByVal iSalesNo As String, ByVal iGroupCode As String, ByVal iVisitDate As String) As Int16
        Try
            cmdText = "DELETE FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND GroupCode = " & CSQ(iGroupCode) & " AND VisitDate = " & CSQ(iVisitDate)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of TripSchedule!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DeleteTripSchedule = recordAffect
    End Function
    ''' <summary>
    ''' Returns one row per distinct visit date, newest first, plus a VisitDateDisplay column for
    ''' showing the date. An empty iGroupCode leaves the group filter out, so every group is
    ''' included.
    ''' </summary>
    Public Function GetVisitDate(ByVal iSalesNo As String, Optional ByVal iGroupCode As String = "") As DataTable
        Try
            cmdText = " SELECT VisitDate"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    ' The substring positions assume VisitDate is text in yyyy-mm-dd form.
                    ' Characters 9-10 are the day, 6-7 the month and 1-4 the year, so the display
                    ' value comes out as dd/mm/yyyy.
                    cmdText = cmdText & " ,concat(substring(VisitDate,9,2) ,'/' , substring(VisitDate,6,2) ,'/', substring(VisitDate,1,4)) AS VisitDateDisplay"
                Case Else
                    ' Same rearrangement for every other driver, using + as the string join
                    ' operator in place of concat.
                    cmdText = cmdText & ",(substring(VisitDate,9,2) +'/' + substring(VisitDate,6,2) +'/'+ substring(VisitDate,1,4)) As VisitDateDisplay"
            End Select
            cmdText = cmdText & " FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo)
            ' A Nothing argument fails on .Length; the exception is caught below and the method
            ' returns Nothing.
            If iGroupCode.Length > 0 Then cmdText = cmdText & " AND GroupCode =" & CSQ(iGroupCode)
            ' GROUP BY on VisitDate folds rows that share a date but belong to different groups
            ' into one. With yyyy-mm-dd text, descending string order is also latest date first.
            cmdText = cmdText & " GROUP BY VisitDate ORDER BY VisitDate DESC"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            ' On any error, the readers in this class show a dialog and return Nothing, so callers
            ' must check for Nothing before using the table.
            GetVisitDate = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetVisitDate = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns all of one salesperson's rows sorted by group and then by date, without a display
    ''' column.
    ''' </summary>
    Public Function GetTripSchedule(ByVal iSalesNo As String) As DataTable
        Try
            cmdText = "SELECT SalesNo, GroupCode , VisitDate FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " ORDER BY GroupCode, VisitDate"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripSchedule = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripSchedule = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like the single-argument overload but is limited to one group and adds
    ''' VisitDateDisplay.
    ''' </summary>
    Public Function GetTripSchedule(ByVal iSalesNo As String, ByVal iGroupCode As String) As DataTable
        Try
            cmdText = "SELECT SalesNo, GroupCode , VisitDate"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & ", concat(substring(VisitDate,9,2) ,'/' , substring(VisitDate,6,2) ,'/', substring(VisitDate,1,4)) As VisitDateDisplay"
                Case Else
                    ' CONVERT style 103 formats a SQL Server datetime as dd/mm/yyyy. The CAST
                    ' needs VisitDate text that SQL Server can parse as a date; if it can't, the
                    ' query fails and the method returns Nothing.
                    cmdText = cmdText & ", CONVERT(VARCHAR(10), CAST(VisitDate AS DATETIME), 103) As VisitDateDisplay"
            End Select
            cmdText = cmdText & " FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND GroupCode = " & CSQ(iGroupCode) & " ORDER BY VisitDate"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripSchedule = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripSchedule = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists which groups one salesperson visits on a given date, sorted by group.
    ''' </summary>
    Public Function GetTripScheduleByVisitDate(ByVal iSalesNo As String, ByVal iVisitDate As String) As DataTable
        Try
            cmdText = "SELECT SalesNo, GroupCode, VisitDate FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND VisitDate = " & CSQ(iVisitDate) & " ORDER BY GroupCode"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripScheduleByVisitDate = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripScheduleByVisitDate = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The INNER JOIN adds GroupName but leaves out any schedule row whose GroupCode has no match
    ''' in TripGroup.
    ''' </summary>
    Public Function GetTripScheduleBySalesNo(ByVal iSalesNo As String) As DataTable
        Try
            cmdText = "SELECT s.SalesNo, s.GroupCode, g.GroupName, s.VisitDate FROM TripSchedule s INNER JOIN TripGroup g ON s.GroupCode = g.GroupCode WHERE s.SalesNo = " & CSQ(iSalesNo) & " ORDER BY s.GroupCode, s.VisitDate"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripScheduleBySalesNo = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripScheduleBySalesNo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Grouping by all three selected columns returns each of the salesperson's trip groups once,
    ''' however many dates it has.
    ''' </summary>
    Public Function GetTripScheduleBySalesNo_GroupBy_TripGroup(ByVal iSalesNo As String) As DataTable
        Try
            cmdText = "SELECT s.SalesNo, s.GroupCode, g.GroupName FROM TripSchedule s INNER JOIN TripGroup g ON s.GroupCode = g.GroupCode WHERE s.SalesNo = " & CSQ(iSalesNo) & " Group by s.SalesNo, s.GroupCode, g.GroupName ORDER BY s.GroupCode"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripScheduleBySalesNo_GroupBy_TripGroup = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripScheduleBySalesNo_GroupBy_TripGroup = Nothing
        End Try
    End Function
    ''' <summary>
    ''' BETWEEN includes both end dates. With dates kept as yyyy-mm-dd text, the string comparison
    ''' follows calendar order, so the range behaves chronologically.
    ''' </summary>
    Public Function GetTripScheduleLongTime(ByVal iSalesNo As String, ByVal iStartVisitDate As String, ByVal iEndVisitDate As String) As DataTable
        Try
            cmdText = "SELECT SalesNo, GroupCode, VisitDate FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND (VisitDate Between " & CSQ(iStartVisitDate) & " AND " & CSQ(iEndVisitDate) & ") ORDER BY GroupCode"
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            GetTripScheduleLongTime = tblTripSchedule
        Catch ex As Exception
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripScheduleLongTime = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when at least one row matches all three keys. A failed query also gives False,
    ''' after recording the message in _ERR and showing a dialog, so False alone does not prove the
    ''' row is absent.
    ''' </summary>
    Public Function IsExistTripSchedule(ByVal iSalesNo As String, ByVal iGroupCode As String, ByVal iVisitDate As String) As Boolean
        Try
            cmdText = "SELECT * FROM TripSchedule WHERE SalesNo = " & CSQ(iSalesNo) & " AND GroupCode = " & CSQ(iGroupCode) & " AND VisitDate = " & CSQ(iVisitDate)
            Dim tblTripSchedule As New DataTable("TripSchedule")
            Fill_DataTable(tblTripSchedule, "TripSchedule")
            If tblTripSchedule.Rows.Count > 0 Then
                IsExistTripSchedule = True
            Else
                IsExistTripSchedule = False
            End If
        Catch ex As Exception
            IsExistTripSchedule = False
            _ERR = ex.Message
            MessageBox.Show("Could not read TripSchedule data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Sets last_modified to the server's current time on every member row of the group. Returns
    ''' False without a dialog when no row matches, and logs only when at least one row changed.
    ''' </summary>
    Friend Function Update_TripGroupMember_last_modified(ByVal xGroupCode As String) As Boolean
        Try
            cmdText = " UPDATE TripGroupMember SET"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    ' MySQL spells the current-time function Now(); the Else branch uses the SQL
                    ' Server form GETDATE().
                    cmdText = cmdText & " last_modified = Now()"
                Case Else
                    cmdText = cmdText & " last_modified = GETDATE()"
            End Select
            cmdText = cmdText & " WHERE GroupCode = " & CSQ(xGroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Update_TripGroupMember_last_modified = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_TripGroupMember_last_modified = False
            End If
        Catch ex As Exception
            Update_TripGroupMember_last_modified = False
            MessageBox.Show(ex.Message, "Update_TripGroupMember_last_modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same timestamp update, applied to the TripGroup row itself.
    ''' </summary>
    Friend Function Update_TripGroup_last_modified(ByVal xGroupCode As String) As Boolean
        Try
            cmdText = " UPDATE TripGroup SET"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & " last_modified = Now()"
                Case Else
                    cmdText = cmdText & " last_modified = GETDATE()"
            End Select
            cmdText = cmdText & " WHERE GroupCode = " & CSQ(xGroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Update_TripGroup_last_modified = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_TripGroup_last_modified = False
            End If
        Catch ex As Exception
            Update_TripGroup_last_modified = False
            MessageBox.Show(ex.Message, "Update_TripGroup_last_modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same timestamp update on every schedule row of the group, across all salespeople.
    ''' </summary>
    Friend Function Update_TripSchedule_last_modified(ByVal xGroupCode As String) As Boolean
        Try
            cmdText = " UPDATE TripSchedule SET"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & " last_modified = Now()"
                Case Else
                    cmdText = cmdText & " last_modified = GETDATE()"
            End Select
            cmdText = cmdText & " WHERE GroupCode = " & CSQ(xGroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Update_TripSchedule_last_modified = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_TripSchedule_last_modified = False
            End If
        Catch ex As Exception
            Update_TripSchedule_last_modified = False
            MessageBox.Show(ex.Message, "Update_TripSchedule_last_modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region
End Class
