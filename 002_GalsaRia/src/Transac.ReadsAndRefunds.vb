' Reads sales-transaction headers and lines, plus the credit-note and refund records built from
' them, and hands each result back as a DataSet. Every method builds its SQL statement piece by
' piece in the class member cmdText. It then calls Fill_DataSet with only a table name, or
' Execute_Scalar_Integer for the quantity sum, so the text must be finished before that call, and
' each call overwrites what the previous method left there. Where date text is formatted or
' compared, the statement branches on DB_DRIVER: only the value "MySQL ODBC" gets MySQL functions,
' and every other driver gets SQL Server CONVERT syntax. On any exception the method shows an
' error dialog and returns Nothing, or 0 for the integer sum, so callers must test the result
' before use. Option Compare Text makes VB string comparisons here, including the DB_DRIVER Select
' Case, ignore letter case.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Data.Odbc

Partial Public Class Transac : Inherits Database

#Region "Transac - Read"

    ''' <summary>
    ''' Reads the TransMoneyDetail lines of one DocNo in Seq order. Unlike the Transac_Detail
    ''' readers, it has no document-type filter, so every row carrying that DocNo is returned.
    ''' </summary>
    Public Function GetTransacDetailByDocNo_5(ByVal iDocNo As String) As DataSet
        Try
            cmdText = "SELECT d.DocNo, d.Seq, d.InvNo, d.InvDate, d.NetAmt, d.TransferAmt"
            cmdText = cmdText & " FROM TransMoneyDetail d"
            cmdText = cmdText & " WHERE d.DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " ORDER BY d.Seq"

            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "TransMoneyDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransMoneyDetail data!" & vbCrLf & ex.Message, _
                            "GetTransacDetailByDocNo_5", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            ' Nothing, not an empty DataSet, marks a failed read, so a caller can tell a broken
            ' query from one that matched no rows.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the full header of one document, matched on both DocNo and TransacType, so a DocNo
    ''' stored under several types yields only the requested one.
    ''' </summary>
    Public Function GetTransacHeaderByDocNo(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        Try
            cmdText = "SELECT DocNo, TransacType, DocDate"
            ' DocDateDisplay is DocDate as dd/mm/yyyy text. The MySQL branch cuts it out by
            ' position, assuming a yyyy?mm?dd layout: characters 9-10 are the day, 6-7 the month
            ' and 1-4 the year, so yyyy/mm/dd becomes dd/mm/yyyy. The other branch casts to
            ' DATETIME and uses CONVERT style 103, which also gives dd/mm/yyyy.
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & " ,concat(substring(DocDate,9,2) ,'/' , substring(DocDate,6,2) ,'/', substring(DocDate,1,4)) AS DocDateDisplay"
                Case Else
                    cmdText = cmdText & " ,CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DocDateDisplay"
            End Select
            ' Transac_Header names its longitude column Longtitude, while the RefundHeader queries
            ' further down read Longitude, so column lists cannot be copied between the two tables
            ' unchanged.
            cmdText = cmdText & ", DocTime, ShipDate, SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate, TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht, TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note, OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt, Latitude, Longtitude, SatelliteTime, ShipAddr, UpdateStk, Date1, Date2, OneDay, TotalRequisVolume, TotalCurrentStockVolume, TotalVolume, TotalRequisWeight, TotalCurrentStockWeight, GrandTotalWeight, Approved, FromVanNo,Export,BranchCode,CompanyID,TotalCoupon,TotalUseDisc, RefInvNo, RefInvDate "
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND TransacType = " & CSQ(iDocType)
            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "TransacHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show(ex.Message, _
                            "GetTransacHeaderByDocNo", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the full line detail of one document, with item description and unit name. Both joins
    ''' are INNER, so a line whose ItemCode has no Item row, or whose UnitCode has no Unit row, is
    ''' left out of the result.
    ''' </summary>
    Public Function GetTransacDetailByDocNo(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        Try
            cmdText = "SELECT td.DocNo, td.TransacType, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree"
            cmdText = cmdText & ", td.PackSize, td.Qty, td.UnitCode, td.UnitFactor, u.UnitName"
            cmdText = cmdText & ", td.RefQty, td.RefUnitCode, td.RefUnitFactor"
            cmdText = cmdText & ", td.Cost, td.Price, td.Amount, td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3, td.ItemDiscPerAmt, td.ItemDiscBaht"
            cmdText = cmdText & ", td.GroupDiscLevel1, td.GroupDiscLevel2, td.GroupDiscLevel3, td.GroupDiscPerAmt, td.GroupDiscBaht"
            cmdText = cmdText & ", td.AvgGroupDisc, td.AvgCustDisc, td.AvgShopTypeDisc, td.AvgDiscPer, td.AvgDiscBaht"
            cmdText = cmdText & ", td.NetAmount, td.VatAmount"
            cmdText = cmdText & ", td.FreeBy, td.RTypeCode, td.InvNumber, td.InvDate"
            cmdText = cmdText & ", td.FlagFree, td.FreeByPromType, td.FreeByPromNo, td.FreeByPromCode, td.GLAccount, td.Selected, td.TranNote"
            cmdText = cmdText & ", td.WhsCode, td.KeyInQty, td.SuggestQty"
            cmdText = cmdText & ", td.RequisVolume, td.CurrentStock, td.CurrentStockVolume, td.TotalVolume"
            cmdText = cmdText & ", td.RequisWeight, td.CurrentStockWeight, td.TotalWeight"
            cmdText = cmdText & " FROM Transac_Detail td INNER JOIN Item i ON td.ItemCode = i.ItemCode"
            cmdText = cmdText & " INNER JOIN Unit u ON td.UnitCode = u.UnitCode"
            cmdText = cmdText & " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND td.TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " ORDER BY td.Seq"
            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "TransacDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & vbCrLf & ex.Message, _
                            "GetTransacDetailByDocNo", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a short line list with quantities and item description. UnitName comes from the Item
    ''' row, not from the line's own UnitCode. The result table is named SalesOrderDetail whatever
    ''' iDocType is.
    ''' </summary>
    Public Function GetTransacDetailByDocNo_2(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        Try
            cmdText = "SELECT d.DocNo, d.Seq, d.ItemCode, d.IsFree, i.ItemDesc, i.UnitName"
            cmdText = cmdText & ", d.PackSize, d.Qty, d.RefQty"
            cmdText = cmdText & " FROM Transac_Detail d"
            cmdText = cmdText & " INNER JOIN Item i ON (d.ItemCode = i.ItemCode)"
            cmdText = cmdText & " WHERE d.DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND d.TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " ORDER BY d.Seq"

            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "SalesOrderDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & vbCrLf & ex.Message, _
                            "GetTransacDetailByDocNo_2", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' DocType: 1=Order,2=Inv,3=Refund,4=Credit note
    ''' </summary>
    ''' <param name="iDocNo">
    ''' Input docno.
    ''' </param>
    ''' <param name="iDocType">
    ''' Input doc type.
    ''' </param>
    Public Function GetTransacDetailByDocNo_3(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        ' Only the quantity and unit columns are read. The Item join adds no columns, but it still
        ' drops any line whose ItemCode is missing from Item.
        Try
            cmdText = "SELECT d.DocNo, d.Seq, d.ItemCode, d.IsFree , d.Qty,  d.UnitCode, d.UnitFactor, d.RefQty, d.RefUnitCode, d.RefUnitFactor"
            cmdText = cmdText & " FROM Transac_Detail d"
            cmdText = cmdText & " INNER JOIN Item i ON (d.ItemCode = i.ItemCode)"
            cmdText = cmdText & " WHERE d.DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND d.TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " ORDER BY d.Seq"
            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "Transac_Detail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Detail data!" & vbCrLf & ex.Message, _
                            "GetTransacDetailByDocNo_3", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the total quantity of one item across all lines of one document; for example, two
    ''' lines of 5 and 7 give 12.
    ''' </summary>
    Public Function GetQtyFromTransacDetail(ByVal iDocNo As String, ByVal iDocType As String, ByVal iItemCode As String) As Integer
        Dim xResult As Object
        Try
            cmdText = "SELECT Sum(Qty) SumQty"
            cmdText = cmdText & " FROM Transac_Detail"
            cmdText = cmdText & " WHERE DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " AND TransacType = " & CSQ(iDocType)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            ' SUM over zero matching rows gives NULL, not 0. That is why the DBNull test comes
            ' first, since Convert.ToInt32 throws on DBNull.
            xResult = Execute_Scalar_Integer()
            If IsDBNull(xResult) Then
                Return 0
            Else : Return Convert.ToInt32(xResult)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & vbCrLf & ex.Message, _
                            "GetQtyFromTransacDetail", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try
    End Function
#End Region


#Region "Refund"

#Region "For Backend"

    ''' <summary>
    ''' Reads credit-note headers, TransacType '4', in a DocDate range with the given status, for
    ''' backend use. Between is inclusive at both ends, so a document dated exactly iToDate is
    ''' included.
    ''' </summary>
    Public Function GetRefundHeaderByDateByStatus(ByVal iFromDate As String _
                                                  , ByVal iToDate As String _
                                                  , ByVal iDocStatus As String _
                                                  , ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = "SELECT DocNo, TransacType, DocDate"
            cmdText = cmdText & ", SalesNo, VanNo, CustNo, DocStatus"
            cmdText = cmdText & " FROM Transac_Header"
            cmdText = cmdText & " WHERE TransacType = '4'"
            cmdText = cmdText & " AND (DocDate Between " & CSQ(iFromDate)
            cmdText = cmdText & " AND " & CSQ(iToDate) & ")"
            ' iDocStatus goes through CSQ as a single argument inside the IN list.
            cmdText = cmdText & " AND DocStatus In (" & CSQ(iDocStatus) & ")"
            ' With iModifiedOnly, the list narrows to headers whose Export flag is 0 or was never
            ' set. NULL needs its own test because Export = 0 is not true for a NULL value.
            If iModifiedOnly = True Then
                cmdText = cmdText & " AND (Export = 0 Or Export IS NULL)"
            End If
            cmdText = cmdText & " ORDER BY DocNo"
            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacHeader data  (RefundHeader)!" & vbCrLf & ex.Message, _
                            "GetRefundHeaderByDateByStatus", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads refund lines from RefundDetail, keyed by RefundNo. QtyDisplay converts the stored
    ''' quantity into the line's unit: RefundQty 24 with UnitFactor 12 gives 2. myBillDisc adds the
    ''' line's share of the percentage and baht bill discounts, and myNetAmount subtracts that sum
    ''' from NetAmount. For example, NetAmount 100, AvgDiscPerAmt 5 and AvgDiscBaht 3 give
    ''' myBillDisc 8 and myNetAmount 92.
    ''' </summary>
    Public Function GetReturnDetailByDocNo(ByVal iDocNo As String) As DataSet
        Dim xDataSet As DataSet

        Try

            cmdText = "SELECT td.RefundNo, td.Seq, td.ItemCode, i.ItemDesc, td.RefundQty, (td.RefundQty / td.UnitFactor) as QtyDisplay, td.UnitCode, u.UnitName, td.Price, td.Amount, r.RTypeDesc, td.VatAmount, (AvgDiscPerAmt + AvgDiscBaht) AS myBillDisc, (NetAmount - (AvgDiscPerAmt + AvgDiscBaht)) AS myNetAmount"
            cmdText = cmdText & " FROM RefundDetail td"
            cmdText = cmdText & " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
            cmdText = cmdText & " INNER JOIN Unit u ON (td.UnitCode = u.UnitCode)"
            ' The outer join keeps lines that have no refund type, with RTypeDesc NULL. The Item
            ' and Unit joins are INNER and drop lines that lack those rows.
            cmdText = cmdText & " LEFT OUTER JOIN RefundType r ON (td.RTypeCode = r.RTypeCode)"
            cmdText = cmdText & " WHERE td.RefundNo = " & CSQ(iDocNo)
            cmdText = cmdText & " ORDER BY td.Seq"

            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data (RefundDetail)!" & vbCrLf & ex.Message, _
                            "GetRefundDetailByDocNo", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Same result shape as GetReturnDetailByDocNo, but read from Transac_Detail lines of type '4'
    ''' keyed by DocNo, with Cost added. Here myBillDisc adds AvgDiscPer and AvgDiscBaht, and
    ''' myNetAmount subtracts that sum from NetAmount. The table is also named RefundDetail, so both
    ''' results share one table name.
    ''' </summary>
    Public Function GetCNDetailByDocNo(ByVal iDocNo As String) As DataSet
        Dim xDataSet As DataSet

        Try

            cmdText = "SELECT td.DocNo, td.Seq, td.ItemCode, i.ItemDesc, td.Qty, (td.Qty / td.UnitFactor) as QtyDisplay, td.UnitCode, u.UnitName, td.Price, td.Amount, r.RTypeDesc, td.Cost, td.VatAmount, (AvgDiscPer + AvgDiscBaht) AS myBillDisc, (NetAmount - (AvgDiscPer + AvgDiscBaht)) AS myNetAmount"
            cmdText = cmdText & " FROM Transac_Detail td"
            cmdText = cmdText & " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
            cmdText = cmdText & " INNER JOIN Unit u ON (td.UnitCode = u.UnitCode)"
            cmdText = cmdText & " LEFT OUTER JOIN RefundType r ON (td.RTypeCode = r.RTypeCode)"
            cmdText = cmdText & " WHERE td.TransacType = '4'"
            cmdText = cmdText & " AND td.DocNo = " & CSQ(iDocNo)
            cmdText = cmdText & " ORDER BY td.Seq"

            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data (RefundDetail)!" & vbCrLf & ex.Message, _
                            "GetRefundDetailByDocNo", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing

        End Try
    End Function

    'Get All Refund No

    Public Function GetRefundNo(ByVal iFromDate As String _
                                , ByVal iToDate As String _
                                , ByVal iFromSalesNo As String _
                                , ByVal iToSalesNo As String) As DataSet
        ' Returns only the DocNo values of type '4' headers, filtered by two inclusive ranges at
        ' once. A header must fall inside both the DocDate range and the SalesNo range to be
        ' listed.
        Try
            cmdText = "SELECT DocNo FROM Transac_Header"
            cmdText = cmdText & " WHERE (DocDate Between " & CSQ(iFromDate)
            cmdText = cmdText & " AND " & CSQ(iToDate) & ")"
            cmdText = cmdText & " AND (SalesNo Between " & CSQ(iFromSalesNo)
            cmdText = cmdText & " AND " & CSQ(iToSalesNo) & ")"
            cmdText = cmdText & " AND TransacType = '4'"
            cmdText = cmdText & " ORDER BY DocNo"
            Dim xDataSet As New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read Transac_Header (" & "RefundHeader" & ") data!" & vbCrLf & ex.Message, _
                            "Error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

#End Region

#Region "For Mobile (No RefInvNo,RefInvDate)"

    ''' <summary>
    ''' Reads refund headers for the mobile side from RefundHeader, joined to Customer for CustName.
    ''' The inner join drops refunds whose CustNo has no Customer row. xByDocument chooses which
    ''' date the range applies to.
    ''' </summary>
    Public Function GetReturnHeaderByTime(ByVal xByDocument As Boolean, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim xDataSet As DataSet
        Try

            cmdText = "SELECT  th.SalesNo, th.RefundNo, th.RefundDate, th.CustNo, c.CustName, th.InvNumber"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    ' STR_TO_DATE parses RefundDate as yyyy/mm/dd text and date_format writes it
                    ' back as dd/mm/yyyy. In MySQL, a RefundDate in any other layout makes
                    ' STR_TO_DATE return NULL, so DocDateDisplay is NULL for that row.
                    cmdText = cmdText & " , date_format(STR_TO_DATE(RefundDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText = cmdText & ", CONVERT(VARCHAR(10), CAST(RefundDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText = cmdText & ", th.TotalAmount, th.VatTotal, th.NetTotal, th.RefundStatus"
            '2010-09-15 latitude longitude
            cmdText = cmdText & ", th.Latitude,th.Longitude"
            cmdText = cmdText & " FROM RefundHeader th INNER JOIN Customer c ON th.CustNo = c.CustNo"

            ' True filters on the refund's own date; False filters on when the record was last
            ' modified. The modified timestamp is first cut to yyyy/mm/dd text, by date_format on
            ' MySQL or CONVERT style 111 elsewhere. That drops the time of day, so a record
            ' changed late on iToDate still falls in range, and both bounds must use the same
            ' yyyy/mm/dd layout.
            If xByDocument Then
                cmdText = cmdText & " WHERE th.RefundDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                Select Case DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText = cmdText & " WHERE date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText = cmdText & " WHERE CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                End Select
            End If

            ' The security filters run after the WHERE clause exists and before ORDER BY is added.
            ' Filter_Security_Sales runs only when Filter_Security_Branch returns True. The branch
            ' filter gets the "th." prefix, while the sales filter gets an empty one.
            If Filter_Security_Branch(cmdText, False, "th.") Then
                Filter_Security_Sales(cmdText, False, "")
            End If

            ' Ordering by SalesNo, then RefundNo, keeps each salesperson's refunds together.
            cmdText = cmdText & " ORDER BY th.SalesNo, th.RefundNo"
            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & vbCrLf & ex.Message, _
                            "GetRefundHeaderByTime", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query as GetReturnHeaderByTime, limited to one SalesNo. No branch or sales security
    ''' filter is called here, so rows are limited only by SalesNo and the date range.
    ''' </summary>
    Public Function GetReturnHeaderBySalesByTime(ByVal xByDocument As Boolean, ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim xDataSet As DataSet
        Try


            cmdText = " SELECT  th.SalesNo, th.RefundNo, th.RefundDate, th.CustNo, c.CustName, th.InvNumber"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & ", date_format(STR_TO_DATE(RefundDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText = cmdText & ", CONVERT(VARCHAR(10), CAST(RefundDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText = cmdText & ", th.TotalAmount, th.VatTotal, th.NetTotal, th.RefundStatus"
            '2010-09-15 latitude longitude
            cmdText = cmdText & ", th.Latitude,th.Longitude"
            ' The SalesNo test opens the WHERE clause, so the date conditions below start with AND
            ' rather than WHERE.
            cmdText = cmdText & " FROM RefundHeader th INNER JOIN Customer c ON th.CustNo = c.CustNo WHERE th.SalesNo = " & CSQ(iSalesNo)

            If xByDocument Then
                cmdText = cmdText & " AND th.RefundDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                Select Case DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText = cmdText & " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText = cmdText & " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                End Select
            End If

            cmdText = cmdText & " ORDER BY th.SalesNo, th.RefundNo"
            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & vbCrLf & ex.Message, _
                            "GetRefundHeaderBySalesByTime", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Credit-note counterpart of GetReturnHeaderByTime, read from Transac_Header rows of
    ''' TransacType '4'. Where the refund query reads RefundNo, RefundDate, InvNumber, TotalAmount,
    ''' RefundStatus and Longitude, this one reads DocNo, DocDate, RefNo, TotalAfterDisc, DocStatus
    ''' and Longtitude. The table is still named RefundHeader.
    ''' </summary>
    Public Function GetCNHeaderByTime(ByVal xByDocument As Boolean, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim xDataSet As DataSet
        Try
            cmdText = "SELECT  th.SalesNo, th.DocNo, th.DocDate, th.CustNo, c.CustName, th.RefNo"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & " , date_format(STR_TO_DATE(DocDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText = cmdText & ", CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText = cmdText & ", th.TotalAfterDisc, th.VatTotal, th.NetTotal, th.DocStatus"
            '2010-09-15 latitude longitude
            cmdText = cmdText & ", th.Latitude,th.Longtitude"
            ' The type test already opens the WHERE clause, so both date branches below append
            ' with AND.
            cmdText = cmdText & " FROM Transac_Header th INNER JOIN Customer c ON th.CustNo = c.CustNo WHERE th.TransacType = '4'"

            If xByDocument Then
                cmdText = cmdText & " AND th.DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                Select Case DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText = cmdText & " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText = cmdText & " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                End Select
            End If

            ' Same security filter order as in GetReturnHeaderByTime: the sales filter is applied
            ' only when the branch filter returns True.
            If Filter_Security_Branch(cmdText, False, "th.") Then
                Filter_Security_Sales(cmdText, False, "")
            End If

            cmdText = cmdText & " ORDER BY th.SalesNo, th.DocNo"
            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & vbCrLf & ex.Message, _
                            "GetRefundHeaderByTime", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Per-salesperson form of GetCNHeaderByTime. Like GetReturnHeaderBySalesByTime, it calls no
    ''' security filter, so only TransacType, SalesNo and the date range limit the rows.
    ''' </summary>
    Public Function GetCNHeaderBySalesByTime(ByVal xByDocument As Boolean, ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Dim xDataSet As DataSet
        Try
            cmdText = " SELECT  th.SalesNo, th.DocNo, th.DocDate, th.CustNo, c.CustName, th.RefNo"
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText = cmdText & ", date_format(STR_TO_DATE(DocDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText = cmdText & ", CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText = cmdText & ", th.TotalAfterDisc, th.VatTotal, th.NetTotal, th.DocStatus"
            '2010-09-15 latitude longitude
            cmdText = cmdText & ", th.Latitude,th.Longtitude"
            cmdText = cmdText & " FROM Transac_Header th INNER JOIN Customer c ON th.CustNo = c.CustNo WHERE th.TransacType = '4' AND th.SalesNo = " & CSQ(iSalesNo)
            If xByDocument Then
                cmdText = cmdText & " AND th.DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                Select Case DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText = cmdText & " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText = cmdText & " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                End Select
            End If
            ' Ordering is the same as in GetCNHeaderByTime, so both credit-note header lists come
            ' back grouped by salesperson and then by document number.
            cmdText = cmdText & " ORDER BY th.SalesNo, th.DocNo"
            xDataSet = New DataSet
            Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & vbCrLf & ex.Message, _
                            "GetRefundHeaderBySalesByTime", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

#End Region

#End Region

End Class
