Option Compare Text

Partial Public Class Customer
    Inherits Database

#Region "Common Method (No Update)"

    ''' <summary>
    ''' Appends a SalesNo filter that limits a query to the logged-in user's own code and the codes
    ''' of staff below them. icmdtext is changed in place and also returned, so callers may use
    ''' either.
    ''' </summary>
    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
        Try
            ' GroupID is lowered and trimmed before matching, so "Admin " and "ADMIN" both reach
            ' the cases below that add no filter.
            Select Case mDeclaration.Login_Account.GroupID.ToLower.Trim()
                ' These four admin cases have no body, so for these groups icmdtext comes back
                ' unchanged and every salesman's rows stay visible.
                Case "rbsadmin"
                Case "admin"
                Case "administrator"
                Case "administrators"

                Case Else
                    ' A user with a blank UserID or EmpCode also gets no filter, just like an
                    ' administrator.
                    If mDeclaration.Login_Account.UserID.Trim <> "" AndAlso mDeclaration.Login_Account.EmpCode.Trim <> "" Then
                        ' The caller says whether icmdtext already has a WHERE clause. True means
                        ' it has none yet, so the filter opens one; False joins the filter to the
                        ' existing conditions with AND.
                        If WHERE_Condition = True Then
                            icmdtext &= " WHERE"
                        Else
                            icmdtext &= " AND"
                        End If
                        ' The subquery yields the user's own EmpCode and every employee whose
                        ' ManagerNo chain reaches the user within four steps. Take user E1, with
                        ' E2 managed by E1, E3 by E2, E4 by E3 and E5 by E4: all five codes match,
                        ' but an E6 managed by E5 does not. Each deeper level is one more nested
                        ' ManagerNo =ANY(...) test.
                        icmdtext &= " SalesNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(mDeclaration.Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & ") OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & ")) OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(mDeclaration.Login_Account.EmpCode) & "))) )"
                    End If

            End Select
        Catch ex As Exception
            ' On an error the message is shown, and the command text is returned as far as it had
            ' been built.
            MessageBox.Show(ex.Message, "Filter_Security_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return icmdtext

    End Function
    ''' <summary>
    ''' Lists the customers whose group has a trip with a SalesNo in Lp_SalesCode, optionally
    ''' narrowed by ProvCode, AmphurCode and ShopTypeCode. Each filter argument is a ready
    ''' comma-separated list that goes into IN (...) unchanged.
    ''' </summary>
    Public Function Select_CustomerLookup(ByVal _byProvinceCode As String, ByVal _byAmphurCode As String, Optional ByVal _byShopType As String = "") As DataTable
        Try

            cmdText = "SELECT DISTINCT C.CustNo, C.CustName"
            ' DISTINCT is needed because a customer's group can appear in many TripSchedule rows,
            ' and each of those rows would repeat the customer.
            cmdText += " FROM  Customer C LEFT JOIN TripSchedule T ON C.groupCode = T.groupCode "
            cmdText += " LEFT JOIN Sales S ON T.SalesNo = S.SalesNo "
            ' Testing S.SalesNo here drops every customer that has no matching trip, so the LEFT
            ' JOINs act like inner joins in this query.
            cmdText &= " WHERE S.SalesNo IN (" & Lp_SalesCode & ")"
            ' A blank list or the value "' #0Select'" leaves the filter off. A Nothing argument
            ' throws on Length, which lands in the Catch and returns Nothing.
            If _byProvinceCode.Length > 0 And (_byProvinceCode <> "' #0Select'") Then cmdText &= " AND ProvCode IN (" & _byProvinceCode & ")"
            If _byAmphurCode.Length > 0 And (_byAmphurCode <> "' #0Select'") Then cmdText &= " AND AmphurCode IN (" & _byAmphurCode & ")"
            If _byShopType.Length > 0 Then cmdText &= " and C.ShopTypeCode IN (" & _byShopType & ")"
            cmdText &= " ORDER BY CustNo"

            ' Fill_DataTable loads the result into tb under the name PaymentHeader.
            Dim tb As New DataTable("PaymentHeader")
            Fill_DataTable(tb, "PaymentHeader")
            Return tb
        Catch ex As Exception
            ' On failure the caller gets Nothing, not an empty table, so callers must test for
            ' Nothing before reading rows.
            MessageBox.Show("Could not read Customer Lookup" & vbCrLf & ex.Message, "Select_CustomerLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The same lookup, without the ProvCode and AmphurCode filters.
    ''' </summary>
    Public Function Select_CustomerLookup(Optional ByVal _byShopType As String = "") As DataTable
        Try

            cmdText = "SELECT DISTINCT C.CustNo, C.CustName"
            cmdText += " FROM  Customer C LEFT JOIN TripSchedule T ON C.groupCode = T.groupCode "
            cmdText += " LEFT JOIN Sales S ON T.SalesNo = S.SalesNo "
            cmdText &= " WHERE S.SalesNo IN (" & Lp_SalesCode & ")"
            If _byShopType.Length > 0 Then cmdText &= " and C.ShopTypeCode IN (" & _byShopType & ")"
            cmdText &= " ORDER BY CustNo"

            Dim tb As New DataTable("PaymentHeader")
            Fill_DataTable(tb, "PaymentHeader")
            Return tb
        Catch ex As Exception
            MessageBox.Show("Could not read Customer Lookup" & vbCrLf & ex.Message, "Select_CustomerLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fills table Customer with each posted invoice (TransacType '3', DocStatus 'P') of one
    ''' salesman between two dates. There is one row per invoice, joined to its customer's name.
    ''' BETWEEN includes both ends, and the dates are compared as quoted text, so they must use the
    ''' same format as DocDate.
    ''' </summary>
    Friend Function Select_Customer_RPT(ByRef dsData As DataSet, ByVal xSalesNo As String, ByVal xFromDate As String, ByVal xToDate As String) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName,H.DocNo,H.TotalAfterDisc,H.VatTotal,H.NetTotal" & _
                      " FROM Customer C INNER JOIN Transac_Header H ON C.CustNo = H.CustNo" & _
                      " WHERE H.TransacType = '3' AND H.DocStatus = 'P' AND H.SalesNo = " & CSQ(xSalesNo) & " AND H.DocDate BETWEEN " & CSQ(xFromDate) & " AND " & CSQ(xToDate) & _
                      " ORDER BY C.CustNo,H.DocNo"
            ' Returns True once the fill succeeds, even when no invoice matches.
            Fill_DataSet(dsData, "Customer")
            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
#End Region

#Region "Save Section"

    ''' <summary>
    ''' IsRecord picks between two writes. One is an UPDATE of DataCode on the row keyed by CustNo
    ''' and TableCode. The other is an INSERT of a new CustNo, TableCode, DataCode row.
    ''' </summary>
    Friend Function Save_CustomerAttribute(ByVal rAttribute As AttributeRecord) As Boolean
        Try
            If rAttribute.IsRecord = True Then
                cmdText = " UPDATE CustomerAttribute SET DataCode = " & CSQ(rAttribute.DataCode) & " WHERE CustNo = " & CSQ(rAttribute.CustNo) & " AND TableCode = " & CSQ(rAttribute.TableCode)
            Else
                cmdText = " INSERT INTO CustomerAttribute(CustNo,TableCode,DataCode) VALUES( " & CSQ(rAttribute.CustNo) & "," & CSQ(rAttribute.TableCode) & "," & CSQ(rAttribute.DataCode) & ")"
            End If

            ' result is a class field shared by the methods, so each path sets it before the
            ' return.
            recordAffect = Execute_NonQuery()
            ' Only a write that changed at least one row is logged. An UPDATE that finds no row
            ' returns False without a message.
            If recordAffect > 0 Then
                result = True
                If rAttribute.IsRecord = True Then
                    Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0) 'อัพเดตข้อมูล
                Else
                    Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0) 'เพิ่มข้อมูล
                End If
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Save_CustomerAttribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
#End Region

#Region "Delete Section"

    ''' <summary>
    ''' Removes all of the customer's attributes at once. A customer with no attributes deletes
    ''' nothing and returns False, which looks like a failure except that no message is shown.
    ''' </summary>
    Friend Function Delete_CustomerAttribute(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerAttribute WHERE CustNo = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0) 'Delete ข้อมูล
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Delete_CustomerAttribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
#End Region

#Region "Temporary Table Section"

    ''' <summary>
    ''' Lists customers that have an attribute row whose TableCode is in one list and whose DataCode
    ''' is in the other, both on the same row. UseChecked counts the customer's CustPromotion links
    ''' for this PromType and PromNo, so 0 means not linked. Both lists are spliced into IN (...)
    ''' unchanged, so each must be non-empty, quoted and comma-separated.
    ''' </summary>
    Friend Function Select_Customer_Attribute(ByRef dsData As DataSet, ByVal iPromType As String, ByVal iPromNo As String, ByVal iFilter_AttrTable As String, ByVal iFilter_AttrData As String) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName " & _
                      ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(iPromType) & " AND PromNo =" & CSQ(iPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                      " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & iFilter_AttrTable & ") AND DataCode IN (" & iFilter_AttrData & ")) ORDER BY C.CustNo"
            Fill_DataSet(dsData, "Customer")
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The same selection, except that UseChecked counts CustomerPromotion rows whose
    ''' DiscPrombyItem1 equals iPromType and whose DiscSeq equals iPromNo.
    ''' </summary>
    Friend Function Select_Customer_Attribute_ForBillDiscount(ByRef dsData As DataSet, ByVal iPromType As String, ByVal iPromNo As String, ByVal iFilter_AttrTable As String, ByVal iFilter_AttrData As String) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName " & _
                     ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(iPromType) & " AND DiscSeq =" & CSQ(iPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                     " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & iFilter_AttrTable & ") AND DataCode IN (" & iFilter_AttrData & ")) ORDER BY C.CustNo"
            Fill_DataSet(dsData, "Customer")
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The same again, with iPromNo matched against PriceListNo instead of DiscSeq.
    ''' </summary>
    Friend Function Select_Customer_Attribute_ForPriceList(ByRef dsData As DataSet, ByVal iPromType As String, ByVal iPromNo As String, ByVal iFilter_AttrTable As String, ByVal iFilter_AttrData As String) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName " & _
                     ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(iPromType) & " AND PriceListNo =" & CSQ(iPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                     " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & iFilter_AttrTable & ") AND DataCode IN (" & iFilter_AttrData & ")) ORDER BY C.CustNo"
            Fill_DataSet(dsData, "Customer")
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Here UseChecked counts the customer's CustomerComboSet rows for xCSetNo, and no promotion
    ''' type is involved.
    ''' </summary>
    Friend Function Select_Customer_Attribute_ForComboSet(ByRef dsData As DataSet, ByVal xCSetNo As String, ByVal iFilter_AttrTable As String, ByVal iFilter_AttrData As String) As Boolean
        Try
            cmdText = " SELECT C.CustNo,C.CustName " & _
                      ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo =" & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                      " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & iFilter_AttrTable & ") AND DataCode IN (" & iFilter_AttrData & ")) ORDER BY C.CustNo"
            Fill_DataSet(dsData, "Customer")
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Combines every non-blank filter with AND in one WHERE clause over Customer, so a customer
    ''' must match all of them. A filter that is blank or "''" is skipped.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed(ByRef dsData As DataSet, ByVal xPromType As String, ByVal xPromNo As String, ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
                                            ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, ByVal xProvCode As String _
                                            , ByVal xShopTypeCode As String, ByVal xPayType As String, ByVal xDefaultChecked As Boolean) As Boolean
        Dim cCondition As String = ""
        Dim cAttribute As String = ""
        Try
            cmdText = ""
            cAttribute = " SELECT C.CustNo,C.CustName " & _
                         ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                         " FROM Customer C"
            ' Each condition ends in " AND" so the next one can follow it; the last one is cut off
            ' further down.
            If xBranchCode.Trim <> "" AndAlso xBranchCode.Trim <> "''" Then
                cCondition &= " BranchCode IN (" & xBranchCode & ") AND"
            End If
            If xRegionCode.Trim <> "" AndAlso xRegionCode.Trim <> "''" Then
                cCondition &= " RegionCode IN (" & xRegionCode & ") AND"
            End If
            If xAreaCode.Trim <> "" AndAlso xAreaCode.Trim <> "''" Then
                cCondition &= " AreaCode IN (" & xAreaCode & ") AND"
            End If
            If xProvCode.Trim <> "" AndAlso xProvCode.Trim <> "''" Then
                cCondition &= " ProvCode IN (" & xProvCode & ") AND"
            End If
            If xShopTypeCode.Trim <> "" AndAlso xShopTypeCode.Trim <> "''" Then
                cCondition &= " ShopTypeCode IN (" & xShopTypeCode & ") AND"
            End If
            If xPayType.Trim <> "" AndAlso xPayType.Trim <> "''" Then
                cCondition &= " PayType IN (" & xPayType & ") AND"
            End If
            ' Only the table list is tested here. xFilter_AttrData is spliced in whenever the
            ' table list is set.
            If xFilter_AttrTable.Trim <> "" AndAlso xFilter_AttrTable.Trim <> "''" Then
                cCondition &= " C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & ")) AND"
            End If
            If cCondition.Length > 0 Then
                ' Cutting three characters removes the final "AND" and keeps its leading space, so
                ' " BranchCode IN ('01') AND" becomes " BranchCode IN ('01') ".
                cCondition = cCondition.Substring(0, cCondition.Length - 3)
                cAttribute &= " WHERE " & cCondition
                cAttribute &= " ORDER BY CustNo"
                cmdText = cAttribute
            End If
            ' cmdText stays empty only when no filter was given. In that case the plain attribute
            ' selection runs, and its result is returned.
            If cmdText.Trim = "" Then
                result = Select_Customer_Attribute(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                Fill_DataSet(dsData, "Customer")
                result = True
            End If
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Selects the same customers as Select_Customer_Attribute_All_Fixed but builds the query
    ''' another way. There is one SELECT per non-blank filter, joined with INTERSECT, so a row
    ''' survives only when every filter returns it.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_2016_01_20(ByRef dsData As DataSet, ByVal xPromType As String, ByVal xPromNo As String, ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
                                            ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, ByVal xProvCode As String _
                                            , ByVal xShopTypeCode As String, ByVal xPayType As String, ByVal xDefaultChecked As Boolean) As Boolean
        Try
            ' cmdText must start empty, because each branch tests it to decide whether an
            ' INTERSECT goes in front of its SELECT.
            cmdText = ""
            If xBranchCode.Trim <> "" AndAlso xBranchCode.Trim <> "''" Then
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE BranchCode IN (" & xBranchCode & ")"
            End If
            If xRegionCode.Trim <> "" AndAlso xRegionCode.Trim <> "''" Then
                ' Every branch selects the same three columns with the same UseChecked subquery. A
                ' customer's row is therefore identical in each branch, which lets INTERSECT match
                ' it.
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE RegionCode IN (" & xRegionCode & ")"
            End If
            If xAreaCode.Trim <> "" AndAlso xAreaCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE AreaCode IN (" & xAreaCode & ")"
            End If
            If xProvCode.Trim <> "" AndAlso xProvCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE ProvCode IN (" & xProvCode & ")"
            End If
            If xShopTypeCode.Trim <> "" AndAlso xShopTypeCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                         ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                         " FROM Customer C WHERE ShopTypeCode IN (" & xShopTypeCode & ")"
            End If
            If xPayType.Trim <> "" AndAlso xPayType.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE PayType IN (" & xPayType & ")"
            End If
            If xFilter_AttrTable.Trim <> "" AndAlso xFilter_AttrTable.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                ' Only this last branch carries ORDER BY CustNo, which sorts the whole intersected
                ' result. When no attribute filter is given, no order is requested.
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustPromotion WHERE PromType =" & CSQ(xPromType) & " AND PromNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & ")) ORDER BY CustNo"
            End If
            ' With no filter at all, the plain attribute selection fills dsData instead of the
            ' intersection.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                Fill_DataSet(dsData, "Customer")
            End If
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
#End Region

End Class
