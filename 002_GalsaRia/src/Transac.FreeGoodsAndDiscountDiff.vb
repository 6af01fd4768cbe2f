' Reads and adjusts sales transaction data: free-goods quantities and amounts, return quantities,
' gaps between header and detail discounts, how many customers an item reached, and whether orders
' and refunds are complete. Every method writes a SQL statement into the inherited cmdText field
' and then calls an inherited helper that takes no arguments, so the text must be set right before
' that call. Select_Transac_Diff finds documents whose header discounts disagree with their summed
' line discounts. The Get_Detail_Avg* readers and Update_Diff_Avg* writers let a caller measure
' that gap and add it to one detail line. Most readers swallow errors and return zero, while the
' lookups and writers show a message box.
Imports System.Data.SqlClient

Partial Public Class Transac
    Inherits Database

    ''' <summary>
    ''' Returns the IsIncrement value stored for a refund type code as an integer. On an error it
    ''' shows a message titled with the method name, and no return value is set.
    ''' </summary>
    Friend Function Get_ReturnType(ByVal _RTypeCode As String) As Integer
        Try
            cmdText = "select IsIncrement from refundtype WHERE RTypeCode = " & CSQ(_RTypeCode)
            Get_ReturnType = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ReturnType")
        End Try
    End Function

    Public Function Get_ReturnType_Description(ByVal _RTypeCode As String) As String
        ' The empty-string default is what the caller gets if the query throws before the
        ' assignment below.
        Get_ReturnType_Description = ""
        Try
            cmdText = "select RTypeDesc from refundtype WHERE RTypeCode = " & CSQ(_RTypeCode)
            Get_ReturnType_Description = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ReturnType_Description")
        End Try
    End Function

    ''' <summary>
    ''' Totals the quantity of one item on one return document. Only transaction type '4' with
    ''' status 'P' counts, and free lines (IsFree = 1) are left out, so only paid goods are counted.
    ''' Any error yields 0.
    ''' </summary>
    Friend Function Get_Return_Qty(ByVal xDocNo As String, ByVal xItemCode As String) As Integer
        Try
            cmdText = _
                " SELECT SUM(D.Qty)" & _
                " FROM Transac_Detail D" & _
                " INNER JOIN Transac_Header H ON D.DocNo = H.DocNo AND D.TransacType = H.TransacType" & _
                " WHERE H.TransacType = '4' AND H.DocStatus = 'P' AND D.IsFree = 0" & _
                " AND H.DocNo = " & CSQ(xDocNo) & _
                " AND D.ItemCode = " & CSQ(xItemCode)
            Get_Return_Qty = Execute_Scalar_Integer()
        Catch Ex As Exception
            ' Callers cannot tell a failed query from a document that has no returned quantity,
            ' because both give 0.
            Get_Return_Qty = 0
        End Try
    End Function

    ''' <summary>
    ''' Values the special free goods ('SP', IsFree = 1) given under one target code for one item.
    ''' It covers posted sales documents (type '3', 'P') of one salesman in an inclusive date range.
    ''' Each line is valued as Price times Qty divided by UnitFactor. For example, Price 120, Qty 24
    ''' and UnitFactor 12 give 240.
    ''' </summary>
    Friend Function Get_FreeSpecial_Amount(ByVal iTargetCode As String, ByVal iFromDate As String, ByVal iCurrentDate As String, ByVal iSalesNo As String, ByVal iItemCode As String) As Double

        Try
            ' The subquery picks the qualifying documents by header fields, while the outer filter
            ' works on detail fields. BETWEEN includes both end dates.
            cmdText = " SELECT SUM(Price * (Qty / UnitFactor)) FROM Transac_Detail WHERE FlagFree = 'SP' AND IsFree = 1 " & _
                            " AND FreeBy = " & CSQ(iTargetCode) & _
                            " AND ItemCode = " & CSQ(iItemCode) & _
                            " AND DocNo IN (SELECT DISTINCT DocNo FROM Transac_Header " & _
                            "WHERE TransacType = '3'" & _
                            " AND DocStatus = 'P'" & _
                            " AND DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iCurrentDate) & _
                            " AND SalesNo = " & CSQ(iSalesNo) & ")"
            Get_FreeSpecial_Amount = Execute_Scalar_Double()
        Catch ex As Exception
            Get_FreeSpecial_Amount = 0
        End Try

    End Function

    ''' <summary>
    ''' Uses the same filters as Get_FreeSpecial_Amount but sums the raw Qty without dividing by
    ''' UnitFactor, so the result is in the line's own quantity unit.
    ''' </summary>
    Friend Function Get_FreeSpecial_Qty(ByVal iTargetCode As String, ByVal iFromDate As String, ByVal iCurrentDate As String, ByVal iSalesNo As String, ByVal iItemCode As String) As Integer

        Try
            cmdText = " SELECT SUM(Qty) FROM Transac_Detail WHERE FlagFree = 'SP' AND IsFree = 1 " & _
                            " AND FreeBy = " & CSQ(iTargetCode) & _
                            " AND ItemCode = " & CSQ(iItemCode) & _
                            " AND DocNo IN (SELECT DISTINCT DocNo FROM Transac_Header " & _
                            "WHERE TransacType = '3'" & _
                            " AND DocStatus = 'P'" & _
                            " AND DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iCurrentDate) & _
                            " AND SalesNo = " & CSQ(iSalesNo) & ")"
            Get_FreeSpecial_Qty = Execute_Scalar_Integer()
        Catch ex As Exception
            Get_FreeSpecial_Qty = 0
        End Try

    End Function
    ''' <summary>
    ''' Counts the free quantity given under one promotion, identified by type plus number. It
    ''' covers posted sales documents whose EndDaily flag is still 0. Errors return intQty, which
    ''' stays 0.
    ''' </summary>
    Friend Function Get_Free_ActualQty(ByVal iPromType As String, ByVal iPromNo As String) As Integer
        Dim intQty As Integer = 0
        Try
            ' With an INNER JOIN, filters placed in the ON clause act the same as WHERE filters,
            ' so only matching header and detail pairs are summed.
            cmdText = " SELECT SUM(D.Qty)" & _
                " FROM Transac_Detail D" & _
                " INNER JOIN Transac_Header H ON D.DocNo = H.DocNo AND D.TransacType = H.TransacType" & _
                " AND H.TransacType = '3' AND H.DocStatus = 'P' AND H.EndDaily = 0" & _
                " AND D.IsFree = 1" & _
                " AND D.FreeByPromType = " & CSQ(iPromType) & _
                " AND D.FreeByPromNo = " & CSQ(iPromNo)
            Get_Free_ActualQty = Execute_Scalar_Integer()
        Catch ex As Exception
            Get_Free_ActualQty = intQty
        End Try
    End Function
    ''' <summary>
    ''' The amount counterpart of Get_Free_ActualQty: each free line is valued as Price times Qty
    ''' divided by UnitFactor, over the same promotion and EndDaily = 0 filters.
    ''' </summary>
    Friend Function Get_Free_ActualAmt(ByVal iPromType As String, ByVal iPromNo As String) As Double
        Dim intAmt As Double = 0D
        Try
            cmdText = " SELECT SUM(D.Price * (D.Qty / D.UnitFactor))" & _
                " FROM Transac_Detail D" & _
                " INNER JOIN Transac_Header H ON D.DocNo = H.DocNo AND D.TransacType = H.TransacType" & _
                " AND H.TransacType = '3' AND H.DocStatus = 'P' AND H.EndDaily = 0" & _
                " AND D.IsFree = 1" & _
                " AND D.FreeByPromType = " & CSQ(iPromType) & _
                " AND D.FreeByPromNo = " & CSQ(iPromNo)
            Get_Free_ActualAmt = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Free_ActualAmt = intAmt
        End Try
    End Function
    ''' <summary>
    ''' Fills dsData with posted sales documents from xFromDocDate onward where any of five header
    ''' discount totals differs from the sum of the matching per-line averaged column. It returns
    ''' the same DataSet the caller passed in. Rows come ordered by salesman, then document.
    ''' </summary>
    Friend Function Select_Transac_Diff(ByRef dsData As DataSet, ByVal xFromDocDate As String) As DataSet
        Try
            ' The inner query computes the five detail sums per document so that the outer WHERE
            ' can compare them by alias. These subqueries match on DocNo only and include free
            ' lines. The Get_Detail_Avg* readers differ on this: they drop free lines and lines
            ' without an Item row.
            cmdText = " SELECT * FROM ( SELECT H.DocNo,H.SalesNo,H.TotalAfterDisc" & _
                        " ,H.CustDisc,H.ShopTypeDisc,H.DiscPerAmt,H.DiscBaht,H.TotalCoupon" & _
                        " ,(SELECT SUM(AvgCustDisc) FROM Transac_Detail WHERE DocNo = H.DocNo) AS Detail_CustDisc" & _
                        " ,(SELECT SUM(AvgShopTypeDisc) FROM Transac_Detail WHERE DocNo = H.DocNo) AS Detail_ShopTypeDisc" & _
                        " ,(SELECT SUM(AvgDiscPer) FROM Transac_Detail WHERE DocNo = H.DocNo) AS Detail_DiscPerAmt" & _
                        " ,(SELECT SUM(AvgDiscBaht) FROM Transac_Detail WHERE DocNo = H.DocNo) AS Detail_DiscBaht" & _
                        " ,(SELECT SUM(AvgDiscCoupon) FROM Transac_Detail WHERE DocNo = H.DocNo) AS Detail_DiscCoupon" & _
                        " FROM Transac_Header H" & _
                        " WHERE H.TransacType = '3'" & _
                        " AND H.DocStatus = 'P'" & _
                        " AND H.DocDate >= " & CSQ(xFromDocDate) & _
                        " ) H WHERE (H.CustDisc <> Detail_CustDisc" & _
                        " OR H.ShopTypeDisc <> Detail_ShopTypeDisc" & _
                        " OR H.DiscPerAmt <> Detail_DiscPerAmt" & _
                        " OR H.DiscBaht <> Detail_DiscBaht" & _
                        " OR H.TotalCoupon <> Detail_DiscCoupon)" & _
                        " ORDER BY H.SalesNo,H.DocNo"
            ' The rows are loaded under the table name "Transac_Header", and callers must read
            ' that table name from dsData.
            Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Transac_Diff", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Sums AvgCustDisc over a document's non-free lines. The inner join to Item also drops any
    ''' line whose ItemCode has no Item row. Errors return 0.
    ''' </summary>
    Friend Function Get_Detail_AvgCustDisc(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgCustDisc) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgCustDisc = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgCustDisc = 0D
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Get_Detail_AvgCustDisc, applied to the AvgShopTypeDisc column.
    ''' </summary>
    Friend Function Get_Detail_AvgShopTypeDisc(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgShopTypeDisc) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgShopTypeDisc = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgShopTypeDisc = 0D
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Get_Detail_AvgCustDisc, applied to the AvgDiscPer column.
    ''' </summary>
    Friend Function Get_Detail_AvgDiscPer(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgDiscPer) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgDiscPer = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgDiscPer = 0D
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Get_Detail_AvgCustDisc, applied to the AvgDiscBaht column.
    ''' </summary>
    Friend Function Get_Detail_AvgDiscBaht(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgDiscBaht) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgDiscBaht = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgDiscBaht = 0D
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Get_Detail_AvgCustDisc, applied to the AvgDiscCoupon column.
    ''' </summary>
    Friend Function Get_Detail_AvgDiscCoupon(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgDiscCoupon) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgDiscCoupon = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgDiscCoupon = 0D
        End Try
    End Function

    ''' <summary>
    ''' Same shape as Get_Detail_AvgCustDisc, applied to the AvgDiscProm column. Select_Transac_Diff
    ''' does not compare this column.
    ''' </summary>
    Friend Function Get_Detail_AvgDiscProm(ByVal xDocNo As String) As Double
        Try
            cmdText =
                " SELECT SUM(D.AvgDiscProm) as sumAvgDisc FROM Transac_Detail D" & _
                " INNER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                " WHERE D.DocNo = " & CSQ(xDocNo) & _
                " AND D.IsFree = 0"
            Get_Detail_AvgDiscProm = Execute_Scalar_Double()
        Catch ex As Exception
            Get_Detail_AvgDiscProm = 0D
        End Try
    End Function

    ''' <summary>
    ''' Adds xAvgDiff to AvgCustDisc on exactly one detail line: the non-free line with the smallest
    ''' AvgCustDisc in the document. For example, a header CustDisc of 100 and a detail sum of 99.97
    ''' call for a difference of 0.03 on that line. A negative difference subtracts. The method
    ''' returns True only if a row changed.
    ''' </summary>
    Friend Function Update_Diff_AvgCustDisc(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            ' The outer match trims trailing spaces from the stored DocNo, but the subquery
            ' compares DocNo as stored. last_modified is assigned its own value, so it is written
            ' back unchanged.
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgCustDisc = AvgCustDisc + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgCustDisc )"
            ' A document with no non-free lines makes the subquery yield NULL. Seq = NULL then
            ' matches nothing, so recordAffect is 0 and the method returns False.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgCustDisc = False
            MessageBox.Show(ex.Message, "Update_Diff_CustDisc", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Same as Update_Diff_AvgCustDisc, but it targets AvgShopTypeDisc and chooses the line with
    ''' the smallest AvgShopTypeDisc.
    ''' </summary>
    Friend Function Update_Diff_AvgShopTypeDisc(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgShopTypeDisc = AvgShopTypeDisc + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgShopTypeDisc )"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgShopTypeDisc = False
            MessageBox.Show(ex.Message, "Update_Diff_AvgShopTypeDisc", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Same as Update_Diff_AvgCustDisc, but it targets AvgDiscPer and chooses the line with the
    ''' smallest AvgDiscPer.
    ''' </summary>
    Friend Function Update_Diff_AvgDiscPer(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgDiscPer = AvgDiscPer + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgDiscPer )"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgDiscPer = False
            MessageBox.Show(ex.Message, "Update_Diff_AvgDiscPer", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Same as Update_Diff_AvgCustDisc, but it targets AvgDiscBaht and chooses the line with the
    ''' smallest AvgDiscBaht.
    ''' </summary>
    Friend Function Update_Diff_AvgDiscBaht(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgDiscBaht = AvgDiscBaht + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgDiscBaht )"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgDiscBaht = False
            MessageBox.Show(ex.Message, "Update_Diff_AvgDiscBaht", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Same as Update_Diff_AvgCustDisc, but it targets AvgDiscCoupon and chooses the line with the
    ''' smallest AvgDiscCoupon.
    ''' </summary>
    Friend Function Update_Diff_AvgDiscCoupon(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgDiscCoupon = AvgDiscCoupon + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgDiscCoupon )"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgDiscCoupon = False
            MessageBox.Show(ex.Message, "Update_Diff_AvgDiscCoupon", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Same as Update_Diff_AvgCustDisc, but it targets AvgDiscProm and chooses the line with the
    ''' smallest AvgDiscProm.
    ''' </summary>
    Friend Function Update_Diff_AvgDiscProm(ByVal xDocNo As String, ByVal xAvgDiff As Double) As Boolean
        Try
            cmdText = " UPDATE Transac_Detail" & _
                        " SET AvgDiscProm = AvgDiscProm + " & xAvgDiff & _
                        " ,last_modified = last_modified" & _
                        " WHERE RTRIM(DocNo) = " & CSQ(xDocNo.Trim()) & _
                        " AND Seq = " & _
                        " ( SELECT TOP 1 Seq FROM Transac_Detail WHERE DocNo = " & CSQ(xDocNo.Trim()) & " AND IsFree = 0 ORDER BY AvgDiscProm )"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Update_Diff_AvgDiscProm = False
            MessageBox.Show(ex.Message, "Update_Diff_AvgDiscProm", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function

    ''' <summary>
    ''' Counts distinct customers in one branch who bought an item on sales documents in an
    ''' inclusive date range. Any status other than 'C' counts here, unlike the 'P'-only filters
    ''' elsewhere. Errors return 0.
    ''' </summary>
    Friend Function Get_Distribution_Branch_Item(ByVal xBranchCode As String, ByVal xItemCode As String, _
                                                 ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_Distribution_Branch_Item = 0
        Try
            ' ItemCode is fixed by the filter, so distinct ItemCode + CustNo strings amount to
            ' distinct customers. For example, item "A1" with customers "C07" and "C08" gives
            ' "A1C07" and "A1C08", a count of 2.
            cmdText = _
                " SELECT COUNT(DISTINCT d.ItemCode + h.CustNo)" & _
                " FROM Transac_Detail d" & _
                " INNER JOIN Transac_Header h ON d.DocNo=h.DocNo AND d.TransacType=h.TransacType" & _
                " WHERE h.TransacType = '3'" & _
                " AND h.DocStatus <> 'C'" & _
                " AND h.BranchCode = " & CSQ(xBranchCode) & _
                " AND h.DocDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND d.ItemCode = " & CSQ(xItemCode)
            Get_Distribution_Branch_Item = Execute_Scalar_Integer
        Catch ex As Exception
            Get_Distribution_Branch_Item = 0
        End Try
    End Function

    ''' <summary>
    ''' Same count as Get_Distribution_Branch_Item, but restricted to one salesman's documents
    ''' instead of one branch.
    ''' </summary>
    Friend Function Get_Distribution_Item(ByVal xSalesNo As String, ByVal xItemCode As String, _
                                          ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_Distribution_Item = 0
        Try
            cmdText = _
                " SELECT COUNT(DISTINCT d.ItemCode + h.CustNo)" & _
                " FROM Transac_Detail d" & _
                " INNER JOIN Transac_Header h ON d.DocNo=h.DocNo AND d.TransacType=h.TransacType" & _
                " WHERE h.TransacType = '3'" & _
                " AND h.DocStatus <> 'C'" & _
                " AND h.SalesNo = " & CSQ(xSalesNo) & _
                " AND h.DocDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND d.ItemCode = " & CSQ(xItemCode)
            Get_Distribution_Item = Execute_Scalar_Integer
        Catch ex As Exception
            Get_Distribution_Item = 0
        End Try
    End Function

    ''' <summary>
    ''' Counts item reach in a branch from two sources: sales documents, and customer stock counts
    ''' taken by salesmen of that branch, who are found through the Sales table. DocDate and
    ''' CountDate are part of the distinct key, so one customer seen on two dates counts twice.
    ''' </summary>
    Friend Function Get_Distribution_Branch_Item_All(ByVal xBranchCode As String, ByVal xItemCode As String, _
                                                     ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_Distribution_Branch_Item_All = 0
        Try
            ' UNION yields up to two rows, one count per source; if both counts are equal, only
            ' one row remains. ORDER BY CountDist DESC puts the larger count first, and the scalar
            ' helper reads that first row.
            cmdText = _
                " ( SELECT COUNT(DISTINCT d.ItemCode + h.CustNo + h.DocDate) AS CountDist" & _
                " FROM Transac_Detail d" & _
                " INNER JOIN Transac_Header h ON d.DocNo=h.DocNo AND d.TransacType=h.TransacType" & _
                " WHERE h.TransacType = '3'" & _
                " AND h.DocStatus <> 'C'" & _
                " AND h.BranchCode = " & CSQ(xBranchCode) & _
                " AND h.DocDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND d.ItemCode = " & CSQ(xItemCode) & _
                " ) UNION ( SELECT COUNT(DISTINCT d.ItemCode + h.CustNo + h.CountDate) AS CountDist" & _
                " FROM CustStockDetail d" & _
                " INNER JOIN CustStockHeader h ON d.CountNo=h.CountNo" & _
                " INNER JOIN Item i ON d.ItemCode=i.ItemCode" & _
                " WHERE h.SalesNo IN (SELECT SalesNo FROM Sales WHERE BranchCode = " & CSQ(xBranchCode) & ")" & _
                " AND h.CountDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND i.ItemCode = " & CSQ(xItemCode) & _
                " ) ORDER BY CountDist DESC"
            Get_Distribution_Branch_Item_All = Execute_Scalar_Integer
        Catch ex As Exception
            Get_Distribution_Branch_Item_All = 0
        End Try
    End Function

    ''' <summary>
    ''' Counts item reach for one salesman by the larger of its sales-document count and its
    ''' stock-count count. Unlike the branch version, the key here leaves out the date, so each
    ''' customer counts once per source.
    ''' </summary>
    Friend Function Get_Distribution_Item_All(ByVal xSalesNo As String, ByVal xItemCode As String, _
                                          ByVal xFromDate As String, ByVal xToDate As String) As Integer
        Get_Distribution_Item_All = 0
        Try
            cmdText = _
                " ( SELECT COUNT(DISTINCT d.ItemCode + h.CustNo) AS CountDist" & _
                " FROM Transac_Detail d" & _
                " INNER JOIN Transac_Header h ON d.DocNo=h.DocNo AND d.TransacType=h.TransacType" & _
                " WHERE h.TransacType = '3'" & _
                " AND h.DocStatus <> 'C'" & _
                " AND h.SalesNo = " & CSQ(xSalesNo) & _
                " AND h.DocDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND d.ItemCode = " & CSQ(xItemCode) & _
                " ) UNION ( SELECT COUNT(DISTINCT d.ItemCode + h.CustNo) AS CountDist" & _
                " FROM CustStockDetail d" & _
                " INNER JOIN CustStockHeader h ON d.CountNo=h.CountNo" & _
                " INNER JOIN Item i ON d.ItemCode=i.ItemCode" & _
                " WHERE h.SalesNo = " & CSQ(xSalesNo) & _
                " AND h.CountDate BETWEEN " & CSQ(xFromDate) & _
                " AND " & CSQ(xToDate) & _
                " AND i.ItemCode = " & CSQ(xItemCode) & _
                " ) ORDER BY CountDist DESC"
            Get_Distribution_Item_All = Execute_Scalar_Integer
        Catch ex As Exception
            Get_Distribution_Item_All = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns True when every line of the refund has ReturnedQty equal to RefundQty, with a
    ''' missing ReturnedQty treated as 0. A refund number with no lines also gives a count of 0 and
    ''' returns True.
    ''' </summary>
    Public Function Get_CN_ReturnedCompletely(ByVal iRefundNo As String) As Boolean
        Try
            cmdText = "SELECT COUNT(*) FROM RefundDetail WHERE RefundQty <> ISNULL(ReturnedQty,0) AND RefundNo =" & CSQ(iRefundNo)
            Dim result As Integer = Execute_Scalar_Integer()
            If result = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OB_DeliveredCompletely")
        End Try
    End Function
    ''' <summary>
    ''' Returns True when no line of the order has OrderQty above its transferred quantity (NULL
    ''' counts as 0). Lines transferred beyond the ordered amount still count as complete. An order
    ''' with no lines returns True.
    ''' </summary>
    Public Function Get_OB_DeliveredCompletely(ByVal iOrderNo As String) As Boolean
        Try
            cmdText = "SELECT COUNT(*) FROM OrderDetail WHERE OrderQty > ISNULL(TransferQty,0) AND OrderNo =" & CSQ(iOrderNo)
            Dim result As Integer = Execute_Scalar_Integer()
            If result = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OB_DeliveredCompletely")
        End Try
    End Function
    ''' <summary>
    ''' Returns True as soon as any line of the order has a transferred quantity above zero. A
    ''' partly delivered order therefore returns True here, while Get_OB_DeliveredCompletely returns
    ''' False for it.
    ''' </summary>
    Public Function Has_OB_Delivered(ByVal iOrderNo As String) As Boolean
        Try
            cmdText = "SELECT COUNT(*) FROM OrderDetail WHERE ISNULL(TransferQty,0) > 0  AND OrderNo =" & CSQ(iOrderNo)
            Dim result As Integer = Execute_Scalar_Integer()
            If result = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Has_OB_Delivered")
        End Try
    End Function

End Class
