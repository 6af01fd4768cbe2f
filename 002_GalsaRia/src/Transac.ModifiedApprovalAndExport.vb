' Reads and updates Transac_Header rows, and OrderHeader rows for the _OB variants, for approval,
' stock-update, period-closing and export work, and looks up single company, branch, supplier,
' warehouse and sales codes. Each method writes its SQL into the shared cmdText field and then
' calls an Execute_ or Fill_DataSet helper that takes no SQL argument, so the text must be
' complete right before that call; recordAffect is shared in the same way. The concurrency check
' works in two steps: GetTransac_Modified captures a stamp, and HasTransac_Modified later compares
' against it on the same keys. Option Compare Text makes every string "=" below case-insensitive.
Option Compare Text

Partial Public Class Transac
    Inherits Database

    ''' <summary>
    ''' Returns True only when the scalar UpdateStk for the DocNo/TransacType pair is above zero. A
    ''' missing row or a zero value gives False, and so does any exception, after a message box is
    ''' shown.
    ''' </summary>
    Public Function GetUpdateStockFlag(ByVal iDocno As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = "SELECT UpdateStk FROM Transac_Header" _
            & " WHERE DocNo = " & CSQ(iDocno) _
            & " AND TransacType = " & CSQ(iTransacType)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                GetUpdateStockFlag = True
                ' A log entry is written only on the True path. A False result leaves no log.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                GetUpdateStockFlag = False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update stock flag!" + vbNewLine + ex.Message, "GetUpdateStockFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetUpdateStockFlag = False
        End Try
    End Function

    ''' <summary>
    ''' OrderHeader counterpart of GetTransac_Modified, keyed by OrderNo alone. It returns an empty
    ''' string on any exception, with no message box.
    ''' </summary>
    Public Function GetTransac_Modified_OB(ByVal iDocno As String) As String
        Dim iLast_modified As String
        Try
            ' The cast turns the timestamp into text so callers can compare it as a string. MySQL
            ' gets char and other drivers get varchar. Because of Option Compare Text, a driver
            ' name differing only in case still takes the MySQL branch.
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CAST( last_modified AS char ) "
            Else
                cmdText = " SELECT CAST( last_modified AS varchar )"
            End If
            cmdText = cmdText & " FROM OrderHeader"
            cmdText = cmdText & " WHERE OrderNo = " & CSQ(iDocno)
            iLast_modified = Execute_Scalar_String()
            GetTransac_Modified_OB = iLast_modified
        Catch ex As Exception
            GetTransac_Modified_OB = ""
        End Try
    End Function

    ''' <summary>
    ''' Captures the last_modified stamp as text for a DocNo/TransacType pair. HasTransac_Modified
    ''' runs the identical query, so its iLast_Modified_on_Use argument is expected to be the string
    ''' returned here. On any exception this returns an empty string.
    ''' </summary>
    Public Function GetTransac_Modified(ByVal iDocno As String, ByVal iTransacType As String) As String
        Dim iLast_modified As String
        Try
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CAST( last_modified AS char ) "
            Else
                cmdText = " SELECT CAST( last_modified AS varchar )"
            End If
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocno)
            cmdText = cmdText & " AND TransacType = " & CSQ(iTransacType)
            iLast_modified = Execute_Scalar_String()
            GetTransac_Modified = iLast_modified
        Catch ex As Exception
            GetTransac_Modified = ""
        End Try
    End Function

    ''' <summary>
    ''' Re-reads the stamp and reports True when it no longer equals the value the caller captured
    ''' earlier. If the captured value was an empty string from a failed GetTransac_Modified, the
    ''' result is True unless the stored stamp also reads as empty.
    ''' </summary>
    Public Function HasTransac_Modified(ByVal iDocno As String, ByVal iTransacType As String, _
    ByVal iLast_Modified_on_Use As String) As Boolean
        Try
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CAST( last_modified AS char ) "
            Else
                cmdText = " SELECT CAST( last_modified AS varchar )"
            End If
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocno)
            cmdText = cmdText & " AND TransacType = " & CSQ(iTransacType)
            Dim iLast_modified As String
            iLast_modified = Execute_Scalar_String()
            ' This is a text comparison of the two cast strings. Under Option Compare Text it
            ' ignores case, which matters only if the cast output contains letters.
            If iLast_Modified_on_Use = iLast_modified Then
                HasTransac_Modified = False
            Else
                HasTransac_Modified = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HasTransac_Modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' When the read fails, the document is reported as modified. A caller that blocks
            ' saving on True therefore also blocks it on database errors.
            HasTransac_Modified = True
        End Try
    End Function

    ''' <summary>
    ''' OrderHeader version of HasTransac_Modified. It pairs with GetTransac_Modified_OB and follows
    ''' the same error path: message box, then True.
    ''' </summary>
    Public Function HasTransac_Modified_OB(ByVal iDocno As String, _
    ByVal iLast_Modified_on_Use As String) As Boolean
        Try
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CAST( last_modified AS char ) "
            Else
                cmdText = " SELECT CAST( last_modified AS varchar )"
            End If
            cmdText = cmdText & " FROM OrderHeader"
            cmdText = cmdText & " WHERE OrderNo = " & CSQ(iDocno)
            Dim iLast_modified As String
            iLast_modified = Execute_Scalar_String()
            If iLast_Modified_on_Use = iLast_modified Then
                HasTransac_Modified_OB = False
            Else
                HasTransac_Modified_OB = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HasTransac_Modified", MessageBoxButtons.OK, MessageBoxIcon.Error)
            HasTransac_Modified_OB = True
        End Try
    End Function

    ''' <summary>
    ''' Moves a document from status D to N. Because of the DocStatus = 'D' guard, a document
    ''' already in another status, or one that does not exist, leaves the table unchanged and yields
    ''' False.
    ''' </summary>
    Public Function ChangeStatus_D_to_N(ByVal iDocNo As String, ByVal iDocType As String) As Boolean
        Try
            cmdText = " UPDATE Transac_Header SET DocStatus = 'N'"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " AND DocStatus = 'D'"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ChangeStatus_D_to_N = True
            Else
                ChangeStatus_D_to_N = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ChangeStatus_D_to_N", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ChangeStatus_D_to_N = False
        End Try
    End Function

    ''' <summary>
    ''' Fills dsData with headers in a date range for a comma-separated list of transaction types.
    ''' The list's items may already be quoted; QuoteValueList normalises them. Both on success and
    ''' after an error, the same dsData reference is returned.
    ''' </summary>
    Friend Function Lookup_Document(ByRef dsData As DataSet, ByVal iStrTransacType As String, _
    ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            If DB_DRIVER = "MySQL ODBC" Then
                ' Builds dd/mm/yyyy from a text date laid out as yyyy-mm-dd: characters 9-10 give
                ' the day, 6-7 the month and 1-4 the year. Style 103 in the SQL Server branch
                ' gives the same layout.
                cmdText = " SELECT concat(substring(DocDate,9,2) ,'/' , substring(DocDate,6,2) ,'/', substring(DocDate,1,4)) AS DateDisplay"
            Else
                cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay"
            End If
            cmdText = cmdText _
            & " ,DocNo,RefNo,FromVanNo,VanNo,DocStatus,UpdateStk" _
            & " ,Approved,TransacType ,BranchCode,SalesNo" _
            & " FROM Transac_Header WHERE DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate) _
            & " AND TransacType IN (" & QuoteValueList(iStrTransacType) & ")"
            ' This compares the raw argument, quotes included. The PC flag is therefore added only
            ' when the whole list is exactly '3' or exactly '4', not for "3" or for "'3','4'".
            If (iStrTransacType = "'3'" Or iStrTransacType = "'4'") Then
                cmdText = cmdText & " AND Flag1='PC'"
            End If
            ' The sales filter is applied only when the branch filter returns True. Both filters
            ' must be added before ORDER BY is appended.
            If Filter_Security_Branch(cmdText, False, "") Then
                Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText = cmdText & " ORDER BY DocDate,DocNo"
            Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Instead of the security filters, this overload restricts rows to one given BranchCode and
    ''' SalesNo. It always uses the CONVERT date format, whatever DB_DRIVER says.
    ''' </summary>
    Friend Function Lookup_Document(ByRef dsData As DataSet, ByVal iStrTransacType As String, _
    ByVal iBranchCode As String, ByVal iSalesNo As String, _
    ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay" _
            & " ,DocNo,RefNo,VanNo,DocStatus,UpdateStk" _
            & " ,Approved,TransacType FROM Transac_Header WHERE DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate) _
            & " AND TransacType IN (" & QuoteValueList(iStrTransacType) & ")" _
            & " AND BranchCode = " & CSQ(iBranchCode) & " AND SalesNo = " & CSQ(iSalesNo)
            cmdText = cmdText & " ORDER BY DocDate,DocNo"
            Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Like the first Lookup_Document, but filtered on UpdateStk. False selects UpdateStk = 0
    ''' rather than dropping the filter. The date display here always uses CONVERT, and the PC flag
    ''' rule is not applied.
    ''' </summary>
    Friend Function Lookup_Document_UpdateStk(ByRef dsData As DataSet, ByVal iStrTransacType As String, _
    ByVal iFromDate As String, ByVal iToDate As String, ByVal iUpdateStock As Boolean) As DataSet
        Try
            cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay" _
            & " ,DocNo,RefNo,VanNo,DocStatus,UpdateStk" _
            & " ,Approved,TransacType ,BranchCode,SalesNo" _
            & " FROM Transac_Header WHERE DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate) _
            & " AND TransacType IN (" & QuoteValueList(iStrTransacType) & ")"
            If iUpdateStock Then
                cmdText = cmdText & " AND UpdateStk = 1"
            Else
                cmdText = cmdText & " AND UpdateStk = 0"
            End If
            If Filter_Security_Branch(cmdText, False, "") Then
                Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText = cmdText & " ORDER BY DocDate,DocNo"
            Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_Document_UpdateStk", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Approves a document once. The Approved = 0 guard makes a second call, or a call for a
    ''' missing document, affect no rows and return False. The log entry is written only when a row
    ''' changed.
    ''' </summary>
    Friend Function Approved_Document(ByVal iDocNo As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = " UPDATE Transac_Header SET Approved = 1" _
            & " ,ApprovedDate = GETDATE() ,Document_Modified = GETDATE()" _
            & " WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iTransacType) _
            & " AND Approved = 0"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Approved_Document = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 1)
            Else
                Approved_Document = False
            End If
        Catch ex As Exception
            Approved_Document = False
            MessageBox.Show(ex.Message, "Approved_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Treats any value above zero as approved. A missing row, a zero value or an exception gives
    ''' False, with no message box.
    ''' </summary>
    Friend Function Get_Approved(ByVal iDocNo As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = " SELECT Approved FROM Transac_Header" _
            & " WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType =" & CSQ(iTransacType)
            recordAffect = CV.Bit(Execute_Scalar_Integer())
            If recordAffect > 0 Then
                Get_Approved = True
            Else
                Get_Approved = False
            End If
        Catch ex As Exception
            Get_Approved = False
        End Try
    End Function

    ''' <summary>
    ''' With no TransacType filter, every type sharing this DocNo matches. The answer then depends
    ''' on whichever Approved value comes back first.
    ''' </summary>
    Friend Function Get_Approved(ByVal iDocNo As String) As Boolean
        Try
            cmdText = " SELECT Approved FROM Transac_Header WHERE DocNo = " & CSQ(iDocNo)
            recordAffect = CV.Bit(Execute_Scalar_Integer())
            If recordAffect > 0 Then
                Get_Approved = True
            Else
                Get_Approved = False
            End If
        Catch ex As Exception
            Get_Approved = False
        End Try
    End Function

    '----------------------------------------- Get One Detail

    Friend Function Get_CompanyID(ByVal iSalesNo As String) As String
        Dim iCompanyID As String = ""
        Try
            cmdText = " SELECT CompanyID FROM Sales WHERE SalesNo = " & CSQ(iSalesNo)
            iCompanyID = Execute_Scalar_String()
        Catch ex As Exception
            iCompanyID = ""
        End Try
        Return iCompanyID
    End Function

    Friend Function Get_BranchCode(ByVal iSalesNo As String) As String
        Dim iBranchCode As String = ""
        Try
            cmdText = " SELECT BranchCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo)
            iBranchCode = Execute_Scalar_String()
        Catch ex As Exception
            iBranchCode = ""
        End Try
        Return iBranchCode
    End Function

    Friend Function Get_BranchCode_ByVan(ByVal iVanNo As String) As String
        Dim iBranchCode As String = ""
        Try
            cmdText = " SELECT BranchCode FROM Van WHERE VanNo = " & CSQ(iVanNo)
            iBranchCode = Execute_Scalar_String()
        Catch ex As Exception
            iBranchCode = ""
        End Try
        Return iBranchCode
    End Function

    ''' <summary>
    ''' TOP 1 with no ORDER BY takes whichever Company row the server returns first. The Branch and
    ''' Supplier lookups below behave the same way.
    ''' </summary>
    Friend Function Get_CompanyID() As String
        Dim iCompanyID As String = ""
        Try
            cmdText = " SELECT TOP 1 CompanyID FROM Company"
            iCompanyID = Execute_Scalar_String()
        Catch ex As Exception
            iCompanyID = ""
        End Try
        Return iCompanyID
    End Function

    Friend Function Get_BranchCode() As String
        Dim iBranchCode As String = ""
        Try
            cmdText = " SELECT TOP 1 BranchCode FROM Branch"
            iBranchCode = Execute_Scalar_String()
        Catch ex As Exception
            iBranchCode = ""
        End Try
        Return iBranchCode
    End Function

    Friend Function Get_SupplierCode() As String
        Dim iSuppCode As String = ""
        Try
            cmdText = " SELECT TOP 1 SuppCode FROM Supplier"
            iSuppCode = Execute_Scalar_String()
        Catch ex As Exception
            iSuppCode = ""
        End Try
        Return iSuppCode
    End Function

    ''' <summary>
    ''' Only vans flagged IsWarehouse = 1 yield a WHCode.
    ''' </summary>
    Friend Function Get_WHCode(ByVal xVanNo As String) As String
        Dim iWHCode As String = ""
        Try
            cmdText = " SELECT WHCode FROM Van WHERE IsWarehouse = 1 AND VanNo = " & CSQ(xVanNo)
            iWHCode = Execute_Scalar_String()
        Catch ex As Exception
            iWHCode = ""
        End Try
        Return iWHCode
    End Function

    Friend Function Get_SalesNo(ByVal iVanNo As String) As String
        Dim iSalesNo As String = ""
        Try
            ' If several Sales rows share this VanNo, the query does not decide which SalesNo is
            ' returned.
            cmdText = " SELECT SalesNo FROM Sales WHERE VanNo = " & CSQ(iVanNo)
            iSalesNo = Execute_Scalar_String()
        Catch ex As Exception
            iSalesNo = ""
        End Try
        Return iSalesNo
    End Function

    ''' <summary>
    ''' Lists distinct yyyy-mm periods, from the first seven characters of DocDate, that still have
    ''' open documents. Documents with status C or N, or with EndPeriod set, are excluded.
    ''' </summary>
    Friend Function Select_EndPeriod(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT DISTINCT LEFT(DocDate,7) AS Period FROM Transac_Header" _
            & " WHERE DocStatus Not In ('C','N') AND EndPeriod = 0" _
            & " ORDER BY Period"
            Fill_DataSet(dsData, "Period")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_EndPeriod", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    Friend Function Select_EndPeriod(ByRef dsData As DataSet, ByVal iCurrentPeriod As String) As DataSet
        Try
            ' AND binds tighter than OR here. The condition reads as (status not C/N AND EndPeriod
            ' = 0) OR period = iCurrentPeriod, so the current period is listed even when all its
            ' rows are closed or cancelled.
            cmdText = " SELECT DISTINCT LEFT(DocDate,7) AS Period FROM Transac_Header" _
            & " WHERE DocStatus NOT IN ('C','N')" _
            & " AND EndPeriod = 0 OR LEFT(DocDate,7) = " & CSQ(iCurrentPeriod) _
            & " ORDER BY LEFT(DocDate,7)"
            Fill_DataSet(dsData, "Period")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_EndPeriod", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Fills the TransacHeader table for export. Types and statuses are comma-separated lists. With
    ''' iModifiedOnly, only rows not yet exported (Export 0 or NULL) are selected. On error it
    ''' returns Nothing, not dsData.
    ''' </summary>
    Friend Function Select_TransacHeader(ByRef dsData As DataSet, ByVal iDocType As String, _
    ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, _
    ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT DocNo, TransacType, DocDate, DocTime, ShipDate"
            cmdText = cmdText & ", SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate"
            cmdText = cmdText & ", TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht"
            cmdText = cmdText & ", TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note"
            cmdText = cmdText & ", OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt"
            cmdText = cmdText & ", Latitude, Longtitude, SatelliteTime, ShipAddr, OrderType"
            cmdText = cmdText & ", TotalCoupon"
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE TransacType IN (" & QuoteValueList(iDocType) & ")"
            cmdText = cmdText & " AND DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            cmdText = cmdText & " AND DocStatus IN (" & QuoteValueList(iDocStatus) & ")"
            ' Together with the Export guard in Update_ExportFlag and Export_Document, this filter
            ' means a row selected here drops out of the next run once it has been marked.
            If iModifiedOnly Then
                cmdText = cmdText & " AND (Export = 0 Or Export IS NULL)"
            End If
            cmdText = cmdText & " ORDER BY DocNo"
            Fill_DataSet(dsData, "TransacHeader")
            Select_TransacHeader = dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransacHeader data!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as the previous overload, plus a stock filter. Unlike Lookup_Document_UpdateStk,
    ''' iUpdateStk = False adds no condition, so rows with either UpdateStk value are returned.
    ''' </summary>
    Friend Function Select_TransacHeader(ByRef dsData As DataSet, ByVal iDocType As String, _
    ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, _
    ByVal iModifiedOnly As Boolean, ByVal iUpdateStk As Boolean) As DataSet
        Try
            cmdText = " SELECT DocNo, TransacType, DocDate, DocTime, ShipDate"
            cmdText = cmdText & ", SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate"
            cmdText = cmdText & ", TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht"
            cmdText = cmdText & ", TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note"
            cmdText = cmdText & ", OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt"
            cmdText = cmdText & ", Latitude, Longtitude, SatelliteTime, ShipAddr, OrderType"
            cmdText = cmdText & ", TotalCoupon"
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE TransacType IN (" & QuoteValueList(iDocType) & ")"
            cmdText = cmdText & " AND DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            cmdText = cmdText & " AND DocStatus IN (" & QuoteValueList(iDocStatus) & ")"
            If iUpdateStk Then
                cmdText = cmdText & " AND UpdateStk = 1"
            End If
            If iModifiedOnly Then
                cmdText = cmdText & " AND (Export = 0 Or Export IS NULL)"
            End If
            cmdText = cmdText & " ORDER BY DocNo"
            Fill_DataSet(dsData, "TransacHeader")
            Select_TransacHeader = dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransacHeader data!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Friend Function Select_TransacDetail(ByRef dsData As DataSet, ByVal iDocNo As String, _
    ByVal iDocType As String) As DataSet
        Try

            ' The inner joins drop any detail line whose ItemCode has no Item row or whose
            ' UnitCode has no Unit row. Such lines never reach the dataset. Rows are ordered by
            ' Seq so export output follows line order.
            cmdText = " SELECT td.DocNo, td.TransacType, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree" _
            & ", td.PackSize, td.Qty, td.UnitCode, td.UnitFactor, u.UnitName" _
            & ", td.RefQty, td.RefUnitCode, td.RefUnitFactor, td.Cost, td.Price" _
            & ", td.Amount, td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3" _
            & ", td.ItemDiscPerAmt, td.ItemDiscBaht, td.GroupDiscLevel1, td.GroupDiscLevel2" _
            & ", td.GroupDiscLevel3, td.GroupDiscPerAmt, td.GroupDiscBaht, td.AvgGroupDisc" _
            & ", td.AvgCustDisc, td.AvgShopTypeDisc, td.AvgDiscPer, td.AvgDiscBaht" _
            & ", td.NetAmount, td.VatAmount, td.FreeBy, td.RTypeCode, td.InvNumber" _
            & ", td.InvDate, td.FlagFree, td.FreeByPromType, td.FreeByPromNo" _
            & ", td.FreeByPromCode, td.GLAccount, td.Selected, td.TranNote, td.WhsCode" _
            & ", td.KeyInQty, td.SuggestQty, td.RequisVolume, td.CurrentStock" _
            & ", td.CurrentStockVolume, td.TotalVolume, td.RequisWeight, td.CurrentStockWeight" _
            & ", td.TotalWeight" _
            & " FROM Transac_Detail td INNER JOIN Item i ON td.ItemCode = i.ItemCode" _
            & " INNER JOIN Unit u ON td.UnitCode = u.UnitCode" _
            & " WHERE td.DocNo = " & CSQ(iDocNo) & " AND td.TransacType = " & CSQ(iDocType) _
            & " ORDER BY td.Seq"
            Fill_DataSet(dsData, "TransacDetail")
            Select_TransacDetail = dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the coupon lines of one document into its own TransacDetailCoupon table, ordered by
    ''' Seq. On error it returns Nothing.
    ''' </summary>
    Public Function Select_TransacDetailCoupon(ByRef dsData As DataSet, ByVal iDocNo As String, _
   ByVal iDocType As String) As DataSet
        Try

            cmdText = " SELECT DocNo,TransacType,Seq,CouponCode,CouponQty,Value,Amount,OrderType" _
            & " FROM Transac_Detail_Coupon " _
            & " WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iDocType) _
            & " ORDER BY Seq"
            Fill_DataSet(dsData, "TransacDetailCoupon")
            Select_TransacDetailCoupon = dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Marks every not-yet-exported header of one transaction type with iExport. It returns True
    ''' even when no rows matched, because the affected count is not checked.
    ''' </summary>
    Public Function Update_ExportFlag(ByVal iDocType As String, ByVal iExport As Short) As Boolean
        Try
            cmdText = " UPDATE Transac_Header SET Export = " & iExport
            ' Setting last_modified to its own value writes the stamp back unchanged. The export
            ' marking is then not meant to show up as a change in HasTransac_Modified.
            cmdText = cmdText & " ,last_modified = last_modified"
            cmdText = cmdText & " WHERE TransacType = " & CSQ(iDocType)
            ' Rows whose Export is already non-zero are never overwritten. Calling again with a
            ' different iExport value leaves earlier marks as they are.
            cmdText = cmdText & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag = False
        End Try
    End Function

    ''' <summary>
    ''' Single-document form of Update_ExportFlag, with the same guard and the same rule of
    ''' returning True regardless of the row count.
    ''' </summary>
    Friend Function Update_ExportFlag(ByVal iDocNo As String, ByVal iDocType As String, _
    ByVal iExport As Short) As Boolean
        Try
            cmdText = " UPDATE Transac_Header SET Export = " & iExport
            cmdText = cmdText & " ,last_modified = last_modified"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Update_ExportFlag = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" + vbNewLine + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Update_ExportFlag = False
        End Try
    End Function

    ''' <summary>
    ''' Sets Export to 1 and stamps ExportedDate only while the row is still unexported.
    ''' ExportedDate therefore records the first export, and later calls change nothing but still
    ''' return True.
    ''' </summary>
    Friend Function Export_Document(ByVal iDocNo As String, ByVal iDocType As String) As Boolean
        Try
            cmdText = " UPDATE Transac_Header SET Export = 1 ,ExportedDate = GETDATE()" _
            & " ,last_modified = last_modified" _
            & " WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iDocType) _
            & " AND (Export = 0 OR Export IS NULL)"
            recordAffect = Execute_NonQuery()
            Export_Document = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" + vbNewLine + ex.Message, "Export_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Export_Document = False
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma list into individually quoted SQL values. For example, "'3', 4" splits to
    ''' "'3'" and " 4", trims them, strips the outer quotes to give "3" and "4", and passes each
    ''' item through CSQ before the items are rejoined with commas. Doubled inner quotes are
    ''' collapsed first, so "'a''b'" becomes a'b. An empty or Nothing list is returned unchanged.
    ''' </summary>
    Private Function QuoteValueList(ByVal iList As String) As String
        If String.IsNullOrEmpty(iList) Then
            Return iList
        End If
        ' The split has no quote awareness, so a comma inside a quoted value also separates items.
        Dim parts() As String = iList.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            Dim item As String = parts(i).Trim()
            ' Only items at least two characters long that both start and end with a quote are
            ' unwrapped. A lone "'" is passed through as it is.
            If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                item = item.Substring(1, item.Length - 2).Replace("''", "'")
            End If
            parts(i) = CSQ(item)
        Next
        Return String.Join(",", parts)
    End Function

End Class
