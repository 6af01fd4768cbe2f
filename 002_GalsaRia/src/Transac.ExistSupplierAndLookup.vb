Option Compare Text
Partial Public Class Transac
    Inherits Database

    'Check existing document in the database.
    Friend Function Exist_Document_IR(ByVal iDocType As String, ByVal iIRNo As String) As Boolean
        ' Checks whether a Transac_Header row already carries the given RefNo for the document
        ' type. It returns True when the count is one or more, and False otherwise.
        Dim ds As New DataSet
        Try
            cmdText = " SELECT Count(DocNo) FROM Transac_Header WHERE RefNo =" & CSQ(iIRNo)
            ' The incoming type code is mapped before it is used as a filter. "11" is stored as
            ' TransacType "A" and "12" as "B", and any other code is compared as it stands. For
            ' example, iDocType "11" adds TransacType = 'A'.
            Select Case iDocType
                Case "11" : cmdText += " AND TransacType = " & CSQ("A")
                Case "12" : cmdText += " AND TransacType = " & CSQ("B")
                Case Else : cmdText += " AND TransacType = " & CSQ(iDocType)
            End Select
            ' The count is stored in the shared recordAffect field, so the field holds this count
            ' until the next call on the object writes to it.
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header data!" & vbCrLf & ex.Message, "Exist_Document_IR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A failed query shows a dialog and returns False, so the caller gets the same answer
            ' as for a missing document.
            Return False
        End Try
    End Function
    'Check existing document in the database.
    Friend Function Exist_Document(ByVal iDocNo As String, ByVal iDocType As String) As Boolean
        Dim ds As New DataSet
        Try
            ' Same lookup as the RefNo check, but keyed by DocNo, with the same "11"/"12" mapping
            ' of the type code.
            cmdText = " SELECT Count(DocNo) FROM Transac_Header WHERE DocNo = " & CSQ(iDocNo)
            Select Case iDocType
                Case "11" : cmdText += " AND TransacType = " & CSQ("A")
                Case "12" : cmdText += " AND TransacType = " & CSQ("B")
                Case Else : cmdText += " AND TransacType = " & CSQ(iDocType)
            End Select
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header data!" & vbCrLf & ex.Message, "Exist_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    'Check existing document in the database.
    Friend Function Exist_Detail_DocNo_Import(iDocType As String, iDocNo As String) As Boolean
        Try
            ' Looks in Transac_Detail for any line whose InvNumber equals iDocNo. The type is
            ' compared directly, without the "11"/"12" mapping. The argument order is type first,
            ' then number, which is the reverse of Exist_Document.
            cmdText = " SELECT COUNT(InvNumber) FROM Transac_Detail WHERE TransacType = " & CSQ(iDocType) _
                & " AND InvNumber = " & CSQ(iDocNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Like AddTransacDetail_Import, a failure shows no dialog. It leaves the message in
            ' _ERR and returns False, so import callers must read _ERR to tell an error from "not
            ' found".
            _ERR = ex.Message
            Return False
        End Try
    End Function
    'Check existing document in the database.
    Friend Function Exist_Document_OneTime(ByVal xSalesNo As String, ByVal xDocNo As String, ByVal xDocType As String) As Boolean
        Dim ds As New DataSet
        Try
            ' Narrows the header check to one salesperson's document. Both SalesNo and DocNo must
            ' match, and the type code is mapped as in Exist_Document.
            cmdText = " SELECT Count(DocNo) FROM Transac_Header WHERE SalesNo = " & CSQ(xSalesNo) & " AND DocNo = " & CSQ(xDocNo)
            Select Case xDocType
                Case "11" : cmdText += " AND TransacType = " & CSQ("A")
                Case "12" : cmdText += " AND TransacType = " & CSQ("B")
                Case Else : cmdText += " AND TransacType = " & CSQ(xDocType)
            End Select
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header data!" & vbCrLf & ex.Message, "Exist_Document_OneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    'Check existing document in the database.
    Friend Function Exist_Order_Document_OneTime(ByVal xSalesNo As String, ByVal xDocNo As String) As Boolean
        Dim ds As New DataSet
        Try
            ' Checks OrderHeader rather than Transac_Header. OrderNo and SalesNo are matched
            ' together, and no type code is involved.
            cmdText = " SELECT Count(OrderNo) FROM OrderHeader WHERE SalesNo = " & CSQ(xSalesNo) & " AND OrderNo = " & CSQ(xDocNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read OrderHeader data!" & vbCrLf & ex.Message, "Exist_Order_Document_OneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    Friend Function Update_EndDaily() As Boolean
        Try
            ' A single statement flags every header with TransacType '3', DocStatus 'P' and
            ' EndDaily 0 as EndDaily 1, across all documents at once. Assigning last_modified to
            ' itself leaves that column's value unchanged. Headers already at 1 are skipped, so a
            ' second run affects no rows and returns False.
            cmdText = " UPDATE Transac_Header SET EndDaily = 1 ,last_modified = last_modified WHERE EndDaily = 0 " &
                      "AND TransacType ='3' AND DocStatus ='P'"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_EndDaily = True
                ' The log entry is written only when at least one header changed, so an empty run
                ' leaves no trace in the log.
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 1)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' On an exception the function result is set to False before the dialog. Control then
            ' reaches End Function, so False is what the caller gets.
            Update_EndDaily = False
            MessageBox.Show(ex.Message, "Approved_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Query Transac_Header for selection.
    ''' </summary>
    Friend Function Select_Header_Supplier(ByRef dsData As DataSet, iDocNo As String,
                                  ByVal iDocType As String) As DataSet
        Try
            ' Adds the single header matching DocNo and TransacType to the caller's DataSet under
            ' the table name "TransacHeader". The same DataSet is returned, so the ByRef argument
            ' and the return value refer to one object.
            cmdText = " SELECT DocNo, TransacType, DocDate, DocTime, ShipDate"
            cmdText += ", SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate"
            cmdText += ", TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht"
            cmdText += ", TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note"
            cmdText += ", OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt"
            cmdText += ", Latitude, Longtitude, SatelliteTime, ShipAddr, OrderType"
            cmdText += ", TotalCoupon"
            cmdText += ", FromVanNo"
            cmdText += " FROM Transac_Header"
            cmdText += " WHERE DocNo = " & CSQ(iDocNo)
            cmdText += " AND TransacType = " & CSQ(iDocType)
            cmdText += " ORDER BY DocNo"
            Call Fill_DataSet(dsData, "TransacHeader")
        Catch ex As Exception
            ' Errors show a dialog but the DataSet is still returned. The return value alone does
            ' not show that the query failed.
            MessageBox.Show(ex.Message, "Select_Header_Supplier", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Query Transac_Detail for selection.
    ''' </summary>
    Friend Function Select_Detail_Supplier(ByRef dsData As DataSet, iDocNo As String,
                                  ByVal iDocType As String) As DataSet
        Try
            ' Reads every line of one document in Seq order, with the item description and unit
            ' name added.
            cmdText = " SELECT td.DocNo, td.TransacType, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree"
            cmdText += ", td.PackSize, td.Qty, td.UnitCode, td.UnitFactor, u.UnitName, td.RefQty"
            cmdText += ", td.RefUnitCode, td.RefUnitFactor, td.Cost, td.Price, td.Amount"
            cmdText += ", td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3"
            cmdText += ", td.ItemDiscPerAmt, td.ItemDiscBaht"
            cmdText += ", td.GroupDiscLevel1, td.GroupDiscLevel2, td.GroupDiscLevel3, td.GroupDiscPerAmt, td.GroupDiscBaht, td.AvgGroupDisc, td.AvgCustDisc, td.AvgShopTypeDisc, td.AvgDiscPer, td.AvgDiscBaht"
            cmdText += ", td.NetAmount, td.VatAmount, td.FreeBy, td.RTypeCode, td.InvNumber, td.InvDate"
            cmdText += ", td.FlagFree, td.FreeByPromType, td.FreeByPromNo, td.FreeByPromCode"
            cmdText += ", td.GLAccount, td.Selected, td.TranNote, td.WhsCode, td.KeyInQty"
            cmdText += ", td.SuggestQty, td.RequisVolume, td.CurrentStock, td.CurrentStockVolume, td.TotalVolume"
            cmdText += ", td.RequisWeight, td.CurrentStockWeight, td.TotalWeight"
            ' Both joins are INNER. A line whose ItemCode has no Item row, or whose UnitCode has
            ' no Unit row, is left out of the result.
            cmdText += " FROM Transac_Detail td INNER JOIN Item i ON td.ItemCode = i.ItemCode INNER JOIN Unit u ON td.UnitCode = u.UnitCode"
            cmdText += " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText += " AND td.TransacType = " & CSQ(iDocType)
            cmdText += " ORDER BY td.Seq"
            Call Fill_DataSet(dsData, "TransacDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Supplier", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Select_Detail_Check_Stock(ByRef dsData As DataSet, iDocNo As String, iTransacType As String) As DataSet
        Try
            ' Sums Qty per item of one document, together with the header's FromVanNo and VanNo.
            ' SuggestQty is returned under the name OB_Seq.
            cmdText = " SELECT td.DocNo, td.TransacType, th.FromVanNo, th.VanNo, td.ItemCode, SUM(td.Qty) AS Qty,td.SuggestQty AS OB_Seq,td.RefQty"
            cmdText += " FROM Transac_Detail td INNER JOIN Transac_Header th ON td.DocNo = th.DocNo AND td.TransacType = th.TransacType"
            cmdText += " INNER JOIN Item ON td.ItemCode = Item.ItemCode"
            cmdText += " INNER JOIN Unit ON td.UnitCode = Unit.UnitCode"
            cmdText += " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText += " AND td.TransacType = " & CSQ(iTransacType)
            ' SuggestQty and RefQty are part of the grouping. Two lines of one item with Qty 3 and
            ' 2 become a single row with Qty 5 only if their SuggestQty and RefQty are equal;
            ' otherwise they stay as two rows.
            cmdText += " GROUP BY td.DocNo, td.TransacType, th.FromVanNo, th.VanNo, td.ItemCode, td.SuggestQty, td.RefQty ORDER BY td.DocNo, td.TransacType, th.FromVanNo, th.VanNo, td.ItemCode"
            Call Fill_DataSet(dsData, "TransacDetail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Detail_Check_Stock", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Query Transac_Header for selection.
    ''' </summary>
    Friend Function Select_Header_Lookup(ByRef dsData As DataSet) As DataSet
        Try
            ' CONVERT style 103 turns DocDate into day/month/year text, so the 5th of March shows
            ' as 05/03/ followed by the year. Sorting still uses the raw DocDate, not this display
            ' text.
            cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay ,DocNo,VanNo,BranchCode,FromVanNo FROM Transac_Header " &
        "WHERE DocStatus = 'N' AND TransacType ='1'"
            ' The sales filter is added only when the branch filter call returns True. Both calls
            ' receive cmdText before ORDER BY is appended, because any condition they add must
            ' come before the ORDER BY clause.
            If Filter_Security_Branch(cmdText, False, "") = True Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText += " ORDER BY DocDate, DocNo"
            Call Fill_DataSet(dsData, "TransacHeader")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Header_Lookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Query Transac_Header for selection.
    ''' </summary>
    Friend Function Select_Header_Lookup(ByRef dsData As DataSet, ByVal iTransacType As String) As DataSet
        Try
            ' Same lookup as the overload above, but for any given TransacType. It also keeps only
            ' headers whose UpdateStk is 0.
            cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay ,DocNo,VanNo,BranchCode,FromVanNo FROM Transac_Header " &
        "WHERE DocStatus = 'N' AND TransacType = " & CSQ(iTransacType) & " AND UpdateStk = 0"
            If Filter_Security_Branch(cmdText, False, "") = True Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText += " ORDER BY DocDate, DocNo"
            Call Fill_DataSet(dsData, "TransacHeader")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Header_Lookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    'Query Distinct RTypeCode in the Transac_Detail table.
    Friend Function Get_Detail_ReturnType(iDocNo As String, iTransacType As String) As String
        Try
            ' Collects the return-type codes used on a document's lines. An exception returns an
            ' empty string with no dialog.
            cmdText = " SELECT DISTINCT RTypeCode FROM Transac_Detail"
            cmdText += " WHERE DocNo = " & CSQ(iDocNo)
            cmdText += " AND TransacType = " & CSQ(iTransacType)
            Return Me.Execute_Scalar_String
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Friend Function Get_Coverage(iVanNo As String, iFromYM As String, iToYM As String) As Long
        Try
            ' Sums Qty over the detail lines of every document for the van whose DocDate starts
            ' with a year-month text between iFromYM and iToYM. Both ends are included.
            cmdText = " SELECT SUM(Qty) FROM Transac_Detail"
            cmdText += " WHERE DocNo IN ("
            ' LEFT(DocDate,7) is compared as text. iFromYM and iToYM must therefore use the same
            ' leading seven characters as the stored DocDate, or the range matches nothing.
            cmdText += "SELECT DISTINCT DocNo FROM Transac_Header WHERE VanNo = " & CSQ(iVanNo) & " AND LEFT(DocDate,7) BETWEEN " & CSQ(iFromYM) & " AND " & CSQ(iToYM)
            cmdText += ")"
            Return Me.Execute_Scalar_Long
        Catch ex As Exception
            ' After the dialog the result is 0, which a caller cannot tell apart from a period
            ' with no quantity.
            Get_Coverage = 0
            MessageBox.Show(ex.Message, "Get_Coverage", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Friend Function Get_Coverage(iVanNo As String, iItemCode As String, iFromYM As String, iToYM As String) As Long
        Try
            ' Same total as the overload above, limited to one ItemCode.
            cmdText = " SELECT SUM(Qty) FROM Transac_Detail"
            cmdText += " WHERE DocNo IN ("
            cmdText += "SELECT DISTINCT DocNo FROM Transac_Header WHERE VanNo = " & CSQ(iVanNo) & " AND LEFT(DocDate,7) BETWEEN " & CSQ(iFromYM) & " AND " & CSQ(iToYM)
            cmdText += ") AND ItemCode = " & CSQ(iItemCode)
            Return Me.Execute_Scalar_Long
        Catch ex As Exception
            Get_Coverage = 0
            MessageBox.Show(ex.Message, "Get_Coverage", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function GetRefundNo_New(iFromDate As String, iToDate As String, iSalesNo As String, Optional iCustomerPayType As String = "'CA','CQ','CR'" _
                                    , Optional iBusinessType As String = "'VS','OB'", Optional iDocStatus As String = "") As DataTable
        Try
            ' Lists the DocNo of TransacType '4' headers in the date range whose customer passes
            ' the pay-type, business-type and status filters. The result is a DataTable named
            ' "RefundHeader".
            cmdText = "SELECT DocNo FROM Transac_Header H INNER JOIN Customer C ON H.CustNo = C.CustNo"
            cmdText &= " WHERE (DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            ' iSalesNo and the three optional lists are placed into the SQL exactly as given. They
            ' must therefore already be quoted and comma-separated, in the form of the defaults
            ' such as 'CA','CQ','CR'.
            cmdText &= " AND SalesNo  IN  (" & iSalesNo & ")"
            cmdText &= " AND TransacType = '4'"
            ' An empty string for any optional list drops that filter altogether. For example,
            ' passing "" for iCustomerPayType lets every pay type through.
            If iCustomerPayType.Length > 0 Then cmdText &= " AND C.Paytype in (" & iCustomerPayType & ")"
            If iBusinessType.Length > 0 Then cmdText &= " AND C.BusinessType in (" & iBusinessType & ")"
            If iDocStatus.Length > 0 Then cmdText &= " AND DocStatus IN (" & iDocStatus & ")"
            cmdText &= " ORDER BY DocNo"
            Dim dt As New DataTable("RefundHeader")
            Call Fill_DataTable(dt, "RefundHeader")
            Return dt
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header (RefundHeader) data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Any exception, including Nothing passed for an optional list (which fails at
            ' .Length), shows a dialog and returns Nothing.
            Return Nothing
        End Try
    End Function

    Public Function GetRefundNo_New_Temporary(iFromDate As String, iToDate As String, iSalesNo As String, Optional iCustomerPayType As String = "'CA','CQ','CR'" _
                                    , Optional iBusinessType As String = "'VS','OB'", Optional iDocStatus As String = "") As DataTable
        Try
            ' Reads refunds from the RefundHeader table instead, by RefundDate and salesperson.
            ' RefundNo is renamed to DocNo so the result has the same column name as
            ' GetRefundNo_New.
            cmdText = "SELECT RefundNo AS DocNo FROM RefundHeader H INNER JOIN Customer C ON H.CustNo = C.CustNo"
            cmdText &= " WHERE (RefundDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND SalesNo  IN  (" & iSalesNo & ")"
            cmdText &= " ORDER BY RefundNo"
            Dim dt As New DataTable("RefundHeader")
            Call Fill_DataTable(dt, "RefundHeader")
            Return dt
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header (RefundHeader) data!" & vbCrLf & ex.Message, "GetRefundNo_New_Temporary", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Query Transac_Header for export.
    ''' </summary>
    ''' <param name="iModifiedOnly">For selection true = export data only modified, false = export all record.</param>
    Friend Function Select_Transac_Header(ByRef dsData As DataSet, ByVal iStringTransacType As String, ByVal iStringDocStatus As String, iModifiedOnly As Boolean) As DataSet
        Try
            ' Builds the export list of headers with customer name and address. HeaderDiscount is
            ' the sum of four header discounts; for example, 10 + 5 + 20 + 0 gives 35. In SQL, a
            ' NULL in any of the four makes the sum NULL.
            cmdText = " SELECT H.DocNo,H.TransacType,H.DocDate,H.DocTime,H.SalesNo,H.VanNo,H.CustNo,H.RefNo,H.RefDate" &
                      " ,H.TotalBeforeDisc,H.CustDisc,H.ShopTypeDisc,H.DiscPer,H.DiscPerAmt,H.DiscBaht" &
                      " ,(H.CustDisc + H.ShopTypeDisc + H.DiscPerAmt + H.DiscBaht) AS HeaderDiscount" &
                      " ,H.TotalAfterDisc,H.VatTotal,H.NetTotal,H.DocStatus,H.CompanyID,H.BranchCode,H.Note" &
                      " ,C.OneTime,C.CustName,C.Addr1,C.Tumbol,C.AmphurCode,C.ProvCode,C.Postcode" &
                      " ,C.Term" &
                      " ,A.AmphurDesc,P.ProvDesc" &
                      " ,H.OrderType" &
                      " FROM Transac_Header H INNER JOIN Sales S ON H.SalesNo = S.SalesNo " &
                      "INNER JOIN Customer C ON H.CustNo = C.CustNo LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode AND C.ProvCode = A.ProvCode " &
                      "LEFT OUTER JOIN Province P ON C.ProvCode = P.ProvCode" &
                      " WHERE H.TransacType IN (" & iStringTransacType & ") AND H.DocStatus IN (" & iStringDocStatus & ")"

            ' Modified-only export treats a NULL Export the same as 0, meaning not yet exported.
            If iModifiedOnly = True Then
                cmdText += " AND (H.Export = 0 Or H.Export IS NULL)"
            End If
            ' The "H." prefix lets the branch filter name the aliased header columns. Here its
            ' return value is ignored and no sales filter follows.
            Call Filter_Security_Branch(cmdText, False, "H.")
            cmdText += " ORDER BY H.DocNo"
            Me.Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Transac_Header", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Query Transac_Detail for export.
    ''' </summary>
    Friend Function Select_Transac_Detail(ByRef dsData As DataSet, ByVal iDocNo As String _
                                      , ByVal iTransacType As String) As DataSet
        Try
            ' BeforeVat_IV is NetAmount minus VatAmount and BeforeVat_EV is NetAmount itself. For
            ' NetAmount 107 and VatAmount 7 they are 100 and 107, and the caller picks whichever
            ' fits the document's VAT type.
            cmdText = " SELECT D.Seq,D.ItemCode,D.Qty,D.Price,D.Amount,D.UnitCode,D.UnitFactor,D.IsFree" &
                      " ,(D.NetAmount-D.VatAmount) AS BeforeVat_IV,(D.NetAmount) AS BeforeVat_EV" &
                      " ,(D.ItemDisc + D.AvgGroupDisc + D.FreeItemDisc + D.FreeAvgGroupDisc) AS DetailDiscount" &
                      " ,D.ItemDisc,D.DiscLevel1,D.DiscLevel2,D.DiscLevel3,D.ItemDiscPerAmt,D.ItemDiscBaht" &
                      " ,D.NetAmount" &
                      " ,D.InvNumber,D.InvDate" &
                      " ,D.BudgetCode,D.AccountCode,D.SubAccountCode,D.CostCenterCode" &
                      " ,D.RTypeCode,RT.RTypeDesc,RT.IsIncrement" &
                      " FROM Transac_Detail D INNER JOIN Item ON D.ItemCode = Item.ItemCode" &
                      " LEFT OUTER JOIN RefundType RT ON D.RTypeCode=RT.RTypeCode" &
                      " WHERE D.DocNo = " & CSQ(iDocNo) & " AND D.TransacType = " & CSQ(iTransacType) &
                      " ORDER BY D.Seq"
            Call Fill_DataSet(dsData, "Transac_Detail")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Transac_Detail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Count the Transac_Detail rows of a document.
    ''' </summary>
    Friend Function Get_Detail_Count(ByVal xDocNo As String _
                                      , ByVal xTransacType As String) As Integer
        Try
            ' COUNT(Seq) counts the lines of one document. On any exception it returns 0, the same
            ' as a document with no lines.
            cmdText = " SELECT COUNT(Seq) AS CNT FROM Transac_Detail" &
                      " WHERE TransacType = " & CSQ(xTransacType) & " AND DocNo = " & CSQ(xDocNo)
            Return Me.Execute_Scalar_Integer
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Friend Function Select_CustomerOneTime(ByRef dsData As DataSet, ByVal xSalesNo As String _
                                      , ByVal xDocNo As String) As Boolean
        Try
            ' Reads the one-time customer stored for a salesperson and document, keyed by the same
            ' SalesNo and DocNo pair that Exist_Document_OneTime checks.
            cmdText = " SELECT C.SalesNo,C.DocNo,C.CustName,C.Addr1,C.Addr2,C.Tumbol,C.AmphurCode,C.ProvCode,C.Postcode" &
                      " ,A.AmphurDesc,P.ProvDesc" &
                      " FROM CustOneTime C LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode AND C.ProvCode = A.ProvCode" &
                      " LEFT OUTER JOIN Province P ON C.ProvCode = P.ProvCode" &
                      " WHERE C.SalesNo = " & CSQ(xSalesNo) & " AND C.DocNo = " & CSQ(xDocNo)
            Call Fill_DataSet(dsData, "CustOneTime")
            ' True means only that no exception occurred. A missing customer still returns True,
            ' so callers check the filled table's row count.
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_CustomerOneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    Friend Function Select_Transac_Header_Stock(ByRef dsData As DataSet, ByVal iStringTransacType As String, iModifiedOnly As Boolean) As DataSet
        Try
            ' Export list for stock postings. It keeps only headers with UpdateStk = 1 and a
            ' DocStatus other than 'C'. There is no Customer join, so a header is kept even when
            ' its customer is missing.
            cmdText = " SELECT H.DocNo,H.TransacType,H.DocDate,H.DocTime,H.SalesNo,H.VanNo,H.CustNo,H.RefNo,H.RefDate" &
                      " ,H.TotalBeforeDisc,H.CustDisc,H.ShopTypeDisc,H.DiscPer,H.DiscPerAmt,H.DiscBaht" &
                      " ,(H.CustDisc + H.ShopTypeDisc + H.DiscPerAmt + H.DiscBaht) AS HeaderDiscount" &
                      " ,H.TotalAfterDisc,H.VatTotal,H.NetTotal,H.DocStatus,H.CompanyID,H.BranchCode,H.Note" &
                      " ,H.FromVanNo,H.UpdateStk" &
                      " FROM Transac_Header H INNER JOIN Sales S ON H.SalesNo = S.SalesNo" &
                      " WHERE H.TransacType IN (" & iStringTransacType & ") AND H.DocStatus <> 'C'" &
                      " AND H.UpdateStk = 1"
            If iModifiedOnly = True Then
                cmdText += " AND (H.Export = 0 Or H.Export IS NULL)"
            End If
            ' The branch filter is added before ORDER BY, with the same "H." prefix as in
            ' Select_Transac_Header.
            Call Filter_Security_Branch(cmdText, False, "H.")
            cmdText += " ORDER BY H.DocNo"
            Me.Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Transac_Header", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Get_Invoice_Qty(ByVal xDocNo As String, ByVal xItemCode As String) As Integer
        Try
            ' Sums the paid quantity of one item on one document. Only TransacType '3' with
            ' DocStatus 'P' is read, and free lines are excluded. For example, a paid line of 4
            ' and a free line of 1 for that item give 4.
            cmdText = " SELECT SUM(D.Qty) FROM Transac_Detail D INNER JOIN Transac_Header H ON D.DocNo = H.DocNo AND D.TransacType = H.TransacType" &
                      " WHERE H.TransacType = '3' AND H.DocStatus = 'P' AND D.IsFree = 0" &
                      " AND H.DocNo = " & CSQ(xDocNo) & " AND D.ItemCode = " & CSQ(xItemCode)
            Return Me.Execute_Scalar_Integer
        Catch ex As Exception
            ' Errors return 0 with no dialog, which cannot be told apart from an item that is not
            ' on the invoice.
            Return 0
        End Try
    End Function
End Class
