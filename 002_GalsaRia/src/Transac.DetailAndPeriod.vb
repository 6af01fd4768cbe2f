' Stores and reads transaction document lines and headers by building SQL text in the shared
' cmdText field and passing it to the inherited Execute_NonQuery or Fill_DataSet helpers. Writes
' report their affected row count through the shared recordAffect field, cast to Short on return.
' A Transac_Detail row is keyed by DocNo, TransacType, Seq, ItemCode and IsFree, and both the edit
' and the single-line delete match on all five. Most methods report failures in a message box,
' while the import insert records them in _ERR instead. Header queries turn comma-separated code
' lists into SQL IN lists through QuoteCodeList.
Partial Public Class Transac
    Inherits Database

#Region "Transac_Detail"
    ''' <summary>
    ''' Inserts one detail line with every column filled; text values go through CSQ, while numeric
    ''' values are concatenated in their default string form.
    ''' </summary>
    Function AddTransacDetail(ByVal record As TransacDetailType) As Short
        Try
            cmdText = "INSERT INTO Transac_Detail(DocNo, TransacType, Seq, ItemCode, IsFree, PackSize, Qty, UnitCode, UnitFactor, RefQty, RefUnitCode, RefUnitFactor, Cost, Price, Amount, ItemDisc, DiscLevel1, DiscLevel2, DiscLevel3, ItemDiscPerAmt, ItemDiscBaht, AvgGroupDisc, AvgCustDisc, AvgShopTypeDisc, AvgDiscPer, AvgDiscBaht, NetAmount, VatAmount, FreeBy, RTypeCode, InvNumber, InvDate, Selected, TranNote, WhsCode, KeyInQty, SuggestQty, RequisVolume, CurrentStock, CurrentStockVolume, TotalVolume , RequisWeight, CurrentStockWeight, TotalWeight) VALUES(" & CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & record.Seq & ", " & CSQ(record.ItemCode) & ", " & record.IsFree & ", " & record.PackSize & ", " & record.Qty & ", " & CSQ(record.UnitCode) & ", " & record.UnitFactor & ", " & record.RefQty & ", " & CSQ(record.RefUnitCode) & ", " & record.RefUnitFactor & ", " & record.Cost & ", " & record.Price & ", " & record.Amount & ", " & record.ItemDisc & ", " & record.DiscLevel1 & ", " & record.DiscLevel2 & ", " & record.DiscLevel3 & ", " & record.ItemDiscPerAmt & ", " & record.ItemDiscBaht & ", " & record.AvgGroupDisc & ", " & record.AvgCustDisc & ", " & record.AvgShopTypeDisc & ", " & record.AvgDiscPer & ", " & record.AvgDiscBaht & ", " & record.NetAmount & ", " & record.VatAmount & ", " & CSQ(record.FreeBy) & ", " & CSQ(record.RTypeCode) & ", " & CSQ(record.InvNumber) & ", " & CSQ(record.InvDate) & ", " & record.Selected & ", " & CSQ(record.TranNote) & ", " & CSQ(record.WhsCode) & ", " & record.KeyInQty & ", " & record.SuggestQty & ", " & record.RequisVolume & ", " & CSQ(record.CurrentStock) & ", " & record.CurrentStockVolume & ", " & record.TotalVolume & ", " & record.RequisWeight & ", " & record.CurrentStockWeight & ", " & record.TotalWeight & ")"


            ' Execute_NonQuery's count is kept in the shared recordAffect field, which is also
            ' what the method returns.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' Only a successful insert is logged, with the full SQL text under the current
                ' task; its numeric arguments differ from those the document-wide
                ' DeleteTransacDetail passes.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch exception As Exception
            MessageBox.Show("Could not add new record to Transac_Detail!" & vbNewLine & exception.Message, "AddTransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CType(recordAffect, Short)
    End Function

    ''' <summary>
    ''' Runs the same insert as AddTransacDetail but shows no message box and writes no log; a
    ''' return of 0 means no row was inserted or an exception occurred, and in both cases _ERR holds
    ''' the reason.
    ''' </summary>
    Function AddTransacDetail_Import(ByVal record As TransacDetailType) As Short
        Try
            cmdText = "INSERT INTO Transac_Detail(DocNo, TransacType, Seq, ItemCode, IsFree, PackSize, Qty, UnitCode, UnitFactor, RefQty, RefUnitCode, RefUnitFactor, Cost, Price, Amount, ItemDisc, DiscLevel1, DiscLevel2, DiscLevel3, ItemDiscPerAmt, ItemDiscBaht, AvgGroupDisc, AvgCustDisc, AvgShopTypeDisc, AvgDiscPer, AvgDiscBaht, NetAmount, VatAmount, FreeBy, RTypeCode, InvNumber, InvDate, Selected, TranNote, WhsCode, KeyInQty, SuggestQty, RequisVolume, CurrentStock, CurrentStockVolume, TotalVolume , RequisWeight, CurrentStockWeight, TotalWeight ) VALUES(" & CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & record.Seq & ", " & CSQ(record.ItemCode) & ", " & record.IsFree & ", " & record.PackSize & ", " & record.Qty & ", " & CSQ(record.UnitCode) & ", " & record.UnitFactor & ", " & record.RefQty & ", " & CSQ(record.RefUnitCode) & ", " & record.RefUnitFactor & ", " & record.Cost & ", " & record.Price & ", " & record.Amount & ", " & record.ItemDisc & ", " & record.DiscLevel1 & ", " & record.DiscLevel2 & ", " & record.DiscLevel3 & ", " & record.ItemDiscPerAmt & ", " & record.ItemDiscBaht & ", " & record.AvgGroupDisc & ", " & record.AvgCustDisc & ", " & record.AvgShopTypeDisc & ", " & record.AvgDiscPer & ", " & record.AvgDiscBaht & ", " & record.NetAmount & ", " & record.VatAmount & ", " & CSQ(record.FreeBy) & ", " & CSQ(record.RTypeCode) & ", " & CSQ(record.InvNumber) & ", " & CSQ(record.InvDate) & ", " & record.Selected & ", " & CSQ(record.TranNote) & ", " & CSQ(record.WhsCode) & ", " & record.KeyInQty & ", " & record.SuggestQty & ", " & record.RequisVolume & ", " & CSQ(record.CurrentStock) & ", " & record.CurrentStockVolume & ", " & record.TotalVolume & ", " & record.RequisWeight & ", " & record.CurrentStockWeight & ", " & record.TotalWeight & ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Result = True
            Else
                Result = False
                ' When the statement ran but inserted nothing, the error text is taken from
                ' _ERR_MSG.
                _ERR = _ERR_MSG
            End If
        Catch exception As Exception
            ' The quoted item code is put in front of the message so the failing line can be
            ' identified, and recordAffect is reset so the caller receives 0.
            _ERR = CSQ(record.ItemCode) & " : " & exception.Message
            recordAffect = 0
        End Try
        Return CType(recordAffect, Short)
    End Function

    ''' <summary>
    ''' Rewrites every value column of one line found by its five-part key; the key columns and
    ''' UnitCode, UnitFactor, RefUnitCode and RefUnitFactor are not changed here, no log entry is
    ''' written, and 0 is returned when no line matches.
    ''' </summary>
    Function EditTransacDetail(ByVal record As TransacDetailType) As Short
        Try
            cmdText = "UPDATE Transac_Detail SET PackSize = " & record.PackSize & ", Qty = " & record.Qty & ", RefQty = " & record.RefQty & ", Cost = " & record.Cost & ", Price = " & record.Price & ", Amount = " & record.Amount & ", ItemDisc = " & record.ItemDisc & ", DiscLevel1 = " & record.DiscLevel1 & ", DiscLevel2 = " & record.DiscLevel2 & ", DiscLevel3 = " & record.DiscLevel3 & ", ItemDiscPerAmt = " & record.ItemDiscPerAmt & ", ItemDiscBaht = " & record.ItemDiscBaht & ", AvgGroupDisc = " & record.AvgGroupDisc & ", AvgCustDisc = " & record.AvgCustDisc & ", AvgShopTypeDisc = " & record.AvgShopTypeDisc & ", AvgDiscPer = " & record.AvgDiscPer & ", AvgDiscBaht = " & record.AvgDiscBaht & ", NetAmount = " & record.NetAmount & ", VatAmount = " & record.VatAmount & ", FreeBy = " & CSQ(record.FreeBy) & ", RTypeCode = " & CSQ(record.RTypeCode) & ", InvNumber = " & CSQ(record.InvNumber) & ", InvDate = " & CSQ(record.InvDate) & ", Selected = " & record.Selected & ", TranNote = " & CSQ(record.TranNote) & ", WhsCode = " & CSQ(record.WhsCode) & ", KeyinQty = " & record.KeyInQty & ", SuggestQty = " & record.SuggestQty & ", RequisVolume = " & record.RequisVolume & ", CurrentStock = " & CSQ(record.CurrentStock) & ", CurrentStockVolume = " & record.CurrentStockVolume & ", TotalVolume = " & record.TotalVolume & ", RequisWeight = " & record.RequisWeight & ", CurrentStockWeight = " & record.CurrentStockWeight & ", TotalWeight = " & record.TotalWeight & " WHERE DocNo = " & CSQ(record.DocNo) & " AND TransacType = " & CSQ(record.TransacType) & " AND Seq = " & record.Seq & " AND ItemCode = " & CSQ(record.ItemCode) & " AND IsFree = " & record.IsFree

            recordAffect = Execute_NonQuery()
        Catch exception As Exception
            MessageBox.Show("Could not edit record to Transac_Detail!" & vbNewLine & exception.Message, "EditTransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CType(recordAffect, Short)
    End Function

    ''' <summary>
    ''' Removes all lines of one document at once; of the two overloads, only this one writes a log
    ''' entry.
    ''' </summary>
    Function DeleteTransacDetail(ByVal iDocNo As String, ByVal iTransacType As String) As Short
        Try
            cmdText = "DELETE FROM Transac_Detail WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iTransacType)

            recordAffect = Execute_NonQuery()
            ' Nothing is logged when the document had no lines to delete.
            If recordAffect >= 1 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, LogType.Delete, 0)
            End If
        Catch exception As Exception
            MessageBox.Show("Could not delete record out of Transac_Detail!" & vbNewLine & exception.Message, "DeleteTransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CType(recordAffect, Short)
    End Function

    ''' <summary>
    ''' Removes a single line identified by the same five-part key EditTransacDetail matches on; no
    ''' log entry is written.
    ''' </summary>
    Function DeleteTransacDetail(ByVal iDocNo As String, ByVal iTransacType As String, ByVal iSeq As Short, ByVal iItemCode As String, ByVal iIsFree As Short) As Short
        Try
            cmdText = "DELETE FROM Transac_Detail"
            cmdText &= " WHERE DocNo = " & CSQ(iDocNo)
            cmdText &= " AND TransacType = " & CSQ(iTransacType)
            cmdText &= " AND Seq = " & iSeq
            cmdText &= " AND ItemCode = " & CSQ(iItemCode)
            cmdText &= " AND IsFree = " & iIsFree

            recordAffect = Execute_NonQuery()
        Catch exception As Exception
            MessageBox.Show("Could not delete record out of Transac_Detail!" & vbNewLine & exception.Message, "DeleteTransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CType(recordAffect, Short)
    End Function

#End Region


#Region "Period"
    ''' <summary>
    ''' Returns every non-cancelled movement of one item on one van after a given period, joining
    ''' header to detail on both DocNo and TransacType.
    ''' </summary>
    Function GetTransac(ByVal iPeriod As String, ByVal iVanNo As String, ByVal iItemCode As String) As DataSet
        ' Created before the Try so that a failed read still returns an empty DataSet rather than
        ' Nothing, unlike the header queries below.
        Dim dsData As New DataSet
        Try
            cmdText = "SELECT Transac_Header.DocDate, Transac_Header.VanNo, Transac_Detail.ItemCode, Left(DocDate,7) AS DocPeriod, Transac_Detail.TransacType, Transac_Header.DocNo, Transac_Detail.RTypeCode, Transac_Detail.Cost, Transac_Detail.Qty"
            cmdText += " FROM Transac_Header"
            cmdText += " INNER JOIN Transac_Detail ON (Transac_Header.TransacType = Transac_Detail.TransacType) AND (Transac_Header.DocNo = Transac_Detail.DocNo)"
            cmdText += " WHERE Transac_Header.VanNo = " & CSQ(iVanNo)
            cmdText += " AND Transac_Detail.ItemCode = " & CSQ(iItemCode)
            ' Left(DocDate,7) compares the first seven characters of DocDate as text, so iPeriod
            ' must use the same layout; the strict > leaves out the given period itself and keeps
            ' only later ones.
            cmdText += " AND Left(DocDate,7)> " & CSQ(iPeriod)
            ' Documents with status C are left out.
            cmdText += " AND Transac_Header.DocStatus <> 'C'"
            ' Because van and item are fixed by the filter, rows come out by DocDate, then
            ' TransacType, then DocNo.
            cmdText += " ORDER BY Transac_Header.DocDate, Transac_Header.VanNo, Transac_Detail.ItemCode, Transac_Detail.TransacType, Transac_Header.DocNo"
            Fill_DataSet(dsData, "Transac")
        Catch exception As Exception
            MessageBox.Show("Could not read Transac data!" & vbNewLine & exception.Message, "GetTransac", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
#End Region

    ''' <summary>
    ''' Lists headers of one transaction type dated within a range and whose status is in a
    ''' comma-separated list, sorted by DocNo; returns Nothing on failure, so callers must check the
    ''' result before using it.
    ''' </summary>
    Function GetTransacHeaderByDateByStatus(ByVal iDocType As String, ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = "SELECT DocNo, TransacType, DocDate, DocTime, ShipDate"
            cmdText &= ", SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate"
            cmdText &= ", TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht"
            cmdText &= ", TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note"
            cmdText &= ", OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt"
            cmdText &= ", Latitude, Longtitude, SatelliteTime, ShipAddr"
            cmdText &= " FROM Transac_Header"
            cmdText &= " WHERE TransacType = " & CSQ(iDocType)
            ' BETWEEN includes both the from and the to date.
            cmdText &= " AND (DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            ' For example, iDocStatus "N,'A'" becomes the quoted items N and A joined by ", ", so
            ' headers with either status are returned.
            cmdText &= " AND DocStatus In (" & QuoteCodeList(iDocStatus) & ")"
            ' With iModifiedOnly set, only headers whose Export value is 0 or NULL are kept.
            If iModifiedOnly Then cmdText &= " AND (Export = 0 Or Export IS NULL)"
            cmdText &= " ORDER BY DocNo"

            Dim dsData As New DataSet

            ' The table is named SalesOrderHeader whatever the TransacType, so callers must read
            ' it by that name.
            Fill_DataSet(dsData, "SalesOrderHeader")

            Return dsData
        Catch exception As Exception
            MessageBox.Show("Could not read TransacHeader data!" & vbNewLine & exception.Message, "GetTransacHeaderByDateByStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works like GetTransacHeaderByDateByStatus, except that iDocType is also a comma-separated
    ''' list matched with IN, and OrderType is returned as well.
    ''' </summary>
    Function GetTransacHeaderByDateByStatus11111(ByVal iDocType As String, ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = "SELECT DocNo, TransacType, DocDate, DocTime, ShipDate"
            cmdText &= ", SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate"
            cmdText &= ", TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht"
            cmdText &= ", TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note"
            cmdText &= ", OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt"
            cmdText &= ", Latitude, Longtitude, SatelliteTime, ShipAddr, OrderType"
            cmdText &= " FROM Transac_Header"
            cmdText &= " WHERE (DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND TransacType In (" & QuoteCodeList(iDocType) & ")"    'ดึงออเดอร์ ตาม Source กับ Destination
            cmdText &= " AND DocStatus In (" & QuoteCodeList(iDocStatus) & ")"
            If iModifiedOnly Then cmdText &= " AND (Export = 0 Or Export IS NULL)"
            cmdText &= " ORDER BY DocNo"

            Dim dsData As New DataSet

            Fill_DataSet(dsData, "SalesOrderHeader")

            Return dsData
        Catch exception As Exception
            MessageBox.Show("Could not read TransacHeader data!" & vbNewLine & exception.Message, "GetTransacHeaderByDateByStatus11111", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads TransMoneyHeader rather than Transac_Header; here iDocStatus is matched with = as a
    ''' single value, so a comma-separated value is not split into several statuses.
    ''' </summary>
    Function GetTransacHeaderByDateByStatus2(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = "SELECT DocNo, DocDate, SalesNo, TransferNo, TransferDate, BankCode, NetTotal, TransferTotal, DocStatus"
            cmdText &= " FROM TransMoneyHeader"
            cmdText &= " WHERE DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate)
            cmdText &= " AND DocStatus = " & CSQ(iDocStatus)
            If iModifiedOnly Then cmdText &= " AND (Export = 0 Or Export IS NULL)"
            cmdText &= " ORDER BY DocNo"

            Dim dsData As New DataSet

            ' The result table again uses the name SalesOrderHeader, so code reading these rows
            ' must use that name.
            Fill_DataSet(dsData, "SalesOrderHeader")

            Return dsData
        Catch exception As Exception
            MessageBox.Show("Could not read TransMoneyHeader data!" & vbNewLine & exception.Message, "GetTransacHeaderByDateByStatus2", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated code list into quoted SQL literals for an IN clause, so callers may
    ''' pass codes quoted or unquoted; for example " A , 'B'" splits into " A " and " 'B'", which
    ''' become A and B and are joined as CSQ("A") &amp; ", " &amp; CSQ("B").
    ''' </summary>
    Private Function QuoteCodeList(ByVal iList As String) As String
        ' Nothing is treated as an empty string, so Split yields one empty item rather than
        ' failing.
        Dim items() As String = If(iList, "").Split(","c)
        For i As Integer = 0 To items.Length - 1
            ' Spaces are trimmed first so that quotes with spaces around them are also stripped,
            ' and CSQ then quotes each item again; spaces inside the quotes, as in ' B', remain.
            items(i) = CSQ(items(i).Trim().Trim("'"c))
        Next
        Return String.Join(", ", items)
    End Function

End Class
