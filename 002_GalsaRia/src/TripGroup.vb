Option Compare Text
''' <summary>
''' Reads and maintains trip-group rows and a few related lookups in Branch, Customer and
''' TripSchedule, relying on state inherited from Database. Each method sets the shared cmdText
''' first and only then calls an inherited executor (Execute_NonQuery, Execute_Scalar_*,
''' Fill_DataSet/Fill_DataTable), so that order must hold. The results also go through the shared
''' recordAffect and result fields. Interactive methods report errors in a message box and log
''' successful writes through Save_Log. The _Import variants stay silent and leave the error text in
''' ERR for the caller to read.
''' </summary>
Public Class TripGroup
    Inherits Database

    Private _ERR As String
    ''' <summary>
    ''' Last error text from the _Import methods; nothing here clears it on success, so read it only
    ''' after one of them returns False.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "" when the branch has no row or the query fails, because _CompanyID starts empty
    ''' and the catch leaves it unchanged.
    ''' </summary>
    Public Function GetCompanyID_byBranchCode(ByVal _branchCode As String) As String
        Dim _CompanyID As String = ""
        cmdText = "select companyID from Branch where BranchCode =" & CSQ(_branchCode)
        Try
            _CompanyID = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetCompanyID_byBranchCode")
        End Try
        Return _CompanyID
    End Function
    ''' <summary>
    ''' Reassigns branch and company on every Customer row in the group; True means at least one row
    ''' changed, and only then is the statement logged.
    ''' </summary>
    Public Function UpdateBranch_IN_Customer(ByVal _groupCode As String, ByVal _branchCode As String, ByVal _companyID As String) As Boolean
        cmdText = "  update Customer SET BranchCode =" & CSQ(_branchCode)
        cmdText &= " ,CompanyID = " & CSQ(_companyID)
        cmdText &= " where GroupCode =" & CSQ(_groupCode)
        Try
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
                Call Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "UpdateBranch_IN_Customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the number of TripGroup rows with this code; if the query throws, the Int16 function
    ''' default 0 is returned after the message.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Int16
        Try
            cmdText = "select count(*) from TripGroup where GroupCode =" & CSQ(id)
            IsExist = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' In-memory form of one TripGroup row, passed whole to the add and edit methods.
    ''' </summary>
    Public Structure TripGroupType
        Dim GroupCode As String ' Group Code
        Dim GroupName As String ' Group Name
        Dim BranchCode As String ' Branch Code
    End Structure
#Region "Insert / Update / Delete Data  --------------------------------------"

    ''' <summary>
    ''' Interactive insert: True only when the database reports an affected row; the SQL text is
    ''' logged with the 1 in Save_Log's fifth argument, whereas edit and delete use the sixth and
    ''' seventh.
    ''' </summary>
    Public Function AddTripGroup(ByVal record As TripGroupType) As Boolean
        Try
            cmdText = " INSERT INTO TripGroup(GroupCode, GroupName,  BranchCode) VALUES(" & CSQ(record.GroupCode) & ", " & CSQ(record.GroupName) & ", " & CSQ(record.BranchCode) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
                Call Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show("Could not add new record to TripGroup!" & vbNewLine & ex.Message, "AddTripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same INSERT as AddTripGroup but with no log and no dialog, for bulk loading; failures are
    ''' written to _ERR instead.
    ''' </summary>
    Public Function AddTripGroup_Import(ByVal record As TripGroupType) As Boolean
        Try
            cmdText = " INSERT INTO TripGroup(GroupCode, GroupName, BranchCode) VALUES(" & CSQ(record.GroupCode) & ", " & CSQ(record.GroupName) & ", " & CSQ(record.BranchCode) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                ' Zero affected rows raise no exception, so the inherited _ERR_MSG is stored to
                ' give the caller some text.
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' GroupCode is the key and cannot be changed here; only name and branch are overwritten. An
    ''' unknown code affects 0 rows and returns False.
    ''' </summary>
    Public Function EditTripGroup(ByVal record As TripGroupType) As Boolean
        Try
            cmdText = "UPDATE TripGroup SET GroupName = " & CSQ(record.GroupName) & ", BranchCode =" & CSQ(record.BranchCode) & " WHERE GroupCode = " & CSQ(record.GroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
                Call Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show("Could not edit record to TripGroup!" & vbNewLine & ex.Message, "EditTripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Silent counterpart of EditTripGroup for imports; outcome and error text follow the same
    ''' pattern as AddTripGroup_Import.
    ''' </summary>
    Public Function EditTripGroup_Import(ByVal record As TripGroupType) As Boolean
        Try
            cmdText = "UPDATE TripGroup SET GroupName = " & CSQ(record.GroupName) & ", BranchCode =" & CSQ(record.BranchCode) & " WHERE GroupCode = " & CSQ(record.GroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the affected-row count, not a Boolean, so callers test for &gt; 0; an exception
    ''' forces the result to 0.
    ''' </summary>
    Public Function DeleteTripGroup(ByVal iGroupCode As String) As Int16
        Try
            cmdText = "DELETE FROM TripGroup WHERE GroupCode = " & CSQ(iGroupCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show("Could not delete record out of TripGroup!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
#End Region
    ''' <summary>
    ''' Fills and returns the caller's DataSet under table "TripGroup"; on error the same object is
    ''' returned as it was passed.
    ''' </summary>
    Friend Function Lookup_TripGroup(ByRef dsData As DataSet) As DataSet
        Try

            ' Compose the string sentence
            cmdText = " SELECT GroupCode, GroupName FROM TripGroup T LEFT JOIN Branch B ON T.BranchCode = B.BranchCode "
            ' Called after the FROM clause and before ORDER BY. True is passed where the query has
            ' no WHERE yet, and False where one already exists, as in the other overload.
            Filter_Security_Branch(cmdText, True, "T.") ' fnc apply for table have branchcode
            cmdText += " ORDER BY GroupCode"
            ' Execute the command to get data return
            Fill_DataSet(dsData, "TripGroup")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_TripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Return required data
        Lookup_TripGroup = dsData
    End Function
    ''' <summary>
    ''' xSelectedSalesNo is spliced into IN (...) without quoting, so the caller must pass a ready
    ''' SQL list such as 'S1','S2'.
    ''' </summary>
    Friend Function Lookup_TripGroup(ByRef dsData As DataSet, ByVal xSelectedSalesNo As String) As DataSet
        Try

            ' Compose the string sentence
            '1 	Group – Group Name, Branch
            cmdText = " SELECT T.GroupCode, T.GroupName FROM TripGroup T LEFT JOIN Branch B ON T.BranchCode = B.BranchCode INNER JOIN TripSchedule TS ON T.GroupCode = TS.GroupCode WHERE TS.SalesNo IN (" & xSelectedSalesNo & ")"
            Filter_Security_Branch(cmdText, False, "T.") ' fnc apply for table have branchcode
            cmdText += " ORDER BY T.GroupCode"
            ' Execute the command to get data return
            Fill_DataSet(dsData, "TripGroup")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_TripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Return required data
        Lookup_TripGroup = dsData
    End Function
    ''' <summary>
    ''' inBranchCode also goes raw into IN (...) and must already be a quoted, comma-separated list.
    ''' The table is created before the Try, so a failure returns an empty table, not Nothing.
    ''' </summary>
    Public Function GetTripGroup_Branch(ByVal inBranchCode As String) As DataTable
        GetTripGroup_Branch = New DataTable
        Try
            cmdText = " SELECT GroupCode, GroupName,T.BranchCode,BranchName FROM TripGroup T LEFT JOIN Branch B ON T.BranchCode = B.BranchCode  WHERE T.BranchCode IN (" & inBranchCode & ")"
            Filter_Security_Branch(cmdText, False, "T.") ' fcn apply for table have branchcode
            cmdText += " ORDER BY GroupCode"
            Fill_DataTable(GetTripGroup_Branch, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Lists all groups with their branch names; the LEFT JOIN keeps groups whose branch code has
    ''' no Branch row, with BranchName null. Returns Nothing on error.
    ''' </summary>
    Public Function GetTripGroup() As DataTable
        Try
            cmdText = " SELECT GroupCode, GroupName,T.BranchCode,BranchName FROM TripGroup T LEFT JOIN Branch B ON T.BranchCode = B.BranchCode "
            Filter_Security_Branch(cmdText, True, "T.") ' fcn apply for table have branchcode
            cmdText += " ORDER BY GroupCode"
            GetTripGroup = New DataTable("TripGroup")
            Fill_DataTable(GetTripGroup, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripGroup = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Single-group read by code with no Filter_Security_Branch call; an unknown code gives an
    ''' empty table, and an error gives Nothing.
    ''' </summary>
    Public Function GetTripGroup(ByVal iGroupCode As String) As DataTable
        Try
            cmdText = "SELECT T.GroupCode, T.GroupName ,T.BranchCode,BranchName FROM TripGroup T LEFT JOIN Branch B ON T.BranchCode = B.BranchCode  WHERE T.GroupCode = " & CSQ(iGroupCode)
            GetTripGroup = New DataTable("TripGroup")
            Fill_DataTable(GetTripGroup, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripGroup = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The function's default return is Nothing, so a failed query yields Nothing rather than "".
    ''' </summary>
    Public Function GetGroupName(ByVal iGroupCode As String) As String
        Try
            cmdText = "SELECT GroupName FROM TripGroup WHERE GroupCode = " & CSQ(iGroupCode)
            GetGroupName = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same default-on-error behaviour as GetGroupName: Nothing when the query throws.
    ''' </summary>
    Public Function GetGroupBranch(ByVal iGroupCode As String) As String
        cmdText = "SELECT BranchCode FROM TripGroup WHERE GroupCode = " & CSQ(iGroupCode)
        Try
            GetGroupBranch = Execute_Scalar_String
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "ASA Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same Branch query as GetCompanyID_byBranchCode, but returns Nothing on error
    ''' instead of "".
    ''' </summary>
    Public Function GetGroupBranchCompany(ByVal iBranchCode As String) As String
        cmdText = "SELECT CompanyId FROM Branch WHERE BranchCode = " & CSQ(iBranchCode)
        Try
            GetGroupBranchCompany = Execute_Scalar_String
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetGroupBranchCompany", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Builds combo-box rows: two placeholders plus each code shown as its own label. Each
    ''' placeholder is selected FROM TripGroup and deduplicated by UNION, so it appears once, or not
    ''' at all when the table is empty.
    ''' </summary>
    Public Function GetTripGroup_Code() As DataSet
        Try
            cmdText = " SELECT  ' #0Select' AS GroupCode ,'== Select ==' AS GroupName"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            cmdText += " SELECT  ' #1ALL' AS GroupCode ,'== ALL ==' AS GroupName"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            cmdText += " SELECT  GroupCode, GroupCode AS GroupName"
            cmdText += " FROM TripGroup "
            ' Ordering relies on the placeholder codes themselves; ' #0Select' precedes ' #1ALL'
            ' because they first differ at 0 versus 1.
            cmdText += " ORDER BY GroupCode  "
            GetTripGroup_Code = New DataSet()
            Fill_DataSet(GetTripGroup_Code, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripGroup_Code = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses an explicit Seq column (1 for the placeholder, 2 for real codes) so "== Select All =="
    ''' sorts first whatever the codes look like.
    ''' </summary>
    Public Function Select_TripGroup_Combobox_SelectALL() As DataSet
        Try
            cmdText = " SELECT  ' #1ALL' AS GroupCode ,'== Select All ==' AS GroupName , 1 AS Seq"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            cmdText += " SELECT  GroupCode, GroupCode AS GroupName, 2 AS Seq"
            cmdText += " FROM TripGroup "
            cmdText += " ORDER BY Seq,GroupCode  "
            Select_TripGroup_Combobox_SelectALL = New DataSet()
            Fill_DataSet(Select_TripGroup_Combobox_SelectALL, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Select_TripGroup_Combobox_SelectALL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same layout as GetTripGroup_Code, but real rows show GroupName as the label while the code
    ''' stays the value.
    ''' </summary>
    Public Function GetTripGroup_Name() As DataSet
        Try
            cmdText = " SELECT  ' #0Select' AS GroupCode ,'== Select ==' AS GroupName"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            cmdText += " SELECT  ' #1ALL' AS GroupCode ,'== Select ALL ==' AS GroupName"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            cmdText += " SELECT  GroupCode,GroupName "
            cmdText += " FROM TripGroup "
            cmdText += " ORDER BY GroupCode  "
            GetTripGroup_Name = New DataSet()
            Fill_DataSet(GetTripGroup_Name, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetTripGroup_Name = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The label joins code and name with two spaces; for example, code G01 and name North give
    ''' "G01  North".
    ''' </summary>
    Public Function Select_TripGroup_Name_Combobox_SelectALL() As DataSet
        Try
            cmdText = " SELECT  ' #1ALL' AS GroupCode ,'== Select ALL ==' AS GroupName, 1 AS Seq"
            cmdText += " FROM TripGroup "
            cmdText += " UNION"
            ' MySQL takes CONCAT, while the other branch uses + string joining. Under Option
            ' Compare Text this driver-name match ignores case.
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText += " SELECT GroupCode, CONCAT(GroupCode,'  ',GroupName) AS GroupName, 2 AS Seq"
                Case Else
                    cmdText += " SELECT GroupCode, (GroupCode+'  '+GroupName) AS GroupName, 2 AS Seq"
            End Select
            cmdText += " FROM TripGroup "
            cmdText += " ORDER BY Seq,GroupCode  "
            Select_TripGroup_Name_Combobox_SelectALL = New DataSet()
            Fill_DataSet(Select_TripGroup_Name_Combobox_SelectALL, "TripGroup")
        Catch ex As Exception
            MessageBox.Show("Could not read TripGroup data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Select_TripGroup_Name_Combobox_SelectALL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Boolean form of IsExist: True when the count is above zero, and False on a zero count or on
    ''' any error.
    ''' </summary>
    Friend Function Exist_TripGroup(ByVal xGroupCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(GroupCode) FROM TripGroup WHERE GroupCode = " & CSQ(xGroupCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Exist_TripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
End Class
