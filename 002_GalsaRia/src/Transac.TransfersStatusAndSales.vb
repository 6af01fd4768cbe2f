' Builds SQL text against Transac_Header and Transac_Detail for header, detail and period-summary
' reads, for status and export-flag updates, and for an existence check, branching on
' LANRERO.DB_DRIVER where MySQL and the other server need different date functions. Each method
' writes its statement into the shared cmdText field and then calls Fill_DataSet, Execute_NonQuery
' or Execute_Scalar_Integer with no arguments, so the statement must be complete before that call
' and is overwritten by the next method. Detail readers take a single DocNo, such as those the
' header readers return. The Export flag written by UpdateExportFlag is the one the iModifiedOnly
' filters read back. Errors are shown in a message box instead of being raised, and the DataSet
' readers then return Nothing.
Option Compare Text

Partial Public Class Transac
    Inherits Database

#Region "Public Method"

    ''' <summary>
    ''' Returns headers with TransacType '1', DocStatus 'F' and a non-empty RefNo in table
    ''' "TransferHeader", filtered by either DocDate or the modification date depending on
    ''' xByDocument. iFromDate and iToDate are compared as text, so they must be in the yyyy/mm/dd
    ''' form that both filters produce. In that form, text order matches date order.
    ''' </summary>
    Public Function GetTransferHeaderByTime(ByVal xByDocument As Boolean, ByVal iFromDate As String, ByVal iToDate As String) As DataSet

        Try
            cmdText = " SELECT " & _
                " th.SalesNo, th.DocNo, th.DocDate, th.RefNo"

            ' Both branches produce DocDateDisplay as dd/mm/yyyy. MySQL parses the stored
            ' yyyy/mm/dd text and reformats it, while the other server casts to DATETIME and
            ' applies style 103. Option Compare Text lets the driver name match regardless of
            ' case.
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText &= " , date_format(STR_TO_DATE(DocDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText &= ", CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText &= ", th.DocStatus " & _
                "FROM Transac_Header th " & _
                "WHERE th.TransacType = '1' AND th.RefNo <> '' " & _
                "AND th.DocStatus = 'F'"
            If xByDocument Then
                cmdText &= " AND th.DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                ' Document_Modified is cut to yyyy/mm/dd text (style 111 on the non-MySQL path)
                ' before the Between. This drops the time part, so a change made at any hour of
                ' iToDate's day still falls inside the range.
                Select Case LANRERO.DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText &= " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText &= " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)

                End Select
            End If
            ' Filter_Security_Sales runs only when Filter_Security_Branch returns True. Both
            ' receive the statement before ORDER BY is appended.
            If Filter_Security_Branch(cmdText, False, "") Then Filter_Security_Sales(cmdText, False, "")
            cmdText &= " ORDER BY th.SalesNo, th.DocDate, th.DocNo"
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "TransferHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransferHeader data!" & vbNewLine & ex.Message, "GetTransferHeaderByTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same query as GetTransferHeaderByTime, narrowed to one SalesNo and without the security
    ''' filters. It is ordered by DocDate then DocNo, since only one SalesNo can appear.
    ''' </summary>
    Public Function GetTransferHeaderBySalesByTime(ByVal xByDocument As Boolean, ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataSet

        Try

            cmdText = "SELECT " & _
                " th.SalesNo, th.DocNo, th.DocDate, th.RefNo"
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText &= ", date_format(STR_TO_DATE(DocDate,'%Y/%m/%d'),'%d/%m/%Y') AS DocDateDisplay"
                Case Else
                    cmdText &= ", CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) AS DocDateDisplay"
            End Select
            cmdText &= ", th.DocStatus " & _
                "FROM Transac_Header th " & _
                "WHERE th.TransacType = '1' AND th.RefNo <> '' AND th.SalesNo = " & CSQ(iSalesNo) & _
                " AND th.DocStatus = 'F'"
            If xByDocument Then
                cmdText &= " AND th.DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Else
                Select Case LANRERO.DB_DRIVER
                    Case "MySQL ODBC"
                        cmdText &= " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
                    Case Else
                        cmdText &= " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)

                End Select
            End If
            cmdText &= " ORDER BY th.DocDate, th.DocNo"
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "TransferHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransferHeader data!" & vbNewLine & ex.Message, "GetTransferHeaderBySalesByTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    Public Function GetTransferDetailByDocNo(ByVal iDocNo As String) As DataSet

        Try
            ' QtyDisplay converts the stored quantity into the line's unit: a Qty of 24 with a
            ' UnitFactor of 12 shows as 2. The inner joins drop any line whose ItemCode or
            ' UnitCode has no match in Item or Unit.
            cmdText = "SELECT td.DocNo, td.Seq, td.ItemCode, i.ItemDesc, td.Qty, (td.Qty / td.UnitFactor) as QtyDisplay, td.UnitCode, u.UnitName, td.TranNote" & _
                            " FROM Transac_Detail td INNER JOIN Item i ON (td.ItemCode = i.ItemCode) INNER JOIN Unit u ON (td.UnitCode = u.UnitCode)" & _
                            " WHERE td.TransacType = '1' AND td.DocNo = " & CSQ(iDocNo) & _
                            " ORDER BY td.Seq"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "TransferDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data (RefundDetail)!" & vbNewLine & ex.Message, "GetTransferDetailByDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets Export to iExport on every header of type iDocType whose DocDate lies in the range, and
    ''' returns the affected row count held in recordAffect. The readers' iModifiedOnly option picks
    ''' rows whose Export is 0 or NULL, so writing a nonzero value here takes those rows out of such
    ''' reads.
    ''' </summary>
    Public Function UpdateExportFlag(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocType As String, ByVal iExport As Int16) As Int16

        Try
            cmdText = " UPDATE Transac_Header SET Export = " & iExport
            ' Assigning last_modified to itself keeps its stored value in the same statement that
            ' changes Export.
            cmdText &= ", last_modified = last_modified"
            cmdText &= " WHERE TransacType = " & CSQ(iDocType)
            cmdText &= " AND DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)

            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & vbNewLine & ex.Message, "UpdateExportFlag", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    ''' <summary>
    ''' Only a document still in status 'N' changes; any other current status gives 0 affected rows.
    ''' Save_Log is called only when at least one row changed, and it records the exact statement
    ''' text.
    ''' </summary>
    Public Function UpdateDocStatus_ToCancel(ByVal iDocNo As String, ByVal iDocType As String, ByVal iStatus As String) As Int16

        Try
            cmdText = "UPDATE Transac_Header SET DocStatus = " & CSQ(iStatus) & " WHERE DocNo = " & CSQ(iDocNo) _
                    & " AND TransacType = " & CSQ(iDocType) & " AND DocStatus = 'N'"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbNewLine & ex.Message, "UpdateDocStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    ''' <summary>
    ''' Unlike UpdateDocStatus_ToCancel, this sets the new status whatever the current one is. The
    ''' four-argument overload below adds a required old status.
    ''' </summary>
    Public Function UpdateDocStatus1(ByVal iDocNo As String, ByVal iDocType As String, ByVal iStatus As String) As Int16

        Try
            cmdText = "UPDATE Transac_Header SET DocStatus = " & CSQ(iStatus) & " WHERE DocNo = " & CSQ(iDocNo) & " AND TransacType = " & CSQ(iDocType)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbNewLine & ex.Message, "UpdateDocStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    Public Function UpdateDocStatus1(ByVal iDocNo As String, ByVal iDocType As String, ByVal iStatus As String, ByVal xOldStatus As String) As Int16

        Try
            ' Only documents currently in status xOldStatus are updated.
            cmdText = "UPDATE Transac_Header SET DocStatus = " & CSQ(iStatus) & " WHERE DocNo = " & CSQ(iDocNo) _
                    & " AND TransacType = " & CSQ(iDocType) & " AND DocStatus = " & CSQ(xOldStatus)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbNewLine & ex.Message, "UpdateDocStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect

    End Function

    ''' <summary>
    ''' Returns one row per distinct GroupCode, DocDate and SalesNo among TransacType '3' headers of
    ''' customers with PayType 'CA'. The GROUP BY has no aggregates and only removes duplicates, so
    ''' many such documents by one salesman on one day for one group yield a single row.
    ''' </summary>
    Public Function GetSalesHeaderCashByDateByStatus_(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet

        Try
            cmdText = "SELECT c.GroupCode, th.DocDate, th.SalesNo"
            cmdText &= " FROM Transac_Header th"
            cmdText &= " INNER JOIN Customer c ON th.CustNo = c.CustNo"
            cmdText &= " WHERE (th.DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND th.TransacType = '3'"
            ' iDocStatus passes through CSQ as one item of the In list.
            cmdText &= " AND th.DocStatus In (" & CSQ(iDocStatus) & ")"
            cmdText &= " AND c.PayType = 'CA'"
            ' With iModifiedOnly, only headers not yet flagged through UpdateExportFlag (Export 0
            ' or NULL) are read.
            If iModifiedOnly Then
                cmdText &= " AND (th.Export = 0 Or th.Export IS NULL)"
            End If

            cmdText &= " GROUP BY c.GroupCode, th.DocDate, th.SalesNo"

            cmdText &= " ORDER BY c.GroupCode"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesHeaderCash")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesHeaderCash data!" & vbNewLine & ex.Message, "GetSalesHeaderCashByDateByStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Unlike the PayType 'CA' reader, this returns each header separately with its DocNo and
    ''' CustNo, and it tests PayType 'CR' through a subquery instead of a join. It also joins
    ''' RouteInfo by SalesNo, so a header whose SalesNo has no RouteInfo row is dropped.
    ''' </summary>
    Public Function GetSalesHeaderCreditByDateByStatus_(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet

        Try
            cmdText = "SELECT r.RouteNo, th.DocNo, th.CustNo, th.DocDate, th.SalesNo"
            cmdText &= " FROM Transac_Header th"
            cmdText &= " INNER JOIN RouteInfo r ON th.SalesNo = r.SalesNo"
            cmdText &= " WHERE (th.DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND th.TransacType = '3'"
            cmdText &= " AND th.DocStatus In (" & CSQ(iDocStatus) & ")"
            cmdText &= " AND th.CustNo In (SELECT CustNo FROM Customer WHERE PayType = 'CR')"
            If iModifiedOnly Then
                cmdText &= " AND (th.Export = 0 Or th.Export IS NULL)"
            End If

            cmdText &= " ORDER BY r.RouteNo, th.DocNo"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesHeaderCredit")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesHeaderCredit data!" & vbNewLine & ex.Message, "GetSalesHeaderCreditByDateByStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Totals quantity, net amount and the six discount columns per route, item and IsFree across
    ''' the matching PayType 'CA' lines. Free and charged lines of the same item therefore come back
    ''' as separate rows. The header join matches both DocNo and TransacType, which ties each line
    ''' only to the header of its own type.
    ''' </summary>
    Public Function GetSalesDetailCashByRoute_(ByVal iFromDate As String, ByVal iToDate As String, ByVal iRouteNo As String, ByVal iDocStatus As String) As DataSet

        Try
            cmdText = "SELECT r.RouteNo, td.ItemCode, td.IsFree, i.ItemDesc, i.PackSize, i.UnitName, Sum(td.Qty)as SumQty, Sum(td.NetAmount) as SumNetAmount"
            cmdText &= ", Sum(td.ItemDisc + td.AvgGroupDisc + td.AvgCustDisc + td.AvgShopTypeDisc + td.AvgDiscPer + td.AvgDiscBaht) as SumDiscount"
            cmdText &= " FROM Transac_Detail td"
            cmdText &= " INNER JOIN Transac_Header th ON (td.DocNo = th.DocNo  AND td.TransacType = th.TransacType)"
            cmdText &= " INNER JOIN RouteInfo r ON (th.SalesNo = r.SalesNo)"
            cmdText &= " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
            cmdText &= " WHERE th.CustNo In (SELECT CustNo FROM Customer WHERE PayType = 'CA')"
            cmdText &= " AND th.DocStatus In (" & CSQ(iDocStatus) & ")"
            cmdText &= " AND (th.DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND r.RouteNo = " & CSQ(iRouteNo)
            cmdText &= " AND td.TransacType='3'"
            cmdText &= " GROUP BY r.RouteNo, td.ItemCode, td.IsFree, i.ItemDesc, i.PackSize, i.UnitName"

            cmdText &= " ORDER BY r.RouteNo, td.ItemCode, td.IsFree"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesDetailCash")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesDetailCash data!" & vbNewLine & ex.Message, "GetSalesDetailCashByRoute", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Line-level read of one PayType 'CR' document, with no date or status filter. Discount is the
    ''' per-line sum of the same six columns that GetSalesDetailCashByRoute_ totals. The result is
    ''' empty when iDocNo belongs to a customer whose PayType is not 'CR'.
    ''' </summary>
    Public Function GetSalesDetailCreditByDocNo_(ByVal iDocNo As String) As DataSet

        Try
            cmdText = "SELECT r.RouteNo, td.DocNo, td.ItemCode, td.IsFree, i.ItemDesc, i.PackSize, i.UnitName, td.Qty, td.NetAmount"
            cmdText &= ", (td.ItemDisc + td.AvgGroupDisc + td.AvgCustDisc + td.AvgShopTypeDisc + td.AvgDiscPer + td.AvgDiscBaht) as Discount"
            cmdText &= " FROM Transac_Detail td"
            cmdText &= " INNER JOIN Transac_Header th ON (td.DocNo = th.DocNo  AND td.TransacType = th.TransacType)"
            cmdText &= " INNER JOIN RouteInfo r ON (th.SalesNo = r.SalesNo)"
            cmdText &= " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
            cmdText &= " WHERE th.CustNo In (SELECT CustNo FROM Customer WHERE PayType = 'CR')"
            cmdText &= " AND td.DocNo = " & CSQ(iDocNo)
            cmdText &= " AND td.TransacType='3'"

            cmdText &= " ORDER BY td.ItemCode, td.IsFree"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesDetailCredit")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesDetailCredit data!" & vbNewLine & ex.Message, "GetSalesDetailCreditByDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads TransacType '4' headers in the date range, with RouteNo from RouteInfo and RefNo
    ''' returned alongside. No PayType filter applies here.
    ''' </summary>
    Public Function GetCreditMemoHeaderByDateByStatus(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet

        Try
            cmdText = "SELECT r.RouteNo, th.DocNo, th.CustNo, th.DocDate, th.SalesNo, th.RefNo"
            cmdText &= " FROM Transac_Header th"
            cmdText &= " INNER JOIN RouteInfo r ON th.SalesNo = r.SalesNo"
            cmdText &= " WHERE (th.DocDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            cmdText &= " AND th.TransacType = '4'"
            cmdText &= " AND th.DocStatus In (" & CSQ(iDocStatus) & ")"
            If iModifiedOnly Then
                cmdText &= " AND (th.Export = 0 Or th.Export IS NULL)"
            End If

            cmdText &= " ORDER BY r.RouteNo, th.DocNo"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "RefundHeader")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & vbNewLine & ex.Message, "GetCreditMemoHeaderByDateByStatus", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads the lines of one TransacType '4' document with route, description and pack data.
    ''' Unlike the sales detail readers, it has no discount column.
    ''' </summary>
    Public Function GetCreditMemoDetailByDocNo(ByVal iDocNo As String) As DataSet

        Try
            cmdText = "SELECT r.RouteNo, td.DocNo, td.ItemCode, i.ItemDesc, i.PackSize, i.UnitName, td.Qty, td.NetAmount"
            cmdText &= " FROM Transac_Detail td"
            cmdText &= " INNER JOIN Transac_Header th ON (td.DocNo = th.DocNo  AND td.TransacType = th.TransacType)"
            cmdText &= " INNER JOIN RouteInfo r ON (th.SalesNo = r.SalesNo)"
            cmdText &= " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
            cmdText &= " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText &= " AND td.TransacType='4'"

            cmdText &= " ORDER BY td.ItemCode"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "RefundDetail")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundDetail data!" & vbNewLine & ex.Message, "GetCreditMemoDetailByDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists each distinct "yyyy/mm" prefix of DocDate among headers with EndPeriod 0 and a status
    ''' other than 'C' or 'N'. A header dated yyyy/mm/dd contributes its first seven characters,
    ''' which is the form the period readers compare against.
    ''' </summary>
    Public Function GetPeriod() As DataSet

        Try
            cmdText = "SELECT Left(Transac_Header.DocDate,7) AS DocYear"
            cmdText &= " FROM Transac_Header"
            cmdText &= " WHERE Transac_Header.DocStatus Not In ('C','N')"
            cmdText &= " AND Transac_Header.EndPeriod = 0"
            cmdText &= " GROUP BY DocYear"
            cmdText &= " ORDER BY DocYear"

            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "PeriodYear")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read PeriodYear data!" & vbNewLine & ex.Message, "GetPeriod", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Counts headers with the given DocNo and a TransacType mapped from DocType. "11" becomes 'A',
    ''' "12" becomes 'B', and any other value is used unchanged, so DocType "12" looks for type 'B'
    ''' while "3" looks for type '3'. The function returns True when the count is above zero.
    ''' </summary>
    Public Function DocumentExist(ByVal DocNo As String, ByVal DocType As String) As Boolean

        Try
            cmdText = "SELECT Count(DocNo)As CountDoc FROM  Transac_Header WHERE DocNo = " & CSQ(DocNo)
            Select Case DocType
                Case "11"
                    cmdText &= " AND TransacType = " & CSQ("A")
                Case "12"
                    cmdText &= " AND TransacType = " & CSQ("B")
                Case Else
                    cmdText &= " AND TransacType = " & CSQ(DocType)
            End Select
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' After the message box, the function ends without a Return, so the caller receives
            ' False.
            MessageBox.Show("Could not read Transac_Header data!" & vbNewLine & ex.Message, "DocumentExist", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Sets the statement of the period readers: invoice lines (TransacType '3', cancelled
    ''' documents left out) whose DocDate year and month ("yyyy/mm", as GetPeriod reads it) lie
    ''' between the two given, summed per item or per period, and with a route only those of its
    ''' salesmen. The route and the year-months are bound to the shared command as ODBC parameters,
    ''' which the caller clears.
    ''' </summary>
    Private Sub Set_SalesTransacByPeriod(ByVal iByItem As Boolean, ByVal iRouteNo As String, ByVal iFromYearMonth As String, ByVal iToYearMonth As String)
        ' A route filter applies only when iRouteNo is not Nothing. An empty string still counts
        ' as a route and adds the RouteInfo join.
        Dim xByRoute As Boolean = iRouteNo IsNot Nothing
        ' xKey serves as the head of the select list, the GROUP BY and the ORDER BY. By item with
        ' a route it is "r.RouteNo, td.ItemCode, td.IsFree, i.ItemDesc, i.PackSize, i.UnitName";
        ' by period without a route it is only "Left(th.DocDate,7)".
        Dim xKey As String = If(xByRoute, "r.RouteNo, ", "") & If(iByItem, "td.ItemCode, td.IsFree, i.ItemDesc, i.PackSize, i.UnitName", "Left(th.DocDate,7)")
        ' The DocPeriod alias is added only in the select list, because xKey must stay a plain
        ' expression when it is reused for GROUP BY and ORDER BY.
        cmdText = "SELECT " & xKey & If(iByItem, "", " AS DocPeriod") & ", Sum(td.Qty) AS SumQty, Sum(td.NetAmount) AS SumNetAmount"
        cmdText &= ", Sum(td.ItemDisc + td.AvgGroupDisc + td.AvgCustDisc + td.AvgShopTypeDisc + td.AvgDiscPer + td.AvgDiscBaht) AS SumDiscount"
        cmdText &= " FROM Transac_Detail td"
        cmdText &= " INNER JOIN Transac_Header th ON (td.DocNo = th.DocNo AND td.TransacType = th.TransacType)"
        If xByRoute Then cmdText &= " INNER JOIN RouteInfo r ON (th.SalesNo = r.SalesNo)"
        If iByItem Then cmdText &= " INNER JOIN Item i ON (td.ItemCode = i.ItemCode)"
        ' Unlike the PayType 'CA' and 'CR' readers, this counts every status but 'C' and applies
        ' no PayType filter.
        cmdText &= " WHERE td.TransacType = '3' AND th.DocStatus <> 'C'"
        If xByRoute Then cmdText &= " AND r.RouteNo = ?"
        cmdText &= " AND Left(th.DocDate,7) Between ? AND ?"
        cmdText &= " GROUP BY " & xKey & " ORDER BY " & xKey
        ' ODBC binds ? markers by position and ignores the empty names, so values are added in
        ' statement order: the route first when present, then the from and to year-months.
        For Each xValue As String In If(xByRoute, {iRouteNo, iFromYearMonth, iToYearMonth}, {iFromYearMonth, iToYearMonth})
            ODBC_Command.Parameters.AddWithValue("", xValue)
        Next
    End Sub

    ''' <summary>
    ''' Per-item totals over all routes for the year-month range.
    ''' </summary>
    Public Function GetTotalItemByPeriod(ByVal iFromYearMonth As String, ByVal iToYearMonth As String) As DataSet

        Try
            Set_SalesTransacByPeriod(True, Nothing, iFromYearMonth, iToYearMonth)
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesTransac")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesTransac data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            ' Parameters added by Set_SalesTransacByPeriod stay on the shared ODBC_Command until
            ' cleared here. Without this they would be bound to the next statement, and the
            ' Finally clears them even when the fill fails.
            ODBC_Command.Parameters.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Per-item totals limited to the salesmen of one route.
    ''' </summary>
    Public Function GetTotalItemByRouteByPeriod(ByVal iRouteNo As String, ByVal iFromYearMonth As String, ByVal iToYearMonth As String) As DataSet

        Try
            Set_SalesTransacByPeriod(True, iRouteNo, iFromYearMonth, iToYearMonth)
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesTransac")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesTransac data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            ODBC_Command.Parameters.Clear()
        End Try

    End Function

    ''' <summary>
    ''' One row of totals per year-month, over all routes.
    ''' </summary>
    Public Function GetSummarySalesTransacByPeriod(ByVal iFromYearMonth As String, ByVal iToYearMonth As String) As DataSet

        Try
            Set_SalesTransacByPeriod(False, Nothing, iFromYearMonth, iToYearMonth)
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesTransac")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesTransac data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            ODBC_Command.Parameters.Clear()
        End Try

    End Function

    ''' <summary>
    ''' One row of totals per year-month for one route, with RouteNo leading each row.
    ''' </summary>
    Public Function GetSummarySalesTransacByRouteByPeriod(ByVal iRouteNo As String, ByVal iFromYearMonth As String, ByVal iToYearMonth As String) As DataSet

        Try
            Set_SalesTransacByPeriod(False, iRouteNo, iFromYearMonth, iToYearMonth)
            Dim xDataSet As New DataSet
            Call Fill_DataSet(xDataSet, "SalesTransac")
            Return xDataSet
        Catch ex As Exception
            MessageBox.Show("Could not read SalesTransac data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            ODBC_Command.Parameters.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Sums detail quantities of TransacType '1' headers for one SalesNo whose Date1 equals
    ''' iLastLoadDate exactly and whose UpdateStk is 1.
    ''' </summary>
    Public Function GetRequisitionQty(ByVal iSalesNo As String, ByVal iLastLoadDate As String) As Integer

        Try
            cmdText = "SELECT SUM(d.Qty) FROM Transac_Header h INNER JOIN Transac_Detail d ON (h.DocNo = d.DocNo AND h.TransacType = d.TransacType)" _
                & " WHERE h.TransacType = '1' AND h.SalesNo = " & CSQ(iSalesNo) & " AND h.Date1 = " & CSQ(iLastLoadDate) & " AND h.UpdateStk = 1"

            Return Execute_Scalar_Integer()
        Catch ex As Exception
            ' After the message box, the function falls through and returns 0.
            MessageBox.Show("Could not read sales transaction data!" & vbNewLine & ex.Message, "GetRequisitionQty", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

#End Region

End Class
