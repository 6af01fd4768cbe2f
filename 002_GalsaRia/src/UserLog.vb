' Reads and writes rows of the UserLOG table by building SQL text in the inherited cmdText and
' then running it with Execute_NonQuery or Me.Fill_DataSet. Saving inserts or updates one row,
' chosen by the IsRecord flag. Deleting removes rows either by user or by a LogDate range. The
' select methods fill a caller-supplied DataSet under the table name UserLog. Each method
' overwrites cmdText before running it, and each of the save, delete and select methods catches
' its own exceptions, shows them in a message box and falls back to False or to the DataSet it was
' given.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class UserLog
    Inherits Database

    ''' <summary>
    ''' One UserLOG row as passed to Save_UserLog. IsRecord is not a column; it only picks UPDATE or
    ''' INSERT. Seq is used only to find the row on update.
    ''' </summary>
    Structure UserLogRecord
        Friend IsRecord As Boolean
        Friend Seq As Integer
        Friend UserID As String
        ''' <summary>
        ''' LogDate is text: the MySQL branches parse it as year, month and day separated by
        ''' slashes, and the range filters compare it with BETWEEN.
        ''' </summary>
        Friend LogDate As String
        Friend LogTime As String
        Friend ScreenName As String
        Friend MainMenu As String
        Friend TaskID As String
        Friend ChangeData As String
        Friend CmdText As String
        ''' <summary>
        ''' Viewed through Approved go into the SQL as bare numbers, so a Viewed of 1 appends the
        ''' text 1, while the string fields all pass through CSQ.
        ''' </summary>
        Friend Viewed As Short
        Friend Created As Short
        Friend Modified As Short
        Friend Deleted As Short
        Friend Approved As Short
        Friend Status As String
    End Structure

    Private _ERR As String
    Private _Seq As Integer

#Region " ======= Property ======================================================================================= "

    Friend ReadOnly Property [ERR]() As String
        Get
            Return _ERR
        End Get
    End Property

    Friend Property Seq() As Integer
        Get
            Return _Seq
        End Get
        Set(ByVal Value As Integer)
            _Seq = Value
        End Set
    End Property

#End Region

#Region " ======= Save_UserLog ================================================================================= "

    ''' <summary>
    ''' IsRecord picks the statement: True rewrites the existing row, False inserts a new one. Returns
    ''' True only when at least one row was affected. Errors are shown in a message box and give
    ''' False.
    ''' </summary>
    Friend Function Save_UserLog(ByVal rUserLog As UserLogRecord) As Boolean
        Try
            ' The UPDATE matches on trimmed UserID and Seq, so only the one log row identified by
            ' Seq gets these values.
            If rUserLog.IsRecord Then
                Me.cmdText = " UPDATE UserLOG SET" & _
                                " LogDate = " & CSQ(rUserLog.LogDate) & "" & _
                                ",LogTime = " & CSQ(rUserLog.LogTime) & "" & _
                                ",MainMenu = " & CSQ(rUserLog.MainMenu) & "" & _
                                ",TaskID = " & CSQ(rUserLog.TaskID) & "" & _
                                ",ScreenName = " & CSQ(rUserLog.ScreenName) & "" & _
                                ",ChangeData = " & CSQ(rUserLog.ChangeData) & "" & _
                                ",CmdText = " & CSQ(rUserLog.CmdText) & "" & _
                                ",Viewed = " & rUserLog.Viewed & "" & _
                                ",Created = " & rUserLog.Created & "" & _
                                ",Modified = " & rUserLog.Modified & "" & _
                                ",Deleted = " & rUserLog.Deleted & "" & _
                                ",Approved = " & rUserLog.Approved & "" & _
                                ",Status = " & CSQ(rUserLog.Status) & "" & _
                                " WHERE RTRIM(UserID) = " & CSQ(rUserLog.UserID.Trim) & _
                                " AND Seq = " & rUserLog.Seq
            Else
                ' Seq is not in the column list, so rUserLog.Seq is ignored here and the stored
                ' Seq comes from the table itself. UserID is trimmed before it is written.
                Me.cmdText = " INSERT INTO UserLOG(UserID,LogDate,LogTime,MainMenu,TaskID,ScreenName,ChangeData,CmdText,Viewed,Created,Modified,Deleted,Approved,Status) VALUES( " & _
                                "" & CSQ(rUserLog.UserID.Trim) & "" & _
                                "," & CSQ(rUserLog.LogDate) & "" & _
                                "," & CSQ(rUserLog.LogTime) & "" & _
                                "," & CSQ(rUserLog.MainMenu) & "" & _
                                "," & CSQ(rUserLog.TaskID) & "" & _
                                "," & CSQ(rUserLog.ScreenName) & "" & _
                                "," & CSQ(rUserLog.ChangeData) & "" & _
                                "," & CSQ(rUserLog.CmdText) & "" & _
                                "," & rUserLog.Viewed & "" & _
                                "," & rUserLog.Created & "" & _
                                "," & rUserLog.Modified & "" & _
                                "," & rUserLog.Deleted & "" & _
                                "," & rUserLog.Approved & "" & _
                                "," & CSQ(rUserLog.Status) & "" & _
                            ")"
            End If

            ' Returns False both when no row matched and, through the Catch, when the statement
            ' fails. Only the failure shows a message.
            Me.recordAffect = Execute_NonQuery()
            If Me.recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Save_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return False

    End Function

#End Region

#Region " ======= Delete_UserLog =============================================================================== "

    Friend Function Delete_UserLog(ByVal iUserID As String) As Boolean
        Try
            ' RTRIM on the column and Trim on the argument let an ID stored with trailing spaces
            ' still match. Every log row of that user is removed, not just one. A Nothing iUserID
            ' throws at Trim, which the Catch turns into a message and False.
            Me.cmdText = "DELETE FROM UserLOG WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim)

            Me.recordAffect = Execute_NonQuery()
            If Me.recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return False

    End Function

    Friend Function Delete_UserLog(ByVal iFromLogDate As String, ByVal iToLogDate As String) As Boolean
        Try
            ' BETWEEN includes both bounds. If iFromLogDate sorts after iToLogDate, no row
            ' matches, nothing is deleted and the function returns False.
            Me.cmdText = "DELETE FROM UserLOG" & _
                         " WHERE LogDate BETWEEN " & CSQ(iFromLogDate) & " AND " & CSQ(iToLogDate)
            Me.recordAffect = Execute_NonQuery()
            If Me.recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return False

    End Function

#End Region

#Region " ======= Select_UserLog ================================================================================ "

    Friend Function Select_UserLog(ByRef dsData As DataSet) As DataSet
        Try
            ' This overload has no driver branch and always uses the CONVERT form, where style 103
            ' renders the date as dd/mm/yyyy before LogTime is appended after a space. Rows whose
            ' UserID is rbsadmin are left out.
            Me.cmdText = " SELECT Seq,UserID,LogDate,LogTime,MainMenu,TaskID,ScreenName " & _
                            ",ChangeData,CmdText,Viewed,Created,Modified,Deleted,Approved,Status " & _
                            ",(CONVERT(VARCHAR(10),CAST(LogDate AS DATETIME), 103)+' '+LogTime) AS LogDateTime " & _
                         "FROM UserLOG " & _
                         "WHERE UserID NOT IN ('rbsadmin') " & _
                         "ORDER BY Seq,UserID,LogDate,LogTime"
            ' dsData is filled in place under the table name UserLog, and the same reference is
            ' returned even after an error, so callers can use either the argument or the result.
            Me.Fill_DataSet(dsData, "UserLog")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData

    End Function

    Friend Function Select_UserLog(ByRef dsData As DataSet, ByVal iUserID As String) As DataSet
        Try
            Me.cmdText = " SELECT Seq,UserID,LogDate,LogTime,MainMenu,TaskID,ScreenName " & _
                            ",ChangeData,CmdText,Viewed,Created,Modified,Deleted,Approved,Status"
            ' Option Compare Text makes this comparison ignore case, so the MySQL branch is taken
            ' whatever case the driver name is stored in. The two branches differ only in how
            ' LogDateTime is built; the MySQL form '%d %b %Y' gives day, short month name and
            ' four-digit year.
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                Me.cmdText &= " , concat(date_format(STR_TO_DATE(LogDate,'%Y/%m/%d'),'%d %b %Y') , ' ' , LogTime) AS LogDateTime"
            Else
                Me.cmdText &= " ,(CONVERT(VARCHAR(10),CAST(LogDate AS DATETIME), 103)+' '+LogTime) AS LogDateTime"
            End If
            ' ORDER BY puts Seq first, so UserID, LogDate and LogTime only order rows that share
            ' the same Seq.
            Me.cmdText &= " FROM UserLOG" & _
                          " WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim) & "" & _
                          " AND UserID NOT IN ('rbsadmin')" & _
                          " ORDER BY Seq,UserID,LogDate,LogTime"
            Me.Fill_DataSet(dsData, "UserLog")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData

    End Function

    ''' <summary>
    ''' Filters on one user and an inclusive LogDate range, and adds UserName from UserAccount. The
    ''' columns come back in a different order from the plain selects, with UserID and LogDateTime
    ''' first, so callers reading by position depend on this list.
    ''' </summary>
    Friend Function Select_UserLog_View(ByRef dsData As DataSet _
                                         , ByVal iUserID As String _
                                         , ByVal iFromLogDate As String _
                                         , ByVal iToLogDate As String) As DataSet
        Try
            Me.cmdText = " SELECT UL.UserID"
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                Me.cmdText &= " , concat(date_format(STR_TO_DATE(UL.LogDate,'%Y/%m/%d'),'%d %b %Y') , ' ' , LogTime) AS LogDateTime"
            Else
                Me.cmdText &= " ,(CONVERT(VARCHAR(10),CAST(UL.LogDate AS DATETIME), 103)+' '+LogTime) AS LogDateTime"
            End If
            ' The LEFT OUTER JOIN keeps log rows whose UserID has no UserAccount row; for those
            ' rows UserName comes back as NULL.
            Me.cmdText &= " ,UL.MainMenu,UL.ScreenName" & _
                                    " ,UL.Viewed,UL.Created,UL.Modified,UL.Deleted,UL.Approved,UL.Status" & _
                                    " ,UA.UserName" & _
                                    " ,UL.ChangeData,UL.CmdText" & _
                          " FROM UserLOG UL LEFT OUTER JOIN UserAccount UA ON UL.UserID = UA.UserID" & _
                          " WHERE RTRIM(UL.UserID) = " & CSQ(iUserID.Trim) & _
                          " AND UL.LogDate BETWEEN " & CSQ(iFromLogDate) & " AND " & CSQ(iToLogDate) & _
                          " AND UL.UserID NOT IN ('rbsadmin')" & _
                          " ORDER BY UL.Seq,UL.UserID,UL.LogDate,UL.LogTime"
            Me.Fill_DataSet(dsData, "UserLog")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserLog_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData

    End Function

    ''' <summary>
    ''' Runs the same query as the view overload above without the user filter, so it returns every
    ''' user's rows in the range except rbsadmin. Its error caption reads Select_UserLog rather than
    ''' Select_UserLog_View.
    ''' </summary>
    Friend Function Select_UserLog_View(ByRef dsData As DataSet _
                                        , ByVal iFromLogDate As String _
                                        , ByVal iToLogDate As String) As DataSet
        Try
            Me.cmdText = " SELECT UL.UserID"
            If LANRERO.DB_DRIVER = "MySQL ODBC" Then
                Me.cmdText &= " , concat(date_format(STR_TO_DATE(UL.LogDate,'%Y/%m/%d'),'%d %b %Y') , ' ' , LogTime) AS LogDateTime"
            Else
                Me.cmdText &= " ,(CONVERT(VARCHAR(10),CAST(UL.LogDate AS DATETIME), 103)+' '+LogTime) AS LogDateTime"
            End If
            Me.cmdText &= " ,UL.MainMenu,UL.ScreenName" & _
                                  " ,UL.Viewed,UL.Created,UL.Modified,UL.Deleted,UL.Approved,UL.Status" & _
                                  " ,UA.UserName" & _
                                  " ,UL.ChangeData,UL.CmdText" & _
                          " FROM UserLOG UL LEFT OUTER JOIN UserAccount UA ON UL.UserID = UA.UserID" & _
                          " WHERE UL.LogDate BETWEEN " & CSQ(iFromLogDate) & " AND " & CSQ(iToLogDate) & _
                          " AND UL.UserID NOT IN ('rbsadmin')" & _
                          " ORDER BY UL.Seq,UL.UserID,UL.LogDate,UL.LogTime"
            Me.Fill_DataSet(dsData, "UserLog")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserLog", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData

    End Function

#End Region

End Class
