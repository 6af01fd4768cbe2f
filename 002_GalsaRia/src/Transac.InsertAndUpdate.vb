' Builds SQL text for the Transac_Header and Transac_Detail tables from typed records and runs it
' through the inherited cmdText field, Execute_NonQuery and Fill_DataSet. Every method first
' writes its statement into the shared cmdText field and then executes it, so each call overwrites
' the previous statement and, for writes, the shared recordAffect count. Header rows are inserted
' or updated whole, detail rows are inserted one at a time or deleted per document, and detail
' rows are read back joined to Item and Unit. Each write that affects at least one row is recorded
' through LANRERO.Save_Log with the exact SQL text. No exception reaches the caller: failures show
' a message box and come back as False, 0 or the dataset as passed in.
Partial Public Class Transac
    Inherits Database

#Region " Insert "

    ''' <summary>
    ''' Inserts one complete header row and returns True only when the database reports at least one
    ''' affected row. The column list and the VALUES list match by position, so a column added or
    ''' moved in one list must be added or moved at the same place in the other. Text and date
    ''' fields go through CSQ, while numeric fields go through CStr and appear unquoted. For
    ''' example, a TotalBeforeDisc of 150.5 appears in the statement as 150.5.
    ''' </summary>
    Friend Function Insert_TransacHeader(ByVal iHeaderRecord As TransacHeaderType) As Boolean
        Try
            With Me
                ' DocTime is taken from LANRERO.CurrentTime at the moment of the call, not from
                ' the record. CreatedDate and Document_Modified come from the server's GETDATE(),
                ' so any time values the caller holds for them are ignored.
                .cmdText = " INSERT INTO Transac_Header(DocNo,TransacType,DocDate,DocTime,ShipDate,SalesNo,VanNo,CustNo,RefNo,RefDate,PriceListNo,VatType,VisitDate " & _
                             ",TotalBeforeDisc,CustDisc,ShopTypeDisc,DiscPer,DiscPerAmt,DiscBaht,TotalAfterDisc,VatTotal,NetTotal,DocStatus " & _
                             ",Note,OverCredit,CreditLimit,CreditBalance,SumNetTotal,OverCreditAmt,Latitude,Longtitude,SatelliteTime,ShipAddr,OrderType " & _
                             ",TotalPoint,UpdateStk,Date1,Date2,OneDay,DirectShip,BranchNo " & _
                             ",TotalRequisVolume,TotalCurrentStockVolume,TotalVolume,Export,EndPeriod,TotalRequisWeight,TotalCurrentStockWeight,GrandTotalWeight " & _
                             ",TotalCoupon,CompanyID,BranchCode " & _
                             ",Approved " & _
                             ",FromVanNo " & _
                             ",CreatedDate,Document_Modified,Flag1 " & _
                             ",RefInvNo, RefInvDate  ,UniversalDateTime, TimeZone) " & _
                             "VALUES( " & _
                             CSQ(iHeaderRecord.DocNo) & "," & _
                             CSQ(iHeaderRecord.TransacType) & "," & _
                             CSQ(iHeaderRecord.DocDate) & "," & _
                             CSQ(LANRERO.CurrentTime) & "," & _
                             CSQ(iHeaderRecord.ShipDate) & "," & _
                             CSQ(iHeaderRecord.SalesNo) & "," & _
                             CSQ(iHeaderRecord.VanNo) & "," & _
                             CSQ(iHeaderRecord.CustNo) & "," & _
                             CSQ(iHeaderRecord.RefNo) & "," & _
                             CSQ(iHeaderRecord.RefDate) & "," & _
                             CSQ(iHeaderRecord.PriceListNo) & "," & _
                             CSQ(iHeaderRecord.VatType) & "," & _
                             CSQ(iHeaderRecord.VisitDate) & "," & _
                             CStr(iHeaderRecord.TotalBeforeDisc) & "," & _
                             CStr(iHeaderRecord.CustDisc) & "," & _
                             CStr(iHeaderRecord.ShopTypeDisc) & "," & _
                             CStr(iHeaderRecord.DiscPer) & "," & _
                             CStr(iHeaderRecord.DiscPerAmt) & "," & _
                             CStr(iHeaderRecord.DiscBaht) & "," & _
                             CStr(iHeaderRecord.TotalAfterDisc) & "," & _
                             CStr(iHeaderRecord.VatTotal) & "," & _
                             CStr(iHeaderRecord.NetTotal) & "," & _
                             CSQ(iHeaderRecord.DocStatus) & "," & _
                             CSQ(iHeaderRecord.Note) & "," & _
                             CStr(iHeaderRecord.OverCredit) & "," & _
                             CStr(iHeaderRecord.CreditLimit) & "," & _
                             CStr(iHeaderRecord.CreditBalance) & "," & _
                             CStr(iHeaderRecord.SumNetTotal) & "," & _
                             CStr(iHeaderRecord.OverCreditAmt) & "," & _
                             CSQ(iHeaderRecord.Latitude) & "," & _
                             CSQ(iHeaderRecord.Longtitude) & "," & _
                             CSQ(iHeaderRecord.SatelliteTime) & "," & _
                             CSQ(iHeaderRecord.ShipAddr) & "," & _
                             CSQ(iHeaderRecord.OrderType) & "," & _
                             CStr(iHeaderRecord.TotalPoint) & "," & _
                             CStr(iHeaderRecord.UpdateStk) & "," & _
                             CSQ(iHeaderRecord.Date1) & "," & _
                             CSQ(iHeaderRecord.Date2) & "," & _
                             CStr(iHeaderRecord.OneDay) & "," & _
                             CStr(iHeaderRecord.DirectShip) & "," & _
                             CSQ(iHeaderRecord.BranchNo) & "," & _
                             CStr(iHeaderRecord.TotalRequisVolume) & "," & _
                             CStr(iHeaderRecord.TotalCurrentStockVolume) & "," & _
                             CStr(iHeaderRecord.TotalVolume) & "," & _
                             CStr(iHeaderRecord.Export) & "," & _
                             CStr(iHeaderRecord.EndPeriod) & "," & _
                             CStr(iHeaderRecord.TotalRequisWeight) & "," & _
                             CStr(iHeaderRecord.TotalCurrentStockWeight) & "," & _
                             CStr(iHeaderRecord.GrandTotalWeight) & "," & _
                             CStr(iHeaderRecord.TotalCoupon) & "," & _
                             CSQ(iHeaderRecord.CompanyID) & "," & _
                             CSQ(iHeaderRecord.BranchCode) & "," & _
                             CStr(iHeaderRecord.Approved) & "," & _
                             CSQ(iHeaderRecord.FromVanNo) & "," & _
                             "GETDATE(), GETDATE()," & _
                             CSQ(iHeaderRecord.Flag1) & "," & _
                             CSQ(iHeaderRecord.RefInvNo) & "," & _
                             CSQ(iHeaderRecord.RefInvDate) & "," & _
                             CSQ(iHeaderRecord.UniversalDateTime) & "," & _
                             CSQ(iHeaderRecord.TimeZone) & ")"
                ' The count returned by Execute_NonQuery decides the result. Zero rows affected
                ' gives False without an exception and without a log entry.
                recordAffect = Execute_NonQuery()
                If recordAffect > 0 Then
                    Insert_TransacHeader = True
                    ' The log entry is written only after the insert succeeded and carries the
                    ' full statement. Among the five numeric arguments, the insert methods set the
                    ' second one to 1, while the update and delete methods set the third and
                    ' fourth.
                    LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                Else
                    Insert_TransacHeader = False
                End If
            End With
        Catch e As Exception
            ' Errors are caught here, so callers must check the Boolean result. The error is shown
            ' to the user in a modal box, and the row is not written.
            Insert_TransacHeader = False
            MessageBox.Show(e.Message, "Insert_TransacHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


#End Region

#Region "Update "

    ''' <summary>
    ''' Rewrites every stored column of the header row identified by DocNo and TransacType. Because
    ''' those two fields form the WHERE clause, this method cannot change them. CreatedDate and
    ''' Flag1 are absent from the SET list and keep their stored values. If no row matches the pair,
    ''' the result is False and nothing is logged.
    ''' </summary>
    Friend Function Update_TransacHeader(ByVal iHeaderRecord As TransacHeaderType) As Boolean
        Try
            With Me
                ' Each update clears ApprovedDate to NULL and stamps ModifiedDate and
                ' Document_Modified with the server time. Approved itself is still set from the
                ' record, so a caller that keeps Approved set after an edit ends up with an
                ' approval flag but no approval date. DocTime is again replaced with
                ' LANRERO.CurrentTime instead of being kept.
                .cmdText = " UPDATE Transac_Header " & _
                             "SET DocDate = " & CSQ(iHeaderRecord.DocDate) & "," & _
                             "DocTime = " & CSQ(LANRERO.CurrentTime) & "," & _
                             "ShipDate = " & CSQ(iHeaderRecord.ShipDate) & "," & _
                             "SalesNo = " & CSQ(iHeaderRecord.SalesNo) & "," & _
                             "VanNo = " & CSQ(iHeaderRecord.VanNo) & "," & _
                             "CustNo = " & CSQ(iHeaderRecord.CustNo) & "," & _
                             "RefNo = " & CSQ(iHeaderRecord.RefNo) & "," & _
                             "RefDate = " & CSQ(iHeaderRecord.RefDate) & "," & _
                             "PriceListNo = " & CSQ(iHeaderRecord.PriceListNo) & "," & _
                             "VatType = " & CSQ(iHeaderRecord.VatType) & "," & _
                             "VisitDate = " & CSQ(iHeaderRecord.VisitDate) & "," & _
                             "TotalBeforeDisc = " & CStr(iHeaderRecord.TotalBeforeDisc) & "," & _
                             "CustDisc = " & CStr(iHeaderRecord.CustDisc) & "," & _
                             "ShopTypeDisc = " & CStr(iHeaderRecord.ShopTypeDisc) & "," & _
                             "DiscPer = " & CStr(iHeaderRecord.DiscPer) & "," & _
                             "DiscPerAmt = " & CStr(iHeaderRecord.DiscPerAmt) & "," & _
                             "DiscBaht = " & CStr(iHeaderRecord.DiscBaht) & "," & _
                             "TotalAfterDisc = " & CStr(iHeaderRecord.TotalAfterDisc) & "," & _
                             "VatTotal = " & CStr(iHeaderRecord.VatTotal) & "," & _
                             "NetTotal = " & CStr(iHeaderRecord.NetTotal) & "," & _
                             "DocStatus = " & CSQ(iHeaderRecord.DocStatus) & "," & _
                             "Note = " & CSQ(iHeaderRecord.Note) & "," & _
                             "OverCredit = " & CStr(iHeaderRecord.OverCredit) & "," & _
                             "CreditLimit = " & CStr(iHeaderRecord.CreditLimit) & "," & _
                             "CreditBalance = " & CStr(iHeaderRecord.CreditBalance) & "," & _
                             "SumNetTotal = " & CStr(iHeaderRecord.SumNetTotal) & "," & _
                             "OverCreditAmt = " & CStr(iHeaderRecord.OverCreditAmt) & "," & _
                             "Latitude = " & CSQ(iHeaderRecord.Latitude) & "," & _
                             "Longtitude = " & CSQ(iHeaderRecord.Longtitude) & "," & _
                             "SatelliteTime = " & CSQ(iHeaderRecord.SatelliteTime) & "," & _
                             "ShipAddr = " & CSQ(iHeaderRecord.ShipAddr) & "," & _
                             "OrderType = " & CSQ(iHeaderRecord.OrderType) & "," & _
                             "TotalPoint = " & CStr(iHeaderRecord.TotalPoint) & "," & _
                             "UpdateStk = " & CStr(iHeaderRecord.UpdateStk) & "," & _
                             "Date1 = " & CSQ(iHeaderRecord.Date1) & "," & _
                             "Date2 = " & CSQ(iHeaderRecord.Date2) & "," & _
                             "OneDay = " & CStr(iHeaderRecord.OneDay) & "," & _
                             "DirectShip = " & CStr(iHeaderRecord.DirectShip) & "," & _
                             "BranchNo = " & CSQ(iHeaderRecord.BranchNo) & "," & _
                             "TotalRequisVolume = " & CStr(iHeaderRecord.TotalRequisVolume) & "," & _
                             "TotalCurrentStockVolume = " & CStr(iHeaderRecord.TotalCurrentStockVolume) & "," & _
                             "TotalVolume = " & CStr(iHeaderRecord.TotalVolume) & "," & _
                             "Export = " & CStr(iHeaderRecord.Export) & "," & _
                             "EndPeriod = " & CStr(iHeaderRecord.EndPeriod) & "," & _
                             "TotalRequisWeight = " & CStr(iHeaderRecord.TotalRequisWeight) & "," & _
                             "TotalCurrentStockWeight = " & CStr(iHeaderRecord.TotalCurrentStockWeight) & "," & _
                             "GrandTotalWeight = " & CStr(iHeaderRecord.GrandTotalWeight) & "," & _
                             "TotalCoupon = " & CStr(iHeaderRecord.TotalCoupon) & "," & _
                             "CompanyID = " & CSQ(iHeaderRecord.CompanyID) & "," & _
                             "BranchCode = " & CSQ(iHeaderRecord.BranchCode) & "," & _
                             "Approved = " & CStr(iHeaderRecord.Approved) & "," & _
                             "FromVanNo = " & CSQ(iHeaderRecord.FromVanNo) & "," & _
                             "Document_Modified = GETDATE(),ModifiedDate = GETDATE(),ApprovedDate = NULL," & _
                             "RefInvNo = " & CSQ(iHeaderRecord.RefInvNo) & "," & _
                             "RefInvDate = " & CSQ(iHeaderRecord.RefInvDate) & "," & _
                             "UniversalDateTime = " & CSQ(iHeaderRecord.UniversalDateTime) & "," & _
                             "TimeZone = " & CSQ(iHeaderRecord.TimeZone) & _
                             " WHERE DocNo = " & CSQ(iHeaderRecord.DocNo) & " AND TransacType = " & CSQ(iHeaderRecord.TransacType)
                ' When the WHERE pair matches no row, recordAffect is 0. This makes a missing
                ' document indistinguishable from other non-failing cases that write nothing.
                recordAffect = Execute_NonQuery()
                If recordAffect > 0 Then
                    Update_TransacHeader = True
                    ' The update is logged with the flag in the third of the five numeric
                    ' positions.
                    LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 0, 1, 0, 0)
                Else
                    Update_TransacHeader = False
                End If
            End With
        Catch e As Exception
            Update_TransacHeader = False
            MessageBox.Show(e.Message, "Update_TransacHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


#End Region

#Region "Detail"

    ''' <summary>
    ''' Inserts one detail line and returns the affected row count as a Short instead of a Boolean.
    ''' On success this is normally 1. It is 0 when the insert raised an error. Callers that loop
    ''' over lines can add up or test this value. The line's identity in the table is DocNo,
    ''' TransacType and Seq as supplied by the caller; this method does not assign Seq.
    ''' </summary>
    Public Function Insert_TransacDetail(ByVal record As TransacDetailType) As Short
        Try
            With Me
                ' The column list and the VALUES list are matched by position, as in the header
                ' insert. CurrentStock is passed through CSQ, as the text fields are, while the
                ' other stock and volume figures go through CStr. The GroupDisc columns that
                ' Select_Detail reads are not written here.
                .cmdText = " INSERT INTO Transac_Detail(DocNo, TransacType, Seq, ItemCode, IsFree, PackSize, Qty, UnitCode, UnitFactor, RefQty, RefUnitCode, RefUnitFactor, Cost, Price, Amount, ItemDisc, DiscLevel1, DiscLevel2, DiscLevel3, ItemDiscPerAmt, ItemDiscBaht, AvgGroupDisc, AvgCustDisc, AvgShopTypeDisc, AvgDiscPer, AvgDiscBaht, NetAmount, VatAmount, FreeBy, RTypeCode, InvNumber, InvDate, Selected, TranNote, WhsCode, KeyInQty, SuggestQty, RequisVolume, CurrentStock, CurrentStockVolume, TotalVolume " & _
                           ", RequisWeight, CurrentStockWeight, TotalWeight" & _
                           ", AdjIncrease " & _
                           ") " & _
                           "VALUES(" & CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & CStr(record.Seq) & ", " & CSQ(record.ItemCode) & ", " & CStr(record.IsFree) & ", " & CStr(record.PackSize) & ", " & CStr(record.Qty) & ", " & CSQ(record.UnitCode) & ", " & CStr(record.UnitFactor) & ", " & CStr(record.RefQty) & ", " & CSQ(record.RefUnitCode) & ", " & CStr(record.RefUnitFactor) & ", " & CStr(record.Cost) & ", " & CStr(record.Price) & ", " & CStr(record.Amount) & ", " & CStr(record.ItemDisc) & ", " & CStr(record.DiscLevel1) & ", " & CStr(record.DiscLevel2) & ", " & CStr(record.DiscLevel3) & ", " & CStr(record.ItemDiscPerAmt) & ", " & CStr(record.ItemDiscBaht) & ", " & CStr(record.AvgGroupDisc) & ", " & CStr(record.AvgCustDisc) & ", " & CStr(record.AvgShopTypeDisc) & ", " & CStr(record.AvgDiscPer) & ", " & CStr(record.AvgDiscBaht) & ", " & CStr(record.NetAmount) & ", " & CStr(record.VatAmount) & ", " & CSQ(record.FreeBy) & ", " & CSQ(record.RTypeCode) & ", " & CSQ(record.InvNumber) & ", " & CSQ(record.InvDate) & ", " & CStr(record.Selected) & ", " & CSQ(record.TranNote) & ", " & CSQ(record.WhsCode) & ", " & CStr(record.KeyInQty) & ", " & CStr(record.SuggestQty) & ", " & CStr(record.RequisVolume) & ", " & CSQ(record.CurrentStock) & ", " & CStr(record.CurrentStockVolume) & ", " & CStr(record.TotalVolume) & ", " & CStr(record.RequisWeight) & ", " & CStr(record.CurrentStockWeight) & ", " & CStr(record.TotalWeight) & ", " & CStr(record.AdjIncrease) & ")"
                recordAffect = Execute_NonQuery()
                ' A successful insert is logged with the same insert flag position as the header
                ' insert.
                If recordAffect >= 1 Then
                    LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                End If
            End With
        Catch e As Exception
            MessageBox.Show("Could not add new record to Transac_Detail!" & Chr(13) & Chr(10) & e.Message, "Insert_TransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' recordAffect is reset on failure so that the shared field, and the value returned
            ' below, both read 0.
            recordAffect = 0
        End Try
        ' If recordAffect ever exceeded the Short range, CShort would throw outside the Try block.
        ' A single-row insert normally reports 1.
        Return CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Deletes every detail line of one document in a single statement. This is the only way this
    ''' code removes detail lines; there is no per-Seq delete.
    ''' </summary>
    Friend Function Delete_TransacDetail(ByVal iDocNo As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = "DELETE FROM Transac_Detail " & _
                        "WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iTransacType)
            ' A document that already has no lines deletes 0 rows, and the method then returns
            ' False even though no error occurred. Callers cannot use False alone to tell "nothing
            ' to delete" from a failure, except that only a failure also shows a message box.
            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Delete_TransacDetail = True
                ' Only a delete that removed at least one line is logged, with the flag in the
                ' fourth numeric position.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_TransacDetail = False
            End If
        Catch e As Exception
            Delete_TransacDetail = False
            MessageBox.Show(e.Message, "Delete_TransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Loads all detail lines of one document into the "TransacDetail" table of the caller's
    ''' dataset, ordered by Seq, and returns that same dataset. The outer joins keep lines whose
    ''' ItemCode or UnitCode has no match, and ItemDesc or UnitName is then NULL for those lines.
    ''' This select returns more columns than Insert_TransacDetail writes, for example
    ''' GroupDiscLevel1 to 3, FlagFree and the FreeByProm fields.
    ''' </summary>
    Friend Function Select_Detail(ByRef dsData As DataSet, ByVal iDocNo As String, ByVal iTransacType As String) As DataSet
        Try
            With Me
                .cmdText = " SELECT td.DocNo, td.TransacType, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree, td.PackSize, td.Qty, td.UnitCode, td.UnitFactor, u.UnitName" & _
                                ", td.RefQty, td.RefUnitCode, td.RefUnitFactor, td.Cost, td.Price, td.Amount, td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3" & _
                                ", td.ItemDiscPerAmt, td.ItemDiscBaht" & _
                                ", td.GroupDiscLevel1, td.GroupDiscLevel2, td.GroupDiscLevel3, td.GroupDiscPerAmt, td.GroupDiscBaht" & _
                                ", td.AvgGroupDisc, td.AvgCustDisc, td.AvgShopTypeDisc, td.AvgDiscPer, td.AvgDiscBaht, td.NetAmount, td.VatAmount, td.FreeBy" & _
                                ", td.RTypeCode, td.InvNumber, td.InvDate, td.FlagFree, td.FreeByPromType, td.FreeByPromNo, td.FreeByPromCode, td.GLAccount" & _
                                ", td.Selected, td.TranNote, td.WhsCode, td.KeyInQty, td.SuggestQty, td.RequisVolume, td.CurrentStock, td.CurrentStockVolume" & _
                                ", td.TotalVolume, td.RequisWeight, td.CurrentStockWeight, td.TotalWeight " & _
                                ", td.AdjIncrease" & _
                          " FROM Transac_Detail td" & _
                          " LEFT OUTER JOIN Item i ON td.ItemCode = i.ItemCode" & _
                          " LEFT OUTER JOIN Unit u ON td.UnitCode = u.UnitCode" & _
                          " WHERE td.DocNo = " & CSQ(iDocNo) & " AND td.TransacType = " & CSQ(iTransacType) & _
                          " ORDER BY td.Seq"
                ' The dataset is passed ByRef and filled under the table name "TransacDetail".
                ' Select_Detail_Adjust uses the same table name with a different column set, so
                ' the two should not share one dataset without care.
                Fill_DataSet(dsData, "TransacDetail")
            End With
        Catch e As Exception
            MessageBox.Show(e.Message, "Select_Detail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' The dataset is returned even when the query failed. In that case it holds whatever it
        ' held before the call.
        Return dsData
    End Function

    ''' <summary>
    ''' Reads a narrow column set of one document's detail lines, ordered by Seq, into the
    ''' "TransacDetail" table of the caller's dataset. It adds an Adjust column that comes from no
    ''' table and holds an empty string in every row.
    ''' </summary>
    Friend Function Select_Detail_Adjust(ByRef dsData As DataSet, ByVal iDocNo As String, ByVal iTransacType As String) As DataSet
        Try
            With Me
                ' The constant '' AS Adjust gives every row an empty text value in the Adjust
                ' column. Code that reads this column must expect text, not a number.
                .cmdText = " SELECT D.Seq,D.ItemCode,Item.ItemDesc,D.Qty" & _
                                 ",D.UnitCode,D.UnitFactor,Unit.UnitName" & _
                                 ",D.Price ,D.CurrentStock ,'' AS Adjust" & _
                           " FROM Transac_Detail D" & _
                           " LEFT OUTER JOIN Item ON D.ItemCode = Item.ItemCode" & _
                           " LEFT OUTER JOIN Unit ON D.UnitCode = Unit.UnitCode" & _
                           " WHERE D.DocNo = " & CSQ(iDocNo) & " AND D.TransacType = " & CSQ(iTransacType) & _
                           " ORDER BY D.Seq"
                Fill_DataSet(dsData, "TransacDetail")
                ' On success the result is set through the function name and returned when the
                ' function ends. On failure the Catch block returns the same dataset explicitly.
                Select_Detail_Adjust = dsData
            End With
        Catch e As Exception
            ' The message box title reads "Select_Detail" even though the error comes from this
            ' method.
            MessageBox.Show(e.Message, "Select_Detail", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return dsData
        End Try
    End Function

#End Region

End Class
