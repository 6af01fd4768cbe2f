' Builds SQL for customer lists, lookups, existence checks, and trip-group and price-list updates.
' Each method writes its statement into the shared cmdText field and then calls a Database helper
' (Fill_DataSet, Execute_NonQuery, Execute_Scalar_Integer or Execute_Reader) that is given no
' statement of its own. So cmdText must be complete before that call, and the next method
' overwrites it. List methods add a "Customer" table to a DataSet and return it, and boolean
' methods turn a row count into True or False. Option Compare Text makes every string = test here
' case-insensitive, including the " #1ALL" sentinel checks.
Option Compare Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Windows.Forms
Imports GalsaRia.mdlFunction
Partial Public Class Customer
    Inherits Database
#Region "Select Function"

    ''' <summary>
    ''' Lists customers of one shop type across all branches, with terms, balances, the PRL
    ''' price-list number and branch, region and area names. Every join is LEFT OUTER, so a customer
    ''' missing a lookup row still appears with NULLs, but a customer with two PRL promotion rows
    ''' appears twice. On an exception a dialog is shown and dsData is still returned.
    ''' </summary>
    Friend Function Select_Customer_ListView_ByShopType(ByRef dsData As DataSet, ByVal iShopType As String, ByVal _IsDisplayHolding As Boolean) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance "
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " , c.TaxID, c.TaxBranchID"
            cmdText &= " , c.RegionCode, r.RegionDesc"
            ' This subquery gives areaDesc as NULL when no Area row has the customer's area code.
            cmdText &= " , (select AreaDesc from area where areacode = c.areacode) as areaDesc"
            cmdText &= " FROM Customer c"
            ' The PRL test sits in the ON clause rather than WHERE, so customers without a
            ' price-list promotion keep their row with PriceListNo NULL.
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            ' Province is reached through the Amphur row, so ProvDesc is NULL whenever the amphur
            ' and province pair found no match, even if c.ProvCode itself is valid.
            cmdText &= " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN ShopType st On c.ShopTypeCode = st.ShopTypeCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText &= " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            ' The sentinel is compared with its leading space. Under Option Compare Text " #1all"
            ' also matches, but "#1ALL" without the space falls to the Else branch and is searched
            ' as a shop-type code. The ALL branch still drops customers whose shop type is NULL or
            ' absent from ShopType.
            If iShopType = " #1ALL" Then
                cmdText &= " WHERE c.ShopTypeCode IN " & " (SELECT " & " ShopTypeCode " & " FROM " & " ShopType " & ")"
            Else
                cmdText &= "  WHERE c.ShopTypeCode = " & CSQ(iShopType)
            End If
            ' Both branches above open the WHERE, so this AND always has a clause to join. With
            ' holding hidden, only status 1 and 2 rows remain; passing True applies no status
            ' filter at all.
            If _IsDisplayHolding = False Then
                cmdText &= " AND c.status IN (1,2) "
            End If
            ' ORDER BY has to stay the last clause appended, after every conditional filter.
            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Branch-scoped list for a shop type and a trip group, always limited to status 1 with no
    ''' holding option. The trip-group sentinel is only examined when a specific shop type is given;
    ''' with shop type " #1ALL" the trip group is matched as a value after Trim. Example: (B01, "
    ''' #1ALL", G1) filters BranchCode B01, shop type present in ShopType, GroupCode G1 and status
    ''' 1. The result has no TaxID, TaxBranchID or areaDesc columns.
    ''' </summary>
    Friend Function Select_Customer_ListView_ByShopTypeByTripGroup(ByRef dsData As DataSet, _
                                                                   ByVal xBranchCode As String, _
                                                                   ByVal iShopType As String, _
                                                                   ByVal iTripGroupCode As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance "
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " , c.RegionCode, r.RegionDesc"
            cmdText &= " FROM Customer c"
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText &= " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN ShopType st On c.ShopTypeCode = st.ShopTypeCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText &= " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            ' The branch filter opens the WHERE, so every later test here is appended with AND.
            cmdText &= " WHERE c.BranchCode = " & CSQ(xBranchCode)
            If iShopType = " #1ALL" Then
                cmdText &= " AND c.ShopTypeCode IN " & " (SELECT " & " ShopTypeCode " & " FROM " & " ShopType " & ")"
                ' Trim is applied to the trip group only in this branch.
                cmdText &= " AND c.GroupCode = " & CSQ(iTripGroupCode.Trim)
                cmdText &= " AND c.status  = 1 "
            Else
                If iTripGroupCode = " #1ALL" Then
                    cmdText &= " AND c.ShopTypeCode = " & CSQ(iShopType)
                    ' Trip-group ALL keeps only customers whose GroupCode exists in TripGroup, so
                    ' customers with a NULL or unknown group are left out.
                    cmdText &= " AND c.GroupCode IN " & " (SELECT " & " GroupCode " & " FROM " & " TripGroup " & ")"
                    cmdText &= " AND c.status  = 1 "
                Else
                    cmdText &= " AND c.ShopTypeCode = " & CSQ(iShopType)
                    cmdText &= " AND c.GroupCode = " & CSQ(iTripGroupCode)
                    cmdText &= " AND c.status  = 1 "
                End If
            End If

            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Branch-scoped form of the first Select_Customer_ListView_ByShopType, chosen by overload
    ''' resolution when four arguments are passed. Its column list is the same, including TaxID,
    ''' TaxBranchID and areaDesc, so callers can read either result with the same column names.
    ''' </summary>
    Friend Function Select_Customer_ListView_ByShopType(ByRef dsData As DataSet, ByVal xBranchCode As String, ByVal iShopType As String, ByVal _IsDisplayHolding As Boolean) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance "
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " , c.TaxID, c.TaxBranchID"
            cmdText &= " , c.RegionCode, r.RegionDesc"
            cmdText &= " , (select AreaDesc from area where areacode = c.areacode) as areaDesc"
            cmdText &= " FROM Customer c"
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText &= " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN ShopType st On c.ShopTypeCode = st.ShopTypeCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText &= " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            cmdText &= " WHERE c.BranchCode = " & CSQ(xBranchCode)
            If iShopType = " #1ALL" Then
                cmdText &= " AND c.ShopTypeCode IN " & " (SELECT " & " ShopTypeCode " & " FROM " & " ShopType " & ")"
            Else
                cmdText &= " AND c.ShopTypeCode = " & CSQ(iShopType)
            End If
            ' Here the AND joins onto the branch and shop-type filters; True for _IsDisplayHolding
            ' leaves status unfiltered, so held customers are included.
            If _IsDisplayHolding = False Then
                cmdText &= " AND c.status  IN (1,2) "
            End If
            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Trip-group list across all branches with no status filter, so customers of every status,
    ''' held ones included, are returned. ShopType is not joined and there is no TaxID or areaDesc.
    ''' The sentinel handling follows Select_Customer_ListView_ByShopTypeByTripGroup.
    ''' </summary>
    Friend Function Select_Customer_ListView_Holding_ByShopTypeByTripGroup(ByRef dsData As DataSet, _
                                                               ByVal iShopType As String, _
                                                               ByVal iTripGroupCode As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " , c.RegionCode, r.RegionDesc"
            cmdText &= " FROM Customer c"
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL' "
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText &= " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText &= " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            ' Each arm of this If starts the WHERE clause itself, so a filter added before it
            ' would need every arm changed to AND.
            If iShopType = " #1ALL" Then
                cmdText &= " WHERE c.ShopTypeCode IN " & " (SELECT " & " ShopTypeCode " & " FROM " & " ShopType " & ")"
                cmdText &= "  AND  c.GroupCode = " & CSQ(iTripGroupCode.Trim)
            Else
                If iTripGroupCode = " #1ALL" Then
                    cmdText &= "  WHERE c.ShopTypeCode = " & CSQ(iShopType)
                    cmdText &= " AND c.GroupCode IN " & " (SELECT " & " GroupCode " & " FROM " & " TripGroup " & ")"
                Else
                    cmdText &= "  WHERE c.ShopTypeCode = " & CSQ(iShopType)
                    cmdText &= " AND c.GroupCode = " & CSQ(iTripGroupCode)
                End If
            End If
            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Branch-scoped holding list, otherwise like the three-argument overload, but with no Region
    ''' join. RegionCode and RegionDesc are therefore absent from this result, and callers that read
    ''' those columns from the "Customer" table will not find them.
    ''' </summary>
    Friend Function Select_Customer_ListView_Holding_ByShopTypeByTripGroup(ByRef dsData As DataSet, _
                                                               ByVal xBranchCode As String, _
                                                               ByVal iShopType As String, _
                                                               ByVal iTripGroupCode As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance "
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " FROM Customer c"
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL' "
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText &= " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN ShopType st On c.ShopTypeCode = st.ShopTypeCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"

            ' The branch filter comes first, so the shop-type and group tests below are all
            ' appended with AND.
            cmdText &= " WHERE c.BranchCode = " & CSQ(xBranchCode)
            If iShopType = " #1ALL" Then
                cmdText &= " AND c.ShopTypeCode IN " & " (SELECT " & " ShopTypeCode " & " FROM " & " ShopType " & ")"
                cmdText &= " AND  c.GroupCode = " & CSQ(iTripGroupCode.Trim)
            Else
                If iTripGroupCode = " #1ALL" Then
                    cmdText &= " AND c.ShopTypeCode = " & CSQ(iShopType)
                    cmdText &= " AND c.GroupCode IN " & " (SELECT " & " GroupCode " & " FROM " & " TripGroup " & ")"
                Else
                    cmdText &= " AND c.ShopTypeCode = " & CSQ(iShopType)
                    cmdText &= " AND c.GroupCode = " & CSQ(iTripGroupCode)
                End If
            End If
            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function



    ''' <summary>
    ''' Free-text search on CustNo, CustName and Addr1 by substring, regardless of shop type, branch
    ''' or status. Example: xFilter "ab" gives three LIKE patterns %ab% joined by OR. An empty
    ''' filter gives %%, which matches any row where one of the three columns is not NULL.
    ''' </summary>
    Friend Function Select_Customer_Filter_ListView(ByRef dsData As DataSet, ByVal xFilter As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText &= " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText &= " , c.OneTime, c.Status"
            cmdText &= " , cp.PriceListNo"
            cmdText &= " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText &= " , c.Addr1"
            cmdText &= " , c.TemporaryBill"
            cmdText &= " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText &= " , c.RegionCode, r.RegionDesc"
            cmdText &= " FROM Customer c"
            cmdText &= " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            cmdText &= " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText &= " LEFT OUTER JOIN Province p ON a.ProvCode = p.ProvCode"
            cmdText &= " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText &= " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            ' The parentheses keep the three OR tests together if an AND condition is appended
            ' after them.
            cmdText &= " WHERE (c.CustNo LIKE " & CSQ("%" & xFilter & "%")
            cmdText &= " OR c.CustName LIKE " & CSQ("%" & xFilter & "%")
            cmdText &= " OR c.Addr1 LIKE " & CSQ("%" & xFilter & "%")
            cmdText &= " )"
            cmdText &= " ORDER BY c.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Pairs every customer with a DiscSeqHeader row of type CU whose DiscSeq equals the CustNo.
    ''' ISNULL turns a missing header into DiscSeq '' and Approved 0, so each customer appears at
    ''' least once, and several matching headers repeat the customer.
    ''' </summary>
    Friend Function Lookup_Customer(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT C.CustNo,C.CustName,ISNULL(H.DiscSeq,'') AS DiscSeq" & _
                            " ,ISNULL(H.Approved,0) AS Approved" & _
                            " FROM Customer C LEFT OUTER JOIN DiscSeqHeader H ON C.CustNo = H.DiscSeq AND H.DiscType ='CU' ORDER BY C.CustNo"
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_Customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

#End Region


    ''' <summary>
    ''' Moves one customer to a trip group. Both arguments are trimmed and the stored CustNo is
    ''' RTRIMmed, so "C001  " and "C001" reach the same row. Only an update that affects at least
    ''' one row is logged through LANRERO.Save_Log with cmdText. Zero rows or an exception before
    ''' the result is set returns False; an exception thrown by Save_Log comes after the result is
    ''' already True.
    ''' </summary>
    Friend Function Update_TripGroup(ByVal iCustNo As String, ByVal iTripGroupCode As String) As Boolean
        Try
            cmdText = " UPDATE Customer SET"
            cmdText &= " GroupCode = " & CSQ(iTripGroupCode.Trim)
            cmdText &= " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_TripGroup = True
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_TripGroup = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Update_TripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same UPDATE as Update_TripGroup but silent: no dialog and no log entry. Zero matched rows
    ''' returns False without touching _ERR, while an exception returns False with its message in
    ''' _ERR. A caller can therefore tell the two cases apart only by reading _ERR.
    ''' </summary>
    Friend Function Update_TripGroup_Import(ByVal iCustNo As String, ByVal iTripGroupCode As String) As Boolean
        Try
            cmdText = " UPDATE Customer SET"
            cmdText &= " GroupCode = " & CSQ(iTripGroupCode.Trim)
            cmdText &= " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads Value1 of one SystemConf property into a "SystemConf" table. DataSet is a reference
    ''' type, so although dsPrint is passed ByVal, the caller's own DataSet is filled and the same
    ''' object is returned.
    ''' </summary>
    Public Function GetConfig_Amphur_Prov(ByVal dsPrint As DataSet, ByVal PntName As String) As DataSet
        Try

            cmdText = "SELECT " & " Value1 " & "  FROM SystemConf " & " WHERE PropertyName = " & CSQ(PntName)
            Fill_DataSet(dsPrint, "SystemConf")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetConfig_Amphur_Prov", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsPrint
    End Function

    ''' <summary>
    ''' Fetches one customer's full record into a new DataSet on each call. CustomerPromotion is
    ''' joined without the PRL test and Amphur on AmphurCode alone, so several promotion rows, or an
    ''' amphur code shared by two provinces, give several rows. Province is joined on c.ProvCode
    ''' directly, so ProvDesc does not depend on the amphur match. On an exception the DataSet is
    ''' still returned.
    ''' </summary>
    Public Function GetCustomerByCustNoTest(ByVal iCustNo As String) As DataSet
        Dim dsData As New DataSet
        Try
            cmdText = "SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.Contact1, c.Contact2, c.Addr1, c.Addr2, c.Postcode, c.Tumbol" & _
                      ", c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc, c.Phone, c.Status, c.PayType, c.Term, c.Limit, c.Balance" & _
                      ", c.AvgSale, c.AvgItem, c.OneTime, c.Email, c.Latitude, c.Longtitude, c.OnhandPoint, c.TotalSalesAmt" & _
                      ", c.BusinessType, c.Value1, c.Value2, c.Value3, c.AreaCode,c.RegionCode, c.TemporaryBill, cp.PriceListNo" & _
                      " FROM Customer c" & _
                      " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo" & _
                      " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode" & _
                      " LEFT OUTER JOIN Province p ON c.ProvCode = p.ProvCode" & _
                      " WHERE RTRIM(c.CustNo) = " & CSQ(iCustNo.Trim)
            Fill_DataSet(dsData, "Customer")
        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & vbCrLf & ex.Message, "GetCustomerByCustNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Builds a CustomerPromotion from a CustomerPromotion row that is either a price-list sequence
    ''' or a PRL promotion. Rows are read only when LANRERO.Use_Connection_Type upper-cases to ODBC;
    ''' any other type skips the reader block. Whatever was read, PriceListNo is then replaced by
    ''' GetPriceListNo(iCustNo), so that call decides the returned price list.
    ''' </summary>
    Public Function GetCustomerPromotion(ByVal iCustNo As String) As CustomerPromotion
        Dim custPromotion As CustomerPromotion = Nothing
        Try
            cmdText = " SELECT CustNo,DiscSeq,PriceListNo,DiscPromByItem1,DiscPromByItem2,DiscPromByItem3,DiscPromByGroup1,DiscPromByGroup2,DiscPromByGroup3"
            cmdText &= " ,FreeItemPromByItem1,FreeItemPromByItem2,FreeItemPromByItem3,FreeItemPromByGroup1,FreeItemPromByGroup2,FreeItemPromByGroup3"
            cmdText &= " ,DirectShipPromByItem1,DirectShipPromByItem2,DirectShipPromByItem3,DirectShipPromByGroup1,DirectShipPromByGroup2,DirectShipPromByGroup3"
            cmdText &= " FROM CustomerPromotion"
            cmdText &= " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            ' Rows written by UpdateCustomerPromotion_PriceList pass both tests, and the OR also
            ' accepts PRL rows whose DiscSeq was never set to PriceList.
            cmdText &= " AND (DiscSeq = 'PriceList' OR DiscPromByItem1 = 'PRL')"
            Execute_Reader()
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' Only one Read is made, so with several qualifying rows only the first one
                    ' the database returns is used.
                    If Odbc_Dr.Read Then
                        custPromotion.IsRecord = True
                        ' CustNo comes from the argument as given, untrimmed, not from the row.
                        custPromotion.CustNo = iCustNo
                        custPromotion.DiscSeq = CV.String(Odbc_Dr("DiscSeq"))
                        custPromotion.PriceListNo = CV.String(Odbc_Dr("PriceListNo"))
                        custPromotion.DiscItem1 = CV.String(Odbc_Dr("DiscPromByItem1"))
                        custPromotion.DiscItem2 = CV.String(Odbc_Dr("DiscPromByItem2"))
                        custPromotion.DiscItem3 = CV.String(Odbc_Dr("DiscPromByItem3"))
                        custPromotion.DiscGroup1 = CV.String(Odbc_Dr("DiscPromByGroup1"))
                        custPromotion.DiscGroup2 = CV.String(Odbc_Dr("DiscPromByGroup2"))
                        custPromotion.DiscGroup3 = CV.String(Odbc_Dr("DiscPromByGroup3"))
                        custPromotion.FreeItem1 = CV.String(Odbc_Dr("FreeItemPromByItem1"))
                        custPromotion.FreeItem2 = CV.String(Odbc_Dr("FreeItemPromByItem2"))
                        custPromotion.FreeItem3 = CV.String(Odbc_Dr("FreeItemPromByItem3"))
                        custPromotion.FreeGroup1 = CV.String(Odbc_Dr("FreeItemPromByGroup1"))
                        custPromotion.FreeGroup2 = CV.String(Odbc_Dr("FreeItemPromByGroup2"))
                        custPromotion.FreeGroup3 = CV.String(Odbc_Dr("FreeItemPromByGroup3"))
                        custPromotion.DirectShipItem1 = CV.String(Odbc_Dr("DirectShipPromByItem1"))
                        custPromotion.DirectShipItem2 = CV.String(Odbc_Dr("DirectShipPromByItem2"))
                        custPromotion.DirectShipItem3 = CV.String(Odbc_Dr("DirectShipPromByItem3"))
                        custPromotion.DirectShipGroup1 = CV.String(Odbc_Dr("DirectShipPromByGroup1"))
                        custPromotion.DirectShipGroup2 = CV.String(Odbc_Dr("DirectShipPromByGroup2"))
                        custPromotion.DirectShipGroup3 = CV.String(Odbc_Dr("DirectShipPromByGroup3"))
                    Else
                        ' With no qualifying row the result is marked IsRecord False and only
                        ' CustNo is set, leaving the other fields as they were.
                        custPromotion.IsRecord = False
                        custPromotion.CustNo = iCustNo
                    End If
                    Odbc_Dr.Close()
            End Select
            custPromotion.PriceListNo = GetPriceListNo(iCustNo)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetCustomerPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return custPromotion
    End Function

    ''' <summary>
    ''' Counts rows whose right-trimmed CustNo equals the trimmed argument. Nothing is shown to the
    ''' user: a missing customer returns False with _ERR set to _ERR_MSG, and a failed query returns
    ''' False with the exception text in _ERR.
    ''' </summary>
    Public Function IsExistCustomer(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "SELECT COUNT(*) FROM Customer "
            cmdText &= " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                IsExistCustomer = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as IsExistCustomer, counting only the customer's PRL promotion rows, with the
    ''' same _ERR handling.
    ''' </summary>
    Public Function IsExistCustomerPromotion_IN_PriceList(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "SELECT COUNT(*) FROM CustomerPromotion"
            cmdText &= " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText &= " AND DiscPromByItem1 = 'PRL'"
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                IsExistCustomerPromotion_IN_PriceList = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the price-list number on every PRL promotion row of the customer and marks each with
    ''' DiscSeq 'PriceList', which GetCustomerPromotion's filter also accepts. Zero affected rows
    ''' returns False with _ERR set to _ERR_MSG, and an exception returns False with its message.
    ''' </summary>
    Public Function UpdateCustomerPromotion_PriceList(ByVal iCustNo As String, ByVal iPriceListNo As String) As Boolean
        Try
            cmdText = "Update CustomerPromotion SET PriceListNo =" & CSQ(iPriceListNo)
            cmdText &= " ,DiscSeq = 'PriceList' "
            ' Unlike the other methods, CustNo is compared with no RTRIM on the column and no Trim
            ' on the argument.
            cmdText &= " WHERE (CustNo) = " & CSQ(iCustNo)
            cmdText &= " AND DiscPromByItem1 = 'PRL'"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                UpdateCustomerPromotion_PriceList = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

End Class
