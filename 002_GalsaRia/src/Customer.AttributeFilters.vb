Option Compare Text

Imports System.Data.SqlClient

Partial Public Class Customer
    Inherits Database
#Region " Bill Discount "

    ''' <summary>
    ''' Loads the customer list for a bill-discount promotion. Each filter argument is pasted in as
    ''' ready-made SQL IN-list text, and all active filters are joined with AND into one WHERE
    ''' clause. Each row carries UseChecked, the number of CustomerPromotion rows that tie the
    ''' customer to the promotion given by xPromType and xPromNo. Every string argument must be
    ''' non-Nothing, because Trim is called on each one.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForBillDiscount(ByRef dsData As DataSet, _
    ByVal xPromType As String, ByVal xPromNo As String, _
    ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
    ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, _
    ByVal xProvCode As String, ByVal xShopTypeCode As String, ByVal xPayType As String, _
    ByVal xDefaultChecked As Boolean) As Boolean
        ' xWhereText collects one "condition AND" fragment per active filter, and xSelectText
        ' holds the fixed SELECT head that the finished WHERE clause is appended to.
        Dim xWhereText As String = ""
        Dim xSelectText As String = ""

        Try
            ' cmdText is cleared first because an empty cmdText after the filter block is what
            ' sends the load to the delegate method below. Without this reset, text left over from
            ' an earlier call would be filled instead.
            cmdText = ""

            ' UseChecked is a correlated count, so a customer with no matching CustomerPromotion
            ' row gets 0 and a customer linked twice gets 2. Any non-zero value therefore means
            ' the customer is already tied to this promotion.
            xSelectText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C"

            ' A filter is active only when its trimmed text is neither blank nor exactly two
            ' single quotes. For example, xBranchCode "'B01','B02'" adds " BranchCode IN
            ' ('B01','B02') AND" to xWhereText.
            If xBranchCode.Trim <> "" And xBranchCode.Trim <> "''" Then
                xWhereText &= " BranchCode IN (" & xBranchCode & ") AND"
            End If
            If xRegionCode.Trim <> "" And xRegionCode.Trim <> "''" Then
                xWhereText &= " RegionCode IN (" & xRegionCode & ") AND"
            End If
            If xAreaCode.Trim <> "" And xAreaCode.Trim <> "''" Then
                xWhereText &= " AreaCode IN (" & xAreaCode & ") AND"
            End If
            If xProvCode.Trim <> "" And xProvCode.Trim <> "''" Then
                xWhereText &= " ProvCode IN (" & xProvCode & ") AND"
            End If
            If xShopTypeCode.Trim <> "" And xShopTypeCode.Trim <> "''" Then
                xWhereText &= " ShopTypeCode IN (" & xShopTypeCode & ") AND"
            End If
            If xPayType.Trim <> "" And xPayType.Trim <> "''" Then
                xWhereText &= " PayType IN (" & xPayType & ") AND"
            End If

            ' Keeps customers that have at least one CustomerAttribute row whose TableCode is in
            ' xFilter_AttrTable and whose DataCode is in xFilter_AttrData. Only the table list is
            ' tested, so the data list must also hold at least one value whenever the table list
            ' is active.
            If xFilter_AttrTable.Trim <> "" And xFilter_AttrTable.Trim <> "''" Then
                xWhereText &= " C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute" & _
                              " WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & ")) AND"
            End If
            ' An empty xWhereText means no filter was active, so cmdText stays empty and the
            ' delegate path runs.
            If xWhereText.Length > 0 Then
                ' Cuts the last three characters, which are the "AND" left by the final fragment.
                ' For example, " PayType IN ('C') AND" becomes " PayType IN ('C') ", and the
                ' trailing space does no harm in the SQL.
                xWhereText = xWhereText.Substring(0, xWhereText.Length - 3)

                ' With branch "'B01'" and pay type "'C'", the statement ends "FROM Customer C
                ' WHERE  BranchCode IN ('B01') AND PayType IN ('C')  ORDER BY CustNo".
                xSelectText &= " WHERE " & xWhereText
                xSelectText &= " ORDER BY CustNo"

                cmdText = xSelectText
            End If

            ' When no filter is active, Select_Customer_Attribute_ForBillDiscount loads the list
            ' instead. It still receives the two attribute arguments, which on this path are blank
            ' or "''".
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForBillDiscount(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                ' Fill_DataSet is reached only after cmdText holds the complete statement, and it
                ' loads the rows into dsData under the table name "Customer".
                Fill_DataSet(dsData, "Customer")
            End If

            ' True is returned after either path. The delegate's own Boolean result is not passed
            ' on, so only an exception raised inside this method yields False.
            Return True
        Catch ex As Exception
            ' Assigning to the function name sets the return value to False. The message box
            ' caption is the same text in all five methods here.
            Select_Customer_Attribute_All_Fixed_ForBillDiscount = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Returns the same columns as the method above but builds one complete SELECT per active
    ''' filter and joins them with INTERSECT, so a customer remains only if it passes every filter.
    ''' INTERSECT compares whole rows (CustNo, CustName and UseChecked) and removes duplicate rows.
    ''' ORDER BY CustNo is added only by the attribute-filter block, so without that filter the row
    ''' order is not fixed.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForBillDiscount_2016_01_20(ByRef dsData As DataSet, _
    ByVal xPromType As String, ByVal xPromNo As String, _
    ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
    ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, _
    ByVal xProvCode As String, ByVal xShopTypeCode As String, ByVal xPayType As String, _
    ByVal xDefaultChecked As Boolean) As Boolean
        Try
            ' Here cmdText is also the builder. Whether it is non-empty decides if INTERSECT must
            ' come before the next SELECT, and if it is still empty at the end, the delegate path
            ' runs.
            cmdText = ""

            If xBranchCode.Trim <> "" And xBranchCode.Trim <> "''" Then
                ' Branch is tested first and never needs INTERSECT, because its SELECT can only be
                ' the opening one.
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE BranchCode IN (" & xBranchCode & ")"
            End If
            If xRegionCode.Trim <> "" And xRegionCode.Trim <> "''" Then
                ' Each later filter adds INTERSECT only when an earlier SELECT already exists.
                ' With just region and pay type active, the text is "SELECT ... WHERE RegionCode
                ' IN (...) INTERSECT SELECT ... WHERE PayType IN (...)".
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE RegionCode IN (" & xRegionCode & ")"
            End If
            If xAreaCode.Trim <> "" And xAreaCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE AreaCode IN (" & xAreaCode & ")"
            End If
            If xProvCode.Trim <> "" And xProvCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE ProvCode IN (" & xProvCode & ")"
            End If
            If xShopTypeCode.Trim <> "" And xShopTypeCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE ShopTypeCode IN (" & xShopTypeCode & ")"
            End If
            If xPayType.Trim <> "" And xPayType.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE PayType IN (" & xPayType & ")"
            End If


            ' The attribute SELECT must stay last because its ORDER BY closes the whole INTERSECT
            ' chain and sorts the combined result. SQL Server does not accept ORDER BY inside an
            ' earlier operand of a set operation. As above, xFilter_AttrData has to be a non-empty
            ' list whenever this block runs.
            If xFilter_AttrTable.Trim <> "" And xFilter_AttrTable.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND DiscSeq =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute" & _
                          " WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & "))" & _
                          " ORDER BY CustNo"
            End If

            ' With no active filter, the load is handed to
            ' Select_Customer_Attribute_ForBillDiscount, just as in the method above.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForBillDiscount(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                Fill_DataSet(dsData, "Customer")
            End If

            Return True
        Catch ex As Exception
            Select_Customer_Attribute_All_Fixed_ForBillDiscount_2016_01_20 = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region


#Region " Price List "

    ''' <summary>
    ''' Price-list counterpart of the bill-discount method, with the same ANDed filters,
    ''' trailing-AND trim and delegate fallback. Here UseChecked counts CustomerPromotion rows whose
    ''' PriceListNo, rather than DiscSeq, equals xPromNo for the given xPromType.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForPriceList(ByRef dsData As DataSet, _
    ByVal xPromType As String, ByVal xPromNo As String, _
    ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
    ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, _
    ByVal xProvCode As String, ByVal xShopTypeCode As String, ByVal xPayType As String, _
    ByVal xDefaultChecked As Boolean) As Boolean
        Dim xWhereText As String = ""
        Dim xSelectText As String = ""

        Try
            cmdText = ""

            ' Assigned with = rather than &=. The resulting text is the same, since xSelectText
            ' starts empty.
            xSelectText = " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C"

            If xBranchCode.Trim <> "" And xBranchCode.Trim <> "''" Then
                xWhereText &= " BranchCode IN (" & xBranchCode & ") AND"
            End If
            If xRegionCode.Trim <> "" And xRegionCode.Trim <> "''" Then
                xWhereText &= " RegionCode IN (" & xRegionCode & ") AND"
            End If
            If xAreaCode.Trim <> "" And xAreaCode.Trim <> "''" Then
                xWhereText &= " AreaCode IN (" & xAreaCode & ") AND"
            End If
            If xProvCode.Trim <> "" And xProvCode.Trim <> "''" Then
                xWhereText &= " ProvCode IN (" & xProvCode & ") AND"
            End If
            If xShopTypeCode.Trim <> "" And xShopTypeCode.Trim <> "''" Then
                xWhereText &= " ShopTypeCode IN (" & xShopTypeCode & ") AND"
            End If
            If xPayType.Trim <> "" And xPayType.Trim <> "''" Then
                xWhereText &= " PayType IN (" & xPayType & ") AND"
            End If

            ' Each customer is listed once however many attribute rows match, because the subquery
            ' feeds IN and uses DISTINCT.
            If xFilter_AttrTable.Trim <> "" And xFilter_AttrTable.Trim <> "''" Then
                xWhereText &= " C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute" & _
                              " WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & ")) AND"
            End If
            ' Every fragment ends in " AND", so cutting three characters always leaves a complete
            ' condition list. For example, " ShopTypeCode IN ('S1') AND" becomes " ShopTypeCode IN
            ' ('S1') ".
            If xWhereText.Length > 0 Then
                xWhereText = xWhereText.Substring(0, xWhereText.Length - 3)

                xSelectText &= " WHERE " & xWhereText
                xSelectText &= " ORDER BY CustNo"

                cmdText = xSelectText
            End If

            ' With no active filter, Select_Customer_Attribute_ForPriceList loads the list,
            ' receiving the price-list number as xPromNo.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForPriceList(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                ' The filtered statement is loaded into dsData under the "Customer" table name,
                ' the same name the bill-discount method uses.
                Fill_DataSet(dsData, "Customer")
            End If

            Return True
        Catch ex As Exception
            Select_Customer_Attribute_All_Fixed_ForPriceList = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' INTERSECT form of the price-list query, with one SELECT per active filter. A row appears
    ''' only when it meets all of them, and UseChecked is matched on PriceListNo. Only the attribute
    ''' filter adds ORDER BY CustNo, so without it the row order is not fixed.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForPriceList_2016_01_20(ByRef dsData As DataSet, _
    ByVal xPromType As String, ByVal xPromNo As String, _
    ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
    ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, _
    ByVal xProvCode As String, ByVal xShopTypeCode As String, ByVal xPayType As String, _
    ByVal xDefaultChecked As Boolean) As Boolean
        Try
            cmdText = ""

            ' Branch opens the chain without INTERSECT. Each filter after it checks cmdText before
            ' adding the keyword, so the chain never starts with INTERSECT whichever filters are
            ' active.
            If xBranchCode.Trim <> "" And xBranchCode.Trim <> "''" Then
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE BranchCode IN (" & xBranchCode & ")"
            End If
            If xRegionCode.Trim <> "" And xRegionCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE RegionCode IN (" & xRegionCode & ")"
            End If
            If xAreaCode.Trim <> "" And xAreaCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE AreaCode IN (" & xAreaCode & ")"
            End If
            If xProvCode.Trim <> "" And xProvCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE ProvCode IN (" & xProvCode & ")"
            End If
            If xShopTypeCode.Trim <> "" And xShopTypeCode.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE ShopTypeCode IN (" & xShopTypeCode & ")"
            End If
            If xPayType.Trim <> "" And xPayType.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE PayType IN (" & xPayType & ")"
            End If


            ' Must remain the final SELECT, because the ORDER BY it appends applies to the whole
            ' INTERSECT result and would be rejected if any SELECT followed it.
            If xFilter_AttrTable.Trim <> "" And xFilter_AttrTable.Trim <> "''" Then
                If cmdText.Trim <> "" Then cmdText &= " INTERSECT"
                cmdText &= " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerPromotion WHERE DiscPrombyItem1 =" & CSQ(xPromType) & " AND PriceListNo =" & CSQ(xPromNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C WHERE C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute" & _
                          " WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & "))" & _
                          " ORDER BY CustNo"
            End If

            ' No active filter means cmdText is still empty, and
            ' Select_Customer_Attribute_ForPriceList does the load.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForPriceList(dsData, xPromType, xPromNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                Fill_DataSet(dsData, "Customer")
            End If

            Return True
        Catch ex As Exception
            ' Returns False after showing the error under the caption shared by every method here.
            Select_Customer_Attribute_All_Fixed_ForPriceList_2016_01_20 = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region


#Region " ComboSet "

    ''' <summary>
    ''' Combo-set variant. Filter handling, the trailing-AND trim and the fallback match the methods
    ''' above, while UseChecked counts CustomerComboSet rows for xCSetNo and each customer, with no
    ''' promotion type involved.
    ''' </summary>
    Friend Function Select_Customer_Attribute_All_Fixed_ForComboSet(ByRef dsData As DataSet, _
    ByVal xCSetNo As String, _
    ByVal xFilter_AttrTable As String, ByVal xFilter_AttrData As String, _
    ByVal xBranchCode As String, ByVal xRegionCode As String, ByVal xAreaCode As String, _
    ByVal xProvCode As String, ByVal xShopTypeCode As String, ByVal xPayType As String, _
    ByVal xDefaultChecked As Boolean) As Boolean
        Dim xWhereText As String = ""
        Dim xSelectText As String = ""

        Try
            cmdText = ""

            ' The count compares only CSetNo and CustNo. A customer already in this combo set
            ' reports at least 1, and any other customer reports 0.
            xSelectText = " SELECT C.CustNo,C.CustName " & _
                          ",(SELECT COUNT(CustNo) FROM CustomerComboSet WHERE CSetNo = " & CSQ(xCSetNo) & " AND CustNo = C.CustNo) AS UseChecked" & _
                          " FROM Customer C"

            If xBranchCode.Trim <> "" And xBranchCode.Trim <> "''" Then
                xWhereText &= " BranchCode IN (" & xBranchCode & ") AND"
            End If
            If xRegionCode.Trim <> "" And xRegionCode.Trim <> "''" Then
                xWhereText &= " RegionCode IN (" & xRegionCode & ") AND"
            End If
            If xAreaCode.Trim <> "" And xAreaCode.Trim <> "''" Then
                xWhereText &= " AreaCode IN (" & xAreaCode & ") AND"
            End If
            If xProvCode.Trim <> "" And xProvCode.Trim <> "''" Then
                xWhereText &= " ProvCode IN (" & xProvCode & ") AND"
            End If
            If xShopTypeCode.Trim <> "" And xShopTypeCode.Trim <> "''" Then
                xWhereText &= " ShopTypeCode IN (" & xShopTypeCode & ") AND"
            End If
            If xPayType.Trim <> "" And xPayType.Trim <> "''" Then
                xWhereText &= " PayType IN (" & xPayType & ") AND"
            End If

            ' Same attribute condition as in the other methods, so xFilter_AttrData must be a
            ' non-empty list whenever xFilter_AttrTable is active.
            If xFilter_AttrTable.Trim <> "" And xFilter_AttrTable.Trim <> "''" Then
                xWhereText &= " C.CustNo IN (SELECT DISTINCT CustNo FROM CustomerAttribute" & _
                              " WHERE TableCode IN (" & xFilter_AttrTable & ") AND DataCode IN (" & xFilter_AttrData & ")) AND"
            End If
            ' If no filter was active, cmdText stays empty here and the combo-set delegate runs
            ' below.
            If xWhereText.Length > 0 Then
                xWhereText = xWhereText.Substring(0, xWhereText.Length - 3)

                xSelectText &= " WHERE " & xWhereText
                xSelectText &= " ORDER BY CustNo"

                cmdText = xSelectText
            End If

            ' With no active filter, Select_Customer_Attribute_ForComboSet loads the list and
            ' receives only the combo-set number and the two attribute arguments.
            If cmdText.Trim = "" Then
                Select_Customer_Attribute_ForComboSet(dsData, xCSetNo, xFilter_AttrTable, xFilter_AttrData)
            Else
                Fill_DataSet(dsData, "Customer")
            End If

            Return True
        Catch ex As Exception
            ' Sets the return value to False and shows the exception message.
            Select_Customer_Attribute_All_Fixed_ForComboSet = False
            MessageBox.Show(ex.Message, "Select_Customer_Attribute_All_Fixed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

End Class
