' Builds SQL text for the Customer data layer: choosing customers for a combo set, linking
' customers to promotions, looking up one-time customers, counting scheduled customers and listing
' customers for export. Each method writes its statement into the shared cmdText field and then
' calls an inherited helper (Execute_NonQuery, Execute_Scalar_Integer or Fill_DataSet) with no
' query argument, so building the text and making the call must stay together, and calls on one
' instance must not interleave. Writes count as successful only when at least one row is affected,
' and only then go to Save_Log with a flag for insert, update or delete. Each method catches its
' own exceptions: most show a message box and return False, while the count methods quietly return
' 0. Option Compare Text makes this file's string comparisons, such as the checks against "''",
' ignore case.
Option Compare Text
Imports System.Data
Imports System.Text.RegularExpressions
Partial Public Class Customer
    Inherits Database
#Region "Customer"

#Region "Customer Attribute Fixed"
    ''' <summary>
    ''' Checks that a comma-separated list can be pasted into an SQL IN (...) clause and returns it
    ''' unchanged; it never rewrites or quotes values, it only accepts them or throws
    ''' ArgumentException.
    ''' </summary>
    Private Shared Function InList_Values(ByVal xList As String) As String
        ' Nothing, empty or all-blank input passes through unchecked, so the caller gets back
        ' exactly what it sent.
        If xList Is Nothing OrElse xList.Trim = "" Then Return xList
        ' One item is either a single-quoted string, optionally prefixed with N, whose embedded
        ' quotes are doubled (e.g. 'O''Brien'), or a bare token of word characters and dots with
        ' an optional leading minus (e.g. 12, -3.5, A.B).
        Const xItem As String = "(?:N?'(?:[^']|'')*'|-?[\w.]+)"
        ' The whole string must be items separated by commas, with only whitespace around them:
        ' "'B01', N'B02' ,7" passes, while "'B01' 'B02'" or "'B01';x" throws.
        If Not Regex.IsMatch(xList, "^\s*" & xItem & "(?:\s*,\s*" & xItem & ")*\s*$") Then
            Throw New ArgumentException("Invalid value list: " & xList)
        End If
        Return xList
    End Function

    ''' <summary>
    ''' Returns True when the customer list was loaded into dsData, and False after showing a
    ''' message box if anything threw, including a NullReferenceException when any filter argument
    ''' is Nothing.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForComboSet_2016_01_20(ByRef dsData As DataSet _
                                                                    , ByVal xCSetNo As String _
                                                                    , ByVal xFilter_AttrTable As String _
                                                                    , ByVal xFilter_AttrData As String _
                                                                    , ByVal xBranchCode As String _
                                                                    , ByVal xRegionCode As String _
                                                                    , ByVal xAreaCode As String _
                                                                    , ByVal xProvCode As String _
                                                                    , ByVal xShopTypeCode As String _
                                                                    , ByVal xPayType As String _
                                                                    , ByVal xDefaultChecked As Boolean) As Boolean

        Try
            cmdText = ""
            ' A filter counts as given only when it is neither blank nor the bare "''" an empty
            ' quoted list produces. Each given filter adds one SELECT with identical columns, so
            ' the parts can be combined.
            If xBranchCode.Trim <> "" AndAlso xBranchCode.Trim <> "''" Then
                ' UseChecked counts this customer's rows for the combo set in CustomerComboSet, so
                ' it is 0 when the customer is not yet in the set and positive when it is.
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE BranchCode IN (" & InList_Values(xBranchCode) & ")"
            End If
            If xRegionCode.Trim <> "" AndAlso xRegionCode.Trim <> "''" Then
                ' INTERSECT keeps only customers returned by every SELECT, so the filters combine
                ' as AND: branch 'B01' plus pay type 'P1' yields customers in B01 whose PayType is
                ' P1. The prefix is added only when text already exists, so the first part never
                ' starts with INTERSECT.
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE RegionCode IN (" & InList_Values(xRegionCode) & ")"
            End If
            If xAreaCode.Trim <> "" AndAlso xAreaCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE AreaCode IN (" & InList_Values(xAreaCode) & ")"
            End If
            If xProvCode.Trim <> "" AndAlso xProvCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE ProvCode IN (" & InList_Values(xProvCode) & ")"
            End If
            If xShopTypeCode.Trim <> "" AndAlso xShopTypeCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE ShopTypeCode IN (" & InList_Values(xShopTypeCode) & ")"
            End If
            If xPayType.Trim <> "" AndAlso xPayType.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                cmdText += " SELECT C.CustNo,C.CustName " _
                        & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                        & " FROM Customer C" _
                        & " WHERE PayType IN (" & InList_Values(xPayType) & ")"
            End If
            ' The attribute filter is keyed on the table list alone; when it is given, the data
            ' code list is placed in the second IN clause as it stands.
            If xFilter_AttrTable.Trim <> "" AndAlso xFilter_AttrTable.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText += " INTERSECT"
                ' A customer qualifies when any of its CustomerAttribute rows matches one of the
                ' table codes and one of the data codes.
                cmdText += " SELECT C.CustNo,C.CustName " _
                         & ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" _
                         & " FROM Customer C" _
                         & " WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & InList_Values(xFilter_AttrTable) & ") AND DataCode IN (" & InList_Values(xFilter_AttrData) & "))" _
                         & " ORDER BY CustNo"
            End If
            ' When no filter is given there is no statement to run, so the work is handed to
            ' Select_Customer_Attribute_ForComboSet with the same combo set and attribute
            ' arguments.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForComboSet(dsData, xCSetNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                ' Results go into the "Customer" table of dsData, which the caller receives
                ' through the ByRef argument.
                Fill_DataSet(dsData, "Customer")
            End If

            Return True
        Catch ex As Exception
            Select_Customer_Attribute_All_Fixed_ForComboSet_2016_01_20 = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "CustPromotion"

    ''' <summary>
    ''' Saves one customer-to-promotion link, keyed on CustNo, PromType and PromNo.
    ''' rCustProm.IsRecord decides between updating an existing row and inserting a new one.
    ''' </summary>
    Friend Function Save_CustPromotion(ByVal rCustProm As CustPromotion) As Boolean
        Try
            ' The update rewrites only the date, time and priority, so the key fields of an
            ' existing link cannot be changed here; to change them, delete the link and insert a
            ' new one.
            If rCustProm.IsRecord Then
                cmdText = " UPDATE CustPromotion SET CreatedDate = " & CSQ(rCustProm.CreatedDate) _
                        & ",CreatedTime = " & CSQ(rCustProm.CreatedTime) _
                        & ",Priority = " & CInt(rCustProm.Priority) _
                        & " WHERE CustNo = " & CSQ(rCustProm.CustNo) _
                        & " AND PromType = " & CSQ(rCustProm.PromType) _
                        & " AND PromNo = " & CSQ(rCustProm.PromNo)
            Else
                cmdText = " INSERT INTO CustPromotion(CustNo,PromType,PromNo,CreatedDate,CreatedTime,Priority)" _
                        & " VALUES( " & CSQ(rCustProm.CustNo) _
                        & "," & CSQ(rCustProm.PromType) _
                        & "," & CSQ(rCustProm.PromNo) _
                        & "," & CSQ(rCustProm.CreatedDate) _
                        & "," & CSQ(rCustProm.CreatedTime) _
                        & "," & CInt(rCustProm.Priority) _
                        & ")"
            End If
            ' Zero affected rows returns False without a message box, which happens when an update
            ' targets a link that no longer exists.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_CustPromotion = True
                ' The single 1 in the Save_Log arguments marks the kind of change: the second
                ' numeric slot for an insert, the third for an update (the fourth is used by the
                ' deletes below).
                If rCustProm.IsRecord Then Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0) Else Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                Save_CustPromotion = False
            End If
        Catch ex As Exception
            Save_CustPromotion = False
            MessageBox.Show(ex.Message, "Save_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Removes a promotion's links for every customer at once. False covers both "no links existed"
    ''' and an exception, and only the exception shows a message box.
    ''' </summary>
    Friend Function Delete_CustPromotion_ByPromotion(ByVal iPromType As String, ByVal iPromNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustPromotion" _
                         & " WHERE PromType = " & CSQ(iPromType) _
                         & " AND PromNo = " & CSQ(iPromNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_CustPromotion_ByPromotion = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_CustPromotion_ByPromotion = False
            End If
        Catch ex As Exception
            Delete_CustPromotion_ByPromotion = False
            MessageBox.Show(ex.Message, "Delete_CustPromotion_ByPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' The three Delete_CustPromotion overloads narrow the scope step by step: all links of a
    ''' customer, those of one promotion type, then exactly one promotion.
    ''' </summary>
    Friend Function Delete_CustPromotion(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustPromotion" _
                    & " WHERE CustNo = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_CustPromotion = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_CustPromotion = False
            End If
        Catch ex As Exception
            Delete_CustPromotion = False
            MessageBox.Show(ex.Message, "Delete_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every link the customer has to promotions of the given type, whatever their
    ''' promotion numbers.
    ''' </summary>
    Friend Function Delete_CustPromotion(ByVal iCustNo As String, ByVal iPromType As String) As Boolean
        Try
            cmdText = "DELETE FROM CustPromotion" _
                    & " WHERE CustNo = " & CSQ(iCustNo) _
                    & " AND PromType = " & CSQ(iPromType)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_CustPromotion = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_CustPromotion = False
            End If
        Catch ex As Exception
            Delete_CustPromotion = False
            MessageBox.Show(ex.Message, "Delete_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Matches the full three-part key, so at most the single link saved by Save_CustPromotion is
    ''' removed.
    ''' </summary>
    Friend Function Delete_CustPromotion(ByVal iCustNo As String, ByVal iPromType As String, ByVal iPromNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustPromotion" _
                         & " WHERE CustNo = " & CSQ(iCustNo) _
                         & " AND PromType = " & CSQ(iPromType) _
                         & " AND PromNo = " & CSQ(iPromNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_CustPromotion = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_CustPromotion = False
            End If
        Catch ex As Exception
            Delete_CustPromotion = False
            MessageBox.Show(ex.Message, "Delete_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Stamps every customer link of a promotion with the current date and HHmm time taken from
    ''' LANRERO, leaving Priority untouched; it returns False when the promotion has no links.
    ''' </summary>
    Friend Function Update_CustPromotion_Modified(ByVal xPromType As String, ByVal xPromNo As String) As Boolean
        Try
            cmdText = " UPDATE CustPromotion SET " _
                        & " CreatedDate = " & CSQ(LANRERO.CurrentDate) _
                        & ",CreatedTime = " & CSQ(LANRERO.CurrentTime_HHmm) _
                        & " WHERE PromType = " & CSQ(xPromType) _
                        & " AND PromNo = " & CSQ(xPromNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_CustPromotion_Modified = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_CustPromotion_Modified = False
            End If
        Catch ex As Exception
            Update_CustPromotion_Modified = False
            MessageBox.Show(ex.Message, "Update_CustPromotion_Modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reuses recordAffect to hold the row count, so True means at least one customer is linked to
    ''' the promotion.
    ''' </summary>
    Friend Function Exist_CustPromotion_By_Promotion(ByVal xPromType As String, ByVal xPromNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo)" _
                    & " FROM CustPromotion" _
                    & " WHERE PromType = " & CSQ(xPromType) _
                    & " AND PromNo = " & CSQ(xPromNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_CustPromotion_By_Promotion = True
            Else
                Exist_CustPromotion_By_Promotion = False
            End If
        Catch ex As Exception
            Exist_CustPromotion_By_Promotion = False
            MessageBox.Show(ex.Message, "Exist_CustPromotion_By_Promotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The return value reports only whether the query ran: a customer with no promotions still
    ''' gives True with an empty "CustPromotion" table, so callers must check the row count.
    ''' </summary>
    Friend Function Exist_CustPromotion(ByRef dsData As DataSet, ByVal xCustNo As String) As Boolean
        Try
            cmdText = " SELECT CustNo,PromType,PromNo,CreatedDate,Priority" _
                    & " FROM CustPromotion" _
                    & " WHERE CustNo = " & CSQ(xCustNo) _
                    & " ORDER BY CustNo,PromType,PromNo"
            Fill_DataSet(dsData, "CustPromotion")
            Exist_CustPromotion = True
        Catch ex As Exception
            Exist_CustPromotion = False
            MessageBox.Show(ex.Message, "Exist_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' The inner join with PromHeader, limited to Approved = 1, drops links to unapproved
    ''' promotions or ones missing from PromHeader. Rows are sorted by type, then the header's
    ''' Ordering, then number.
    ''' </summary>
    Friend Function Select_CustPromotion(ByRef dsData As DataSet, ByVal iCustNo As String) As Data.DataSet
        Try
            cmdText = " SELECT P.Ordering,C.CustNo,C.CreatedDate,C.CreatedTime" _
                    & " ,P.PromType,P.PromNo,P.PromDesc,P.Alway,P.StartDate,P.EndDate" _
                    & " FROM CustPromotion C" _
                    & " INNER JOIN PromHeader P" _
                    & " ON C.PromType = P.PromType" _
                    & " AND C.PromNo = P.PromNo" _
                    & " WHERE C.CustNo = " & CSQ(iCustNo) _
                    & " AND P.Approved = 1" _
                    & " ORDER BY P.PromType,P.Ordering,P.PromNo"
            Fill_DataSet(dsData, "CustPromotion")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_CustPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' dsData is returned even after an error, possibly without the "CustPromotion" table, so
        ' the return value does not signal failure.
        Return dsData
    End Function

    ''' <summary>
    ''' Checks whether any customer linked to the promotion has an attribute row under the given
    ''' table code.
    ''' </summary>
    Friend Function Get_Use_Attribute(ByVal ipromtype As String, ByVal ipromno As String, ByVal itablecode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(DISTINCT CustNo)" _
                    & " FROM CustomerAttribute" _
                    & " WHERE CustNo IN (SELECT CustNo FROM CustPromotion WHERE PromType = " & CSQ(ipromtype) & " AND PromNo = " & CSQ(ipromno) & ")" _
                    & " AND TableCode = " & CSQ(itablecode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Get_Use_Attribute = True
            Else
                Get_Use_Attribute = False
            End If
        Catch ex As Exception
            ' Unlike most methods here, errors are swallowed without a message box and read as
            ' "not used".
            Get_Use_Attribute = False
        End Try
    End Function
    ''' <summary>
    ''' Same check as above, narrowed to one data code within the table code.
    ''' </summary>
    Friend Function Get_Use_Attribute(ByVal ipromtype As String, ByVal ipromno As String, ByVal itablecode As String, ByVal idatacode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(DISTINCT CustNo)" _
                    & " FROM CustomerAttribute" _
                    & " WHERE CustNo IN (SELECT CustNo FROM CustPromotion WHERE PromType = " & CSQ(ipromtype) & " AND PromNo = " & CSQ(ipromno) & ")" _
                    & " AND TableCode = " & CSQ(itablecode) _
                    & " AND DataCode = " & CSQ(idatacode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Get_Use_Attribute = True
            Else
                Get_Use_Attribute = False
            End If
        Catch ex As Exception
            Get_Use_Attribute = False
        End Try
    End Function

#End Region

#Region "CustOneTime"
    ''' <summary>
    ''' Loads the one-time customer record keyed on salesperson and document number into the
    ''' "CustOneTime" table. True means the query ran, even if no row matched.
    ''' </summary>
    Friend Function Select_OneTime(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xDocNo As String) As Boolean
        Try
            cmdText = " SELECT c.SalesNo,c.DocNo,c.CustName,c.Addr1,c.Addr2,c.Tumbol,c.AmphurCode,c.ProvCode,c.Postcode,c.Tel" _
                   & " ,c.CompanyID,c.BranchCode,c.Latitude,c.Longitude" _
                   & " ,c.NewOneTime,c.ShopTypeCode,c.TripGroupCode,c.Export" _
                   & " ,c.TaxID,c.TaxBranchID" _
                   & " FROM CustOneTime c" _
                   & " WHERE c.SalesNo = " & CSQ(xSalesNo) _
                   & " AND c.DocNo = " & CSQ(xDocNo)

            Fill_DataSet(dsData, "CustOneTime")
            Select_OneTime = True
        Catch ex As Exception
            Select_OneTime = False
            MessageBox.Show(ex.Message, "Select_OneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Counts customers whose GroupCode appears in any TripSchedule row for the salesperson with
    ''' VisitDate in the inclusive range. IN means a group visited several times still counts each
    ''' of its customers once.
    ''' </summary>
    Friend Function Get_TotalCustomer(ByVal xSalesNo As String, ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_TotalCustomer = 0
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer" _
                    & " WHERE GroupCode IN (" _
                    & "SELECT GroupCode FROM TripSchedule" _
                    & " WHERE SalesNo = " & CSQ(xSalesNo) _
                    & " AND VisitDate BETWEEN " & CSQ(xFromDate) & " AND " & CSQ(xToDate) _
                     & ")"
            Get_TotalCustomer = Execute_Scalar_Integer()
        Catch ex As Exception
            ' Any error gives 0, the same as having no scheduled customers, and no message box is
            ' shown.
            Get_TotalCustomer = 0
        End Try
    End Function

    ''' <summary>
    ''' Same count as Get_TotalCustomer, but the schedules come from every salesperson whose Sales
    ''' row has the given BranchCode.
    ''' </summary>
    Friend Function Get_TotalCustomer_Branch(ByVal xBranchCode As String, ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_TotalCustomer_Branch = 0
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer" _
                    & " WHERE GroupCode IN (" _
                    & "SELECT GroupCode FROM TripSchedule" _
                    & " WHERE SalesNo IN (SELECT SalesNo FROM Sales WHERE BranchCode = " & CSQ(xBranchCode) & ")" _
                    & " AND VisitDate BETWEEN " & CSQ(xFromDate) & " AND " & CSQ(xToDate) _
                     & ")"
            Get_TotalCustomer_Branch = Execute_Scalar_Integer()
        Catch ex As Exception
            Get_TotalCustomer_Branch = 0
        End Try
    End Function

#Region "CustomerComboSet"
    ''' <summary>
    ''' Removes every customer from the combo set; an empty set returns False, not an error.
    ''' </summary>
    Friend Function Delete_Customer_ComboSet(ByVal xCSetNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerComboSet" _
                         & " WHERE CSetNo = " & CSQ(xCSetNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_Customer_ComboSet = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_Customer_ComboSet = False
            End If
        Catch ex As Exception
            Delete_Customer_ComboSet = False
            MessageBox.Show(ex.Message, "Delete_Customer_ComboSet", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Adds or refreshes one customer's membership in a combo set, with rCustComboSet.is_record
    ''' choosing update or insert. Both timestamps come from the database server's GETDATE() rather
    ''' than a value passed in.
    ''' </summary>
    Friend Function Save_Customer_ComboSet(ByVal rCustComboSet As CustomerComboSet) As Boolean
        Try
            ' For an existing member the only change is a fresh CreatedDateTime; the pair CustNo
            ' and CSetNo stays as it is.
            If rCustComboSet.is_record Then
                cmdText = " UPDATE CustomerComboSet SET" _
                        & " CreatedDateTime = GETDATE()" _
                        & " WHERE CustNo = " & CSQ(rCustComboSet.CustNo) _
                        & " AND CSetNo = " & CSQ(rCustComboSet.CSetNo)
            Else
                cmdText = " INSERT INTO CustomerComboSet(CustNo,CSetNo,CreatedDateTime)" _
                        & " VALUES( " & CSQ(rCustComboSet.CustNo) _
                        & "," & CSQ(rCustComboSet.CSetNo) _
                        & ",GETDATE())"
            End If
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Customer_ComboSet = True
                If rCustComboSet.is_record Then Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0) Else Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                Save_Customer_ComboSet = False
            End If
        Catch ex As Exception
            Save_Customer_ComboSet = False
            MessageBox.Show(ex.Message, "Save_Customer_ComboSet", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Refreshes CreatedDateTime on all members of the set at once; returns False when the set has
    ''' no members.
    ''' </summary>
    Friend Function Update_Customer_ComboSet(ByVal xCSetNo As String) As Boolean
        Try
            cmdText = " UPDATE CustomerComboSet SET " _
                        & " CreatedDateTime = GETDATE()" _
                        & " WHERE CSetNo = " & CSQ(xCSetNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_Customer_ComboSet = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_Customer_ComboSet = False
            End If
        Catch ex As Exception
            Update_Customer_ComboSet = False
            MessageBox.Show(ex.Message, "Update_Customer_ComboSet", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' True when at least one customer belongs to the set; the count is held in recordAffect.
    ''' </summary>
    Friend Function Exist_Customer_ComboSet(ByVal xCSetNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo)" _
                    & " FROM CustomerComboSet" _
                    & " WHERE CSetNo = " & CSQ(xCSetNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_Customer_ComboSet = True
            Else
                Exist_Customer_ComboSet = False
            End If
        Catch ex As Exception
            Exist_Customer_ComboSet = False
            MessageBox.Show(ex.Message, "Exist_Customer_ComboSet", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#Region "Export Customer"
    ''' <summary>
    ''' Fills the "Customer" table of dsData with the fields to export, plus the province
    ''' description.
    ''' </summary>
    Friend Function Select_Customer_Export(ByRef dsData As DataSet, ByVal xModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName,C.GroupCode,C.ShopTypeCode,C.Contact1,C.Contact2" _
                    & " ,C.Addr1,C.Addr2,C.Postcode,C.Tumbol,C.AmphurCode,C.ProvCode,C.Phone" _
                    & " ,C.Status,C.PayType,C.Term,C.OneTime,C.Email" _
                    & " ,C.Latitude,C.Longtitude,C.BusinessType,C.Value1,C.Value2,C.Value3" _
                    & " ,C.AreaCode,C.RegionCode,C.TemporaryBill,C.CompanyID,C.BranchCode,C.TaxID,C.TaxBranchID" _
                    & " ,P.ProvDesc" _
                    & " FROM Customer C " _
                    & " LEFT OUTER JOIN Province P ON C.ProvCode = P.ProvCode"
            ' When xModifiedOnly is set, only customers not yet flagged as exported are listed,
            ' with a NULL Exported value treated the same as 0.
            If xModifiedOnly Then
                cmdText += " WHERE (C.Exported = 0 OR C.Exported IS NULL)"
            End If
            cmdText += " ORDER BY C.CustNo"

            Fill_DataSet(dsData, "Customer")
            Select_Customer_Export = True
        Catch ex As Exception
            Select_Customer_Export = False
            MessageBox.Show(ex.Message, "Select_Customer_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

#End Region

End Class
