' Reads and writes group accounts and their per-menu permission rows by building SQL text into the
' inherited cmdText and then calling an inherited executor that takes no arguments. So cmdText
' must be assigned just before each Execute_NonQuery, Execute_Reader, Execute_Scalar_Integer or
' Fill_DataSet call, and the next method overwrites it. After a successful insert, update or
' delete, that same cmdText is passed to Save_Log. Each query method catches its own exceptions,
' shows them in a message box and returns False, a default or partly filled record, or the passed
' DataSet, so callers never receive an exception.
Option Compare Text
Option Strict On
Public Class GroupAccount
    Inherits Database

#Region "Structures"
    ''' <summary>
    ''' IsRecord records whether the row was found in the table; Save_GroupAccount uses it to choose
    ''' between UPDATE and INSERT, so a record returned by Get_GroupAccount saves back to the same
    ''' row.
    ''' </summary>
    Public Structure GroupAccountRecord
        Friend IsRecord As Boolean
        Friend GroupID As String
        Friend GroupName As String
        ''' <summary>
        ''' Active is concatenated into the SQL as a bare number, so whatever Int16 value is stored
        ''' here is written as is.
        ''' </summary>
        Friend Active As Int16
    End Structure
#End Region

#Region "Declare Variables"
    Private _ERR As String
    Private _GroupID As String
#End Region

#Region "Public Function"
    Friend Function Save_GroupAccount(ByVal rGroupAccount As GroupAccountRecord) As Boolean
        Try
            ' A record with IsRecord False becomes an INSERT, so saving one whose GroupID already
            ' exists depends on the table rejecting the duplicate, which surfaces through the
            ' Catch as False.
            If rGroupAccount.IsRecord = True Then
                ' GroupID is trimmed and matched against RTRIM(GroupID), so trailing spaces on
                ' either side do not prevent a match; GroupName is stored untrimmed.
                cmdText = " UPDATE GroupAccount SET GroupName = " & CSQ(rGroupAccount.GroupName) & _
                          ",Active = " & rGroupAccount.Active & " WHERE RTRIM(GroupID) = " & CSQ(rGroupAccount.GroupID.Trim)
            Else
                cmdText = " INSERT INTO GroupAccount(GroupID,GroupName,Active) VALUES( " & CSQ(rGroupAccount.GroupID.Trim) & "," & CSQ(rGroupAccount.GroupName) & "," & rGroupAccount.Active & ")"
            End If

            ' recordAffect is an inherited field shared by every method, so it holds only the
            ' result of the most recent call.
            recordAffect = Execute_NonQuery()

            ' An UPDATE whose GroupID matches no row affects 0 rows and returns False without
            ' logging anything.
            If recordAffect > 0 Then
                Save_GroupAccount = True
                If rGroupAccount.IsRecord = True Then
                    ' Inserts and updates log identically except for which numeric flag is 1: the
                    ' second for an insert, the third for an update, and the fourth for the
                    ' deletes below.
                    Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Else
                    Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                End If
            Else
                Save_GroupAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Save_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save_GroupAccount = False
        End Try
    End Function

    Friend Function Delete_GroupAccount(ByVal iGroupID As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Delete_GroupAccount = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_GroupAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete_GroupAccount = False
        End Try
    End Function

    ''' <summary>
    ''' Removes every permission row for the group; a group that had none deletes 0 rows and returns
    ''' False, so False here does not by itself mean an error occurred.
    ''' </summary>
    Friend Function Delete_GroupPermission(ByVal iGroupID As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupPermission WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Delete_GroupPermission = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_GroupPermission = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_GroupPermission", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete_GroupPermission = False
        End Try
    End Function

    Friend Function Get_GroupAccount(ByVal iGroupID As String) As GroupAccountRecord
        Dim rGroupAccount As New GroupAccountRecord
        Try
            cmdText = " SELECT GroupID,GroupName,Active FROM GroupAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            ' Execute_Reader runs the current cmdText, and its rows are read through the inherited
            ' Odbc_Dr.
            Execute_Reader()

            ' Only the ODBC connection type is handled; under any other type the record keeps its
            ' defaults: IsRecord False, Active 0 and Nothing strings.
            Select Case Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read = True Then
                        rGroupAccount.IsRecord = True
                        ' GroupID is copied from the argument as passed, not from the row, so any
                        ' trailing spaces the caller supplied are kept.
                        rGroupAccount.GroupID = iGroupID
                        rGroupAccount.GroupName = CV.String(Odbc_Dr("GroupName"))
                        rGroupAccount.Active = CV.Bit(Odbc_Dr("Active"))
                    Else
                        ' Not found yields a blank record with IsRecord False that still carries
                        ' the requested GroupID, so saving it inserts that ID.
                        rGroupAccount.IsRecord = False
                        rGroupAccount.GroupID = iGroupID
                        rGroupAccount.GroupName = ""
                        rGroupAccount.Active = 0
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return rGroupAccount
    End Function

    ''' <summary>
    ''' The DataSet passed in is filled under the table name "GroupAccount", and the same object is
    ''' returned.
    ''' </summary>
    Friend Function Select_GroupAccount(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT GroupID,GroupName,Active FROM GroupAccount ORDER BY GroupName"
            Call Fill_DataSet(dsData, "GroupAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    Friend Function Select_GroupAccount_Show(ByRef dsData As DataSet) As DataSet
        Try
            ' UNION puts a placeholder row ahead of the real groups and also drops duplicate rows;
            ' the ORDER BY applies to the combined result, and the leading space in ' #0Select'
            ' sorts it before IDs that begin with a digit or letter under ordinary collations.
            cmdText = " SELECT ' #0Select' AS GroupID, '== Select Group-==' AS GroupName,0 AS Active UNION"
            cmdText += " SELECT GroupID,GroupName,Active FROM GroupAccount ORDER BY GroupID,GroupName"
            Call Fill_DataSet(dsData, "GroupAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' The iActive filter applies only to the second SELECT, so the placeholder row with Active 0
    ''' appears whichever value is passed.
    ''' </summary>
    Friend Function Select_GroupAccount_Show(ByRef dsData As DataSet, ByVal iActive As Int16) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS GroupID, '== Select Group-==' AS GroupName,0 AS Active UNION"
            cmdText += " SELECT GroupID,GroupName,Active FROM GroupAccount WHERE Active = " & iActive & " ORDER BY GroupID,GroupName"
            Call Fill_DataSet(dsData, "GroupAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    Friend Function Exist_GroupAccount(ByVal iGroupID As String) As Boolean
        Try
            cmdText = " SELECT COUNT(GroupID) FROM GroupAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            ' COUNT always returns one row, so a missing group gives 0 rather than no result.
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_GroupAccount = True
            Else
                Exist_GroupAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exist_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exist_GroupAccount = False
        End Try
    End Function

    ''' <summary>
    ''' Counts UserAccount rows that still belong to the group; any count above 0 returns True.
    ''' </summary>
    Friend Function Exist_UserAccount(ByVal iGroupID As String) As Boolean
        Try
            cmdText = " SELECT COUNT(UserID) FROM UserAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_UserAccount = True
            Else
                Exist_UserAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exist_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exist_UserAccount = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no non-Admin group with this ID exists. For example, "Admin" is excluded
    ''' by the second condition, so the count is 0 and the result is True; an existing "0003" counts
    ''' 1 and gives False; an unknown "9999" also counts 0 and gives True. An exception gives False.
    ''' </summary>
    Friend Function Current_Administrator(ByVal iGroupID As String) As Boolean
        Try
            cmdText = " SELECT COUNT(GroupID) FROM GroupAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim) & _
                      " AND RTRIM(GroupID) <> 'Admin'"
            recordAffect = Execute_Scalar_Integer()
            If recordAffect = 0 Then
                Current_Administrator = True
            Else
                Current_Administrator = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Current_Administrator", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Current_Administrator = False
        End Try
    End Function

    Friend Function Get_NewGroupAccount() As String
        Dim MaxID As Integer
        Dim NewGroupID As String = ""
        Try
            ' Admin is excluded so that only the numbered IDs decide the maximum.
            cmdText = " SELECT Max(GroupID) as LastGroupID FROM GroupAccount WHERE RTRIM(GroupID) <> 'Admin'"
            ' The maximum ID is read back as an integer and incremented, so a maximum of "0007"
            ' gives 8.
            MaxID = Execute_Scalar_Integer() + 1
            ' The "0000" format pads to at least four digits (8 becomes "0008"), but 10000 and
            ' above come out with five or more digits.
            NewGroupID = Format(MaxID, "0000")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_NewGroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' If the query fails, an empty string is returned.
        Return NewGroupID
    End Function
#End Region

    Friend Property GroupID() As String
        Get
            Return Me._GroupID
        End Get
        Set(ByVal value As String)
            Me._GroupID = value
        End Set
    End Property

    Friend ReadOnly Property ERR() As String
        Get
            Return Me._ERR
        End Get
    End Property

End Class

''' <summary>
''' Stores one row per GroupID and MenuID pair with five Int16 flags, using the same cmdText,
''' execute and log sequence as GroupAccount.
''' </summary>
Public Class GroupPermission
    Inherits Database

#Region "Structures"
    ''' <summary>
    ''' IsRecord plays the same role as in GroupAccountRecord: it chooses UPDATE or INSERT in
    ''' Save_GroupPermission.
    ''' </summary>
    Public Structure GroupPermissionRecord
        Friend IsRecord As Boolean
        Friend GroupID As String
        Friend MenuID As String
        Friend Viewed As Int16
        Friend Created As Int16
        Friend Modified As Int16
        Friend Deleted As Int16
        Friend Approved As Int16
    End Structure
#End Region

#Region "Declare Variables"
    Private _ERR As String
    Private _GroupID As String
    Private _TaskID As String
#End Region

#Region "Public Function"
    Friend Function Save_GroupPermission(ByVal rGroupPermission As GroupPermissionRecord) As Boolean
        Try
            If rGroupPermission.IsRecord = True Then
                ' Both key parts are trimmed and compared with RTRIM; only the five flag columns
                ' change, and the key itself is never updated.
                cmdText = " UPDATE GroupPermission SET Viewed = " & rGroupPermission.Viewed & _
                          ",Created = " & rGroupPermission.Created & _
                          ",Modified = " & rGroupPermission.Modified & _
                          ",Deleted = " & rGroupPermission.Deleted & _
                          ",Approved = " & rGroupPermission.Approved & _
                          " WHERE RTRIM(GroupID) = " & CSQ(rGroupPermission.GroupID.Trim) & _
                          " AND RTRIM(MenuID) = " & CSQ(rGroupPermission.MenuID.Trim)
            Else
                cmdText = " INSERT INTO GroupPermission(GroupID,MenuID,Viewed,Created,Modified,Deleted,Approved) VALUES( " & _
                          CSQ(rGroupPermission.GroupID.Trim) & "," & CSQ(rGroupPermission.MenuID.Trim) & "," & _
                          rGroupPermission.Viewed & "," & rGroupPermission.Created & "," & _
                          rGroupPermission.Modified & "," & rGroupPermission.Deleted & "," & rGroupPermission.Approved & ")"
            End If

            recordAffect = Execute_NonQuery()

            ' The success test and logging flags match Save_GroupAccount: the second numeric flag
            ' is 1 for an insert and the third for an update.
            If recordAffect > 0 Then
                Save_GroupPermission = True
                If rGroupPermission.IsRecord = True Then
                    Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Else
                    Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                End If
            Else
                Save_GroupPermission = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Save_GroupAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save_GroupPermission = False
        End Try
    End Function

    ''' <summary>
    ''' Same statement and result rules as GroupAccount.Delete_GroupPermission, including False when
    ''' the group had no rows.
    ''' </summary>
    Friend Function Delete_GroupPermission(ByVal iGroupID As String) As Boolean
        Try
            cmdText = "DELETE FROM GroupPermission WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_GroupPermission = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_GroupPermission = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_GroupPermission", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete_GroupPermission = False
        End Try
    End Function

    Friend Function Get_GroupPermission(ByVal iGroupID As String, ByVal iMenuID As String) As GroupPermissionRecord
        Dim rGroupPermission As New GroupPermissionRecord
        Try
            ' Unlike the other lookups, the keys are compared exactly as passed, without Trim or
            ' RTRIM, so padded values on only one side do not match and the method returns the
            ' blank record.
            cmdText = " SELECT GroupID,MenuID,Viewed,Created,Modified,Deleted,Approved FROM GroupPermission" & _
                      " WHERE GroupID = " & CSQ(iGroupID) & " AND MenuID = " & CSQ(iMenuID)

            Execute_Reader()

            Select Case Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' A match fills all five flags; otherwise they are 0 and IsRecord is False, so
                    ' a later save inserts the pair.
                    If Odbc_Dr.Read = True Then
                        rGroupPermission.IsRecord = True
                        rGroupPermission.GroupID = iGroupID
                        rGroupPermission.MenuID = iMenuID
                        rGroupPermission.Viewed = CV.Bit(Odbc_Dr("Viewed"))
                        rGroupPermission.Created = CV.Bit(Odbc_Dr("Created"))
                        rGroupPermission.Modified = CV.Bit(Odbc_Dr("Modified"))
                        rGroupPermission.Deleted = CV.Bit(Odbc_Dr("Deleted"))
                        rGroupPermission.Approved = CV.Bit(Odbc_Dr("Approved"))
                    Else
                        rGroupPermission.IsRecord = False
                        rGroupPermission.GroupID = iGroupID
                        rGroupPermission.MenuID = iMenuID
                        rGroupPermission.Viewed = 0
                        rGroupPermission.Created = 0
                        rGroupPermission.Modified = 0
                        rGroupPermission.Deleted = 0
                        rGroupPermission.Approved = 0
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_GroupPermission", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return rGroupPermission
    End Function

    Friend Function Select_GroupPermission(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT GroupID,MenuID,Viewed,Created,Modified,Deleted,Approved" & _
                      " FROM GroupPermission" & _
                      " ORDER BY GroupID,MenuID"
            Call Fill_DataSet(dsData, "GroupPermission")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_GroupPermission", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    Friend Function Select_GroupPermission(ByRef dsData As DataSet, ByVal iGroupID As String) As DataSet
        Try
            ' Putting the group filter in the ON clause instead of a WHERE keeps every Menu row;
            ' menus with no permission for this group come back with NULL GroupID and flag
            ' columns, alongside Menu.Visible.
            cmdText = " SELECT M.MenuID,G.GroupID,G.Viewed,G.Created,G.Modified,G.Deleted,G.Approved,M.Visible" & _
                      " FROM Menu M LEFT OUTER JOIN GroupPermission G" & _
                      " ON M.MenuID = G.MenuID AND G.GroupID = " & CSQ(iGroupID) & _
                      " ORDER BY M.MenuID"
            Call Fill_DataSet(dsData, "GroupPermission")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_GroupPermission", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
#End Region

    Friend Property GroupID() As String
        Get
            Return Me._GroupID
        End Get
        Set(ByVal value As String)
            Me._GroupID = value
        End Set
    End Property

    Friend Property TaskID() As String
        Get
            Return Me._TaskID
        End Get
        Set(ByVal value As String)
            Me._TaskID = value
        End Set
    End Property

    Friend ReadOnly Property ERR() As String
        Get
            Return Me._ERR
        End Get
    End Property

End Class
