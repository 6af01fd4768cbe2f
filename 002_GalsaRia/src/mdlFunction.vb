' Builds SQL text fragments that limit queries to the branches or salespeople visible to the
' logged-in user. CSQ turns a value into a quoted SQL literal, and the filter functions use it to
' embed account codes read from Login_Account. Each filter skips four administrative group IDs and
' otherwise appends a WHERE or AND clause with an IN subquery to the caller's command text. Option
' Compare Text makes the = string tests case-insensitive.
Option Compare Text

Module mdlFunction

    ''' <summary>
    ''' Doubles each single quote, then wraps the result in quotes: O'Neil becomes 'O''Neil', and an
    ''' empty string becomes ''.
    ''' </summary>
    Public Function CSQ(ByVal Expresstion As String) As String
        Dim Result As String
        Result = Replace(Expresstion, "'", "''")
        Result = "'" & Result & "'"
        Return Result
    End Function

    ''' <summary>
    ''' Appends to icmdtext in place through ByRef and also returns it, so callers may use either.
    ''' For the four admin groups the text is left unchanged.
    ''' </summary>
    Friend Function Filter_Security_Branch(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
        Dim sGroupID As String
        Try
            ' Trimming and lowercasing lets a value such as " Admin " match.
            sGroupID = Login_Account.GroupID.ToLower.Trim
            '18/12/2012 : chèn thêm tài khoản rbsadmin's full access
            If sGroupID = "rbsadmin" Then Exit Try
            If sGroupID = "admin" Then Exit Try
            If sGroupID = "administrator" Then Exit Try
            If sGroupID = "administrators" Then Exit Try
            ' An account with a blank employee code is matched against EmpOfBranch by its UserID
            ' instead.
            If Login_Account.EmpCode.Trim = "" Then
                ' True means the caller's text has no WHERE yet; False joins the clause with AND.
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.UserID) & ")"
            Else
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                ' Example: "SELECT * FROM Sales" with True and EmpCode E01 becomes "SELECT * FROM
                ' Sales WHERE BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE
                ' EmpCode = 'E01')".
                icmdtext += " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & ")"
            End If
        Catch ex As Exception
            ' After the message, the text is returned as it stands.
            MessageBox.Show(ex.Message, "Filter_Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return icmdtext
    End Function

    ''' <summary>
    ''' Restricts SalesNo to the employee and to every employee whose ManagerNo is that employee;
    ''' iPrefix_Table is placed directly before SalesNo, so it should carry its own dot, e.g. "s.".
    ''' </summary>
    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As String
        Dim sGroupID As String
        Try
            sGroupID = Login_Account.GroupID.ToLower.Trim
            If sGroupID = "rbsadmin" Then Exit Try
            If sGroupID = "admin" Then Exit Try
            If sGroupID = "administrator" Then Exit Try
            If sGroupID = "administrators" Then Exit Try

            ' Unlike the branch filter, an account with no employee code gets no sales clause at
            ' all.
            If Login_Account.EmpCode.Trim = "" Then Exit Try

            If WHERE_Condition Then
                icmdtext += " WHERE"
            Else
                icmdtext += " AND"
            End If
            If Login_Account.EmpCode.Trim <> "" Then
                ' Example with prefix "s." and EmpCode E01: " AND s.SalesNo IN (SELECT DISTINCT
                ' EmpCode FROM Employee WHERE EmpCode = 'E01' OR ManagerNo = 'E01')".
                icmdtext += " " & iPrefix_Table & "SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & ")"
            Else

                If Login_Account.EmpCode.Trim = "" Then
                    icmdtext += " " & iPrefix_Table & "SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.UserID) & " OR ManagerNo = " & CSQ(Login_Account.UserID) & ")"
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Filter_Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return icmdtext
    End Function

    ''' <summary>
    ''' Same rules as the prefixed overload, but SalesNo is left unqualified.
    ''' </summary>
    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String

        Dim sGroupID As String
        Try

            sGroupID = Login_Account.GroupID.ToLower.Trim
            If sGroupID = "rbsadmin" Then Exit Try
            If sGroupID = "admin" Then Exit Try
            If sGroupID = "administrator" Then Exit Try
            If sGroupID = "administrators" Then Exit Try

            If Login_Account.EmpCode.Trim = "" Then Exit Try
            If WHERE_Condition Then
                icmdtext += " WHERE"
            Else
                icmdtext += " AND"
            End If

            If Login_Account.EmpCode.Trim <> "" Then
                icmdtext += " SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & ")"
            Else
                If Login_Account.EmpCode.Trim = "" Then
                    icmdtext += " SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.UserID) & " OR ManagerNo = " & CSQ(Login_Account.UserID) & ")"
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Filter_Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return icmdtext
    End Function

    ''' <summary>
    ''' Returns whether a clause was appended: True only after appending, False for admin groups or
    ''' on error. The command text is still changed through ByRef.
    ''' </summary>
    Friend Function Filter_Security_Branch(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean
        Dim sGroupID As String
        Try
            sGroupID = Login_Account.GroupID.ToLower.Trim
            '18/12/2012 : chèn thêm tài khoản rbsadmin's full access
            If sGroupID = "rbsadmin" Then Return False
            If sGroupID = "admin" Then Return False
            If sGroupID = "administrator" Then Return False
            If sGroupID = "administrators" Then Return False

            If Login_Account.EmpCode.Trim = "" Then
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                ' With prefix "b.", the column becomes b.BranchCode, for joins where several
                ' tables have a BranchCode.
                icmdtext += " " & iPrefix_Table & "BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.UserID) & ")"
            Else
                If WHERE_Condition Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " " & iPrefix_Table & "BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & ")"
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Filter_Security_Branch", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Module
