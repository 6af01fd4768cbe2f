Option Compare Text

''' <summary>
''' Account data access for the UserAccount table: each method builds its SQL into the shared
''' cmdText and runs it through the Execute_ or Fill_DataSet helpers it calls. Results are returned
''' as a UserAccountRecord, a string, a flag or a filled DataSet. Writes are logged with the exact
''' SQL text that ran.
''' </summary>
Public Class UserAccount
    Inherits Database
    ''' <summary>
    ''' Only Get_UserAccountID sets this, clearing it at the start and storing the exception message
    ''' on failure, so ERR describes that call alone. The other methods show a message box or return
    ''' a default instead.
    ''' </summary>
    Private _ERR As String ' Return Error in Class..
    ''' <summary>
    ''' Holds whatever the UserID property was given; none of the methods here read it.
    ''' </summary>
    Private _UserID As String ' Return UserID in Class..
    ''' <summary>
    ''' Set through the write-only UserID_Employee property and read only by Save_UserAccount when
    ''' it chooses how to log.
    ''' </summary>
    Private _UserID_Employee As Boolean

    ''' <summary>
    '''  Save_UserAccount(rUserAccount)
    ''' </summary>
    ''' <param name="rUserAccount">rUserAccount</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Save_UserAccount(ByVal rUserAccount As UserAccountRecord) As Boolean
        ' The record is usually loaded first with Get_UserAccount, edited, then passed here, so
        ' IsRecord decides between updating an existing row and inserting a new one.
        Try
            ' The update matches on RTRIM(UserID) against the trimmed id, so a stored value padded
            ' with trailing spaces still matches "u01". UserID itself is never changed here;
            ' Change_UserID does that. The Int16 fields go in unquoted through CStr, so
            ' PwdNeverExpired 1 is written as 1.
            If rUserAccount.IsRecord Then
                cmdText = " UPDATE UserAccount SET UserName = " & CSQ(rUserAccount.UserName) & _
                                    ",Password = " & CSQ(rUserAccount.Password) & _
                                    ",GroupID = " & CSQ(rUserAccount.GroupID) & _
                                     ",PwdNeverExpired = " & CStr(rUserAccount.PwdNeverExpired) & _
                                    ",Active = " & CStr(rUserAccount.Active) & _
                                    ",EmpCode = " & CSQ(rUserAccount.EmpCode) & _
                                    ",NumExpired = " & CStr(rUserAccount.NumExpired) & _
                                    ",DateExpired = " & CSQ(rUserAccount.DateExpired) & _
                                    " WHERE RTRIM(UserID) = " & CSQ(rUserAccount.UserID.Trim)
            Else
                ' The insert writes the trimmed UserID and every other field as given, in the same
                ' column order as the VALUES list. The order of the two lists must stay in step
                ' when a column is added.
                cmdText = " INSERT INTO UserAccount(UserID,UserName,Password,GroupID,PwdNeverExpired,Active,EmpCode,NumExpired,DateExpired) VALUES( " & _
                                                            CSQ(rUserAccount.UserID.Trim) & "," & _
                                                            CSQ(rUserAccount.UserName) & "," & _
                                                            CSQ(rUserAccount.Password) & "," & _
                                                            CSQ(rUserAccount.GroupID) & "," & _
                                                            CStr(rUserAccount.PwdNeverExpired) & "," & _
                                                            CStr(rUserAccount.Active) & "," & _
                                                            CSQ(rUserAccount.EmpCode) & "," & _
                                                            CStr(rUserAccount.NumExpired) & "," & _
                                                            CSQ(rUserAccount.DateExpired) & _
                                                            ")"
            End If
            ' The affected-row count is the only success test. An update for an id that matches no
            ' row raises nothing, gives 0 and returns False.
            recordAffect = Execute_NonQuery()
            ' Logging happens only after a row was really written, so a failed or empty save
            ' leaves no log entry.
            If recordAffect > 0 Then
                ' Save Log
                Save_UserAccount = True
                ' Updates pass 1 in the sixth Save_Log argument, while inserts pass it in the
                ' fifth and deletes in the seventh, so the log call shows which kind of change the
                ' SQL text made.
                If rUserAccount.IsRecord Then
                    If _UserID_Employee Then
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Else
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    End If
                Else
                    If _UserID_Employee Then
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                    Else
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                    End If
                End If
            Else
                Save_UserAccount = False
            End If
        Catch ex As Exception
            ' Every exception, whether from building the SQL, executing it or logging, is shown to
            ' the user here, and the caller only sees False.
            MessageBox.Show(ex.Message, "Save_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save_UserAccount = False
        End Try
    End Function


    ''' <summary>
    ''' Delete_UserAccount(iUserID)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Delete_UserAccount(ByVal iUserID As String) As Boolean
        ' This overload deletes the account by id alone, whatever employee it is linked to.
        Try
            cmdText = "DELETE FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_UserAccount = True
                ' Save Log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
                ' Leaves with True already set, so the log call runs only when at least one row
                ' was removed.
                Exit Function
            Else
                Delete_UserAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A database error and "no such user" both end as False, but only the error shows a
            ' message box.
            Delete_UserAccount = False
        End Try
    End Function

    ''' <summary>
    ''' Delete_UserAccount(iUserID,iEmpCode)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <param name="iEmpCode">iEmpCode</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Delete_UserAccount(ByVal iUserID As String, ByVal iEmpCode As String) As Boolean
        ' Both the trimmed id and the trimmed employee code must match. An account linked to a
        ' different employee is left in place, and the method returns False.
        Try
            cmdText = "DELETE FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim) & " AND RTRIM(EmpCode) = " & CSQ(iEmpCode.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_UserAccount = True
                ' Save Log
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0) ' Delete log under UserID
                Exit Function
            Else
                Delete_UserAccount = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Delete_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete_UserAccount = False
        End Try
    End Function

    ''' <summary>
    '''  Change_UserID(xCurrentUserID,xNewUserID)
    ''' </summary>
    ''' <param name="xCurrentUserID">xCurrentUserID</param>
    ''' <param name="xNewUserID">xNewUserID</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Change_UserID(ByVal xCurrentUserID As String, ByVal xNewUserID As String) As Boolean
        Try
            ' The new id is stored exactly as given, untrimmed, while the current id is trimmed
            ' for matching. Nothing here checks that the new id is free; Verify_UserID returns
            ' True when no row holds an id, so it can be called first.
            cmdText = " UPDATE UserAccount SET UserID = " & CSQ(xNewUserID) & " WHERE RTRIM(UserID) = " & CSQ(xCurrentUserID.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Change_UserID = True
                ' Save Log
                Call LANRERO.Save_Log_Login(xCurrentUserID, LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Exit Function
            Else
                Change_UserID = False
            End If
        Catch ex As Exception
            ' A failure shows a message box captioned "Change_Password" and returns False.
            MessageBox.Show(ex.Message, "Change_Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Change_UserID = False
        End Try
    End Function

    ''' <summary>
    ''' Change_Password(rUserAccount)
    ''' </summary>
    ''' <param name="rUserAccount">rUserAccount</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Change_Password(ByVal rUserAccount As UserAccountRecord) As Boolean
        Try
            ' Only the password and its two expiry fields are rewritten. Name, group, flags and
            ' employee code keep their stored values, whatever the record holds for them.
            cmdText = " UPDATE UserAccount SET Password = " & CSQ(rUserAccount.Password) & ",NumExpired = " & CStr(rUserAccount.NumExpired) & ",DateExpired = " & CSQ(rUserAccount.DateExpired) & " WHERE RTRIM(UserID) = " & CSQ(rUserAccount.UserID.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Change_Password = True
                ' Save Log
                Call LANRERO.Save_Log_Login(rUserAccount.UserID, LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Exit Function
            Else
                Change_Password = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Change_Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Change_Password = False
        End Try
    End Function

    ''' <summary>
    '''   Get_UserAccount(iUserID)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <returns>UserAccountRecord</returns>
    ''' <remarks></remarks>
    Friend Function Get_UserAccount(ByVal iUserID As String) As UserAccountRecord
        ' A new structure starts with IsRecord False, Int16 fields at 0 and strings at Nothing.
        ' These defaults are what is returned if the connection type is not ODBC or the read fails
        ' early.
        Dim xUserAccount As New UserAccountRecord
        Try
            cmdText = " SELECT UserID,UserName,Password,GroupID,PwdNeverExpired,Active,EmpCode ,DateExpired,NumExpired FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim)
            ' Execute_Reader leaves its result in Odbc_Dr, which is read below only for the ODBC
            ' connection type.
            Execute_Reader()
            ' Only "ODBC" (any case, through ToUpper) is handled. For any other connection type,
            ' the reader is neither read nor closed here, and the default record comes back.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' Only the first matching row is read. UserID is copied from the argument, not
                    ' the column, so untrimmed input stays untrimmed in the record.
                    If Odbc_Dr.Read Then
                        xUserAccount.IsRecord = True
                        xUserAccount.UserID = iUserID
                        xUserAccount.UserName = CV.String(Odbc_Dr.Item("UserName"))
                        xUserAccount.Password = CV.String(Odbc_Dr.Item("Password"))
                        xUserAccount.GroupID = CV.String(Odbc_Dr.Item("GroupID"))
                        xUserAccount.PwdNeverExpired = CV.Bit(Odbc_Dr.Item("PwdNeverExpired"))
                        xUserAccount.Active = CV.Bit(Odbc_Dr.Item("Active"))
                        xUserAccount.EmpCode = CV.String(Odbc_Dr.Item("EmpCode"))
                        xUserAccount.NumExpired = CV.Short(Odbc_Dr.Item("NumExpired"))
                        xUserAccount.DateExpired = CV.String(Odbc_Dr.Item("DateExpired"))
                    Else
                        ' A missing user returns IsRecord False with empty strings and zero flags,
                        ' which sends a later Save_UserAccount down the insert path with this
                        ' UserID.
                        xUserAccount.IsRecord = False
                        xUserAccount.UserID = iUserID
                        xUserAccount.UserName = ""
                        xUserAccount.Password = ""
                        xUserAccount.GroupID = ""
                        xUserAccount.PwdNeverExpired = 0
                        xUserAccount.Active = 0
                        xUserAccount.EmpCode = ""
                        xUserAccount.NumExpired = 0
                        xUserAccount.DateExpired = ""
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            ' On error the record is returned with whatever fields were filled before the failure.
            MessageBox.Show(ex.Message, "Get_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return xUserAccount
    End Function

    ''' <summary>
    ''' Get_UserAccount_Active(iUserID)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <returns>UserAccountRecord</returns>
    ''' <remarks></remarks>
    Friend Function Get_UserAccount_Active(ByVal iUserID As String) As UserAccountRecord
        Dim xUserAccount As New UserAccountRecord
        Try
            ' Same as Get_UserAccount but restricted to Active = 1. An inactive account therefore
            ' comes back with IsRecord False, exactly like an id that does not exist.
            cmdText = " SELECT UserID,UserName,Password,GroupID,PwdNeverExpired,Active,EmpCode ,DateExpired,NumExpired FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim) & " AND Active = 1"
            Execute_Reader()
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        xUserAccount.IsRecord = True
                        xUserAccount.UserID = iUserID
                        xUserAccount.UserName = CV.String(Odbc_Dr.Item("UserName"))
                        xUserAccount.Password = CV.String(Odbc_Dr.Item("Password"))
                        xUserAccount.GroupID = CV.String(Odbc_Dr.Item("GroupID"))
                        xUserAccount.PwdNeverExpired = CV.Bit(Odbc_Dr.Item("PwdNeverExpired"))
                        xUserAccount.Active = CV.Bit(Odbc_Dr.Item("Active"))
                        xUserAccount.EmpCode = CV.String(Odbc_Dr.Item("EmpCode"))
                        xUserAccount.NumExpired = CV.Short(Odbc_Dr.Item("NumExpired"))
                        xUserAccount.DateExpired = CV.String(Odbc_Dr.Item("DateExpired"))
                    Else
                        xUserAccount.IsRecord = False
                        xUserAccount.UserID = iUserID
                        xUserAccount.UserName = ""
                        xUserAccount.Password = ""
                        xUserAccount.GroupID = ""
                        xUserAccount.PwdNeverExpired = 0
                        xUserAccount.Active = 0
                        xUserAccount.EmpCode = ""
                        xUserAccount.NumExpired = 0
                        xUserAccount.DateExpired = ""
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_UserAccount_Active", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return xUserAccount
    End Function

    ''' <summary>
    '''  Get_UserAccountID(iEmpCode)
    ''' </summary>
    ''' <param name="iEmpCode">iEmpCode</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Friend Function Get_UserAccountID(ByVal iEmpCode As String) As String
        Try
            ' Cleared first so ERR reflects only this call.
            _ERR = ""
            ' Several accounts can share one employee code. ORDER BY UserID fixes the row order,
            ' so the same UserID is returned each time for the same data.
            cmdText = " SELECT DISTINCT UserID FROM UserAccount WHERE RTRIM(EmpCode) = " & CSQ(iEmpCode.Trim) & " ORDER BY UserID"
            Return Execute_Scalar_String()
        Catch ex As Exception
            _ERR = ex.Message
            MessageBox.Show(ex.Message, "Get_UserAccountID", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    '''  Get_UserAccountName(iUserID)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Friend Function Get_UserAccountName(ByVal iUserID As String) As String
        Try
            cmdText = " SELECT DISTINCT UserName FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim)
            ' Any error is swallowed without a message, and the caller just gets an empty string.
            Return Execute_Scalar_String()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Get_EmployeeName(iEmpCode)
    ''' </summary>
    ''' <param name="iEmpCode">iEmpCode</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Friend Function Get_EmployeeName(ByVal iEmpCode As String) As String
        Try
            ' Reads from the Employee table rather than UserAccount, and it also returns an empty
            ' string on any error.
            cmdText = " SELECT DISTINCT EmpName FROM Employee WHERE RTRIM(EmpCode) = " & CSQ(iEmpCode.Trim)
            Return Execute_Scalar_String()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    '''  Verify_UserID(iUserID)
    ''' </summary>
    ''' <param name="iUserID">iUserID</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Verify_UserID(ByVal iUserID As String) As Boolean
        Try
            ' Returns True when the id is free (count 0) and False when it is taken. For example,
            ' if "u01" exists, the count is 1 and the result is False.
            cmdText = " SELECT COUNT(DISTINCT UserID) FROM UserAccount WHERE RTRIM(UserID) = " & CSQ(iUserID.Trim)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect = 0 Then
                Verify_UserID = True
            Else
                Verify_UserID = False
            End If
        Catch ex As Exception
            ' An error also gives False, the same as "already taken", so a failed check never
            ' reports an id as available.
            Verify_UserID = False
        End Try
    End Function

    ''' <summary>
    '''  Select_UserAccount(dsData)
    ''' </summary>
    ''' <param name="dsData">DataSet</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Friend Function Select_UserAccount(ByRef dsData As DataSet) As DataSet
        Try
            ' The WHERE clause is already present, so the security filter is told to append with
            ' AND and no table prefix. ORDER BY has to be added after the filter, or the appended
            ' condition would follow it.
            cmdText = " SELECT UserID,UserName,Password,GroupID,PwdNeverExpired,Active,EmpCode ,DateExpired,NumExpired FROM UserAccount WHERE UserID NOT IN ('rbsadmin')"
            Filter_Security_Sales(cmdText, False, "")
            cmdText += " ORDER BY UserID"
            ' Rows go into a table named "UserAccount" in the dataset passed in, and the same
            ' dataset object is returned.
            Fill_DataSet(dsData, "UserAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    '''  Select_UserAccount(dsData)
    ''' </summary>
    ''' <param name="dsData">DataSet</param>
    ''' <param name="iGroupID"></param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Friend Function Select_UserAccount(ByRef dsData As DataSet, ByVal iGroupID As String) As DataSet
        Try
            ' Lists the users of one group with fewer columns (no expiry fields) and without the
            ' sales security filter.
            cmdText = " SELECT UserID,UserName,Password,GroupID,PwdNeverExpired,Active,EmpCode FROM UserAccount WHERE RTRIM(GroupID) = " & CSQ(iGroupID.Trim) & " ORDER BY UserID"
            Fill_DataSet(dsData, "UserAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    '''  Select_UserAccount_Show(dsData)
    ''' </summary>
    ''' <param name="dsData">DataSet</param>
    ''' <returns>DataSet</returns>
    ''' <remarks></remarks>
    Friend Function Select_UserAccount_Show(ByRef dsData As DataSet) As DataSet
        Try
            ' The inner join drops any account whose GroupID has no GroupAccount row. Both "admin"
            ' spellings are listed so the exclusion holds even where the database compares
            ' case-sensitively.
            cmdText = " SELECT U.UserID,U.UserName,U.Password,U.GroupID,U.PwdNeverExpired,U.Active,U.EmpCode ,G.GroupName FROM UserAccount U INNER JOIN GroupAccount G ON U.GroupID = G.GroupID WHERE U.UserID NOT IN ('rbsadmin','admin','Admin')"
            cmdText += " ORDER BY UserID"
            Fill_DataSet(dsData, "UserAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' iUserOther chooses between accounts of employees with PositionCode OTHER and all the rest.
    ''' Accounts with an empty EmpCode satisfy both branches, so they appear in either list.
    ''' </summary>
    Friend Function Select_UserAccount_Show(ByRef dsData As DataSet, ByVal iUserOther As Boolean) As DataSet
        Try
            cmdText = " SELECT U.UserID,U.UserName,U.Password,U.GroupID,U.PwdNeverExpired,U.Active,U.EmpCode ,G.GroupName FROM UserAccount U INNER JOIN GroupAccount G ON U.GroupID = G.GroupID WHERE U.UserID NOT IN ('rbsadmin','admin','Admin')"
            If iUserOther Then
                cmdText += " AND (U.EmpCode IN(SELECT DISTINCT EmpCode FROM Employee WHERE PositionCode = 'OTHER') OR U.EmpCode = '')"
            Else
                cmdText += " AND (U.EmpCode NOT IN(SELECT DISTINCT EmpCode FROM Employee WHERE PositionCode = 'OTHER') OR U.EmpCode = '')"
            End If
            cmdText += " ORDER BY UserID"
            Fill_DataSet(dsData, "UserAccount")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_UserAccount", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

#Region "Property"
    ''' <summary>
    ''' Set only by Get_UserAccountID.
    ''' </summary>
    Friend ReadOnly Property ERR() As String
        Get
            Return _ERR
        End Get
    End Property

    ''' <summary>
    ''' A plain stored value; no method in this class reads it.
    ''' </summary>
    Friend Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: callers set it before Save_UserAccount, which reads the backing field to choose
    ''' its log call.
    ''' </summary>
    Friend WriteOnly Property UserID_Employee() As Boolean
        Set(ByVal value As Boolean)
            _UserID_Employee = value
        End Set
    End Property
#End Region

    ''' <summary>
    '''  Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String)
    ''' </summary>
    ''' <param name="icmdtext">cmdtext</param>
    ''' <param name="WHERE_Condition">WHERE_Condition</param>
    ''' <param name="iPrefix_Table"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Friend Function Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean
        ' Returns True only when a branch condition was appended. Admin groups, matched
        ' case-insensitively after trimming, get False and an unchanged string.
        Try
            Select Case mDeclaration.Login_Account.GroupID.ToLower.Trim
                Case "rbsadmin", "admin", "administrator", "administrators"
                    Filter_Security_Branch1 = False
                    Exit Function
            End Select
            ' When the login has no employee code, its UserID is used as the EmpCode looked up in
            ' EmpOfBranch.
            If mDeclaration.Login_Account.EmpCode.Trim = "" Then
                ' WHERE_Condition True means the caller's query has no WHERE yet. With False and
                ' EmpCode "E01", the method appends " AND  BranchCode IN (SELECT DISTINCT
                ' BranchCode FROM EmpOfBranch WHERE EmpCode = ...)" quoted through CSQ.
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(mDeclaration.Login_Account.UserID) & ")"
            Else
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(mDeclaration.Login_Account.EmpCode) & ")"
            End If
            Filter_Security_Branch1 = True
        Catch ex As Exception
            Filter_Security_Branch1 = False
            MessageBox.Show(ex.Message, "Filter_Security_Branch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean
        Try
            ' Admin groups see every row, so nothing is appended and False is returned.
            Select Case mDeclaration.Login_Account.GroupID.ToLower.Trim
                Case "rbsadmin", "admin", "administrator", "administrators"
                    Filter_Security_Sales = False
                    Exit Function
            End Select
            ' With an empty employee code nothing is appended, yet True is still returned, so True
            ' does not always mean a condition was added.
            If mDeclaration.Login_Account.EmpCode.Trim <> "" Then
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                ' Keeps rows whose EmpCode is the login employee or anyone up to four management
                ' levels below. Each nested =ANY goes one level deeper. If X manages A, A manages
                ' B, B manages C, C manages D and D manages E, then X, A, B, C and D pass, but E
                ' does not.
                icmdtext += " " & iPrefix_Table & " EmpCode =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(mDeclaration.Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & ") OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & ")) OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & "))) )"
            End If
            Filter_Security_Sales = True
        Catch ex As Exception
            Filter_Security_Sales = False
            MessageBox.Show(ex.Message, "Filter_Security_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Being a structure, a record is copied on each assignment or ByVal pass, so edits to a copy
    ''' do not reach the caller's variable. IsRecord tells Save_UserAccount whether to update or
    ''' insert.
    ''' </summary>
    Public Structure UserAccountRecord
        Friend IsRecord As Boolean
        Friend UserID As String
        Friend UserName As String
        Friend Password As String
        Friend GroupID As String
        ''' <summary>
        ''' PwdNeverExpired and Active hold 0 or 1 and are written into SQL as numbers, matching the
        ''' Active = 1 filter used in Get_UserAccount_Active.
        ''' </summary>
        Friend PwdNeverExpired As Int16
        Friend Active As Int16
        Friend EmpCode As String
        Friend NumExpired As Int16
        Friend DateExpired As String
        Friend PositionCode As String
        Friend ManagerNo As String
        Friend BranchCode As String
    End Structure
End Class
