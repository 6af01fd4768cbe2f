' Reads and updates OrderHeader/OrderDetail and RefundHeader/RefundDetail records for the Transac
' class, and writes order lines into Transac_Detail. Each method builds its SQL in the shared
' cmdText field and then calls an inherited executor (Execute_Scalar_Integer,
' Execute_Scalar_String, Fill_DataSet, Fill_DataTable or Execute_NonQuery) that runs that text. So
' cmdText must be fully built before that call, and the next method overwrites it. Every method
' catches its own exceptions, shows them in a MessageBox and returns a fallback value instead of
' rethrowing. Transac_Detail rows link back to their source through th.RefNo and td.SuggestQty:
' the create-from queries read these links and AddTransacDetail_OB writes them.
Option Compare Text

Partial Public Class Transac
    Inherits Database


    ''' <summary>
    ''' Counts the refund's RefundDetail lines whose ReturnedQty is above zero, with NULL counted as
    ''' 0, and returns True as soon as one line qualifies. Example: lines with ReturnedQty NULL, 0
    ''' and 2 give a count of 1, so the result is True.
    ''' </summary>
    Public Function Has_CN_Returned(ByVal iOrderNo As String) As Boolean
        Try
            ' iOrderNo is compared with RefundNo, so callers must pass a refund number here
            ' whatever the parameter is called.
            cmdText = "SELECT COUNT(*) FROM RefundDetail WHERE ISNULL(ReturnedQty,0) > 0  AND RefundNo =" & CSQ(iOrderNo)
            Dim icount As Integer = Execute_Scalar_Integer()
            If icount = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' After an error the function returns True, so the caller treats the refund as
            ' returned and does not change it.
            MessageBox.Show(ex.Message, "Has_CN_Returned")
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Transfer OrderBooking
    ''' </summary>
    Public Function Get_OB_TransferQty(ByVal iOrderNo As String, ByVal iItemCode As String, ByVal iSeq As Integer) As Integer

        Try

            ' Reads TransferQty for one order line identified by order number, item code and Seq.
            ' If an exception is caught, the function reaches End Function and returns 0, the
            ' Integer default.
            cmdText = " SELECT d1.TransferQty from OrderDetail d1 WHERE d1.OrderNo = " & CSQ(iOrderNo)
            cmdText += " AND d1.ItemCode = " & CSQ(iItemCode)
            cmdText += " AND d1.Seq =" & iSeq
            Return Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OB_TransferQty")
        End Try

    End Function


    ''' <summary>
    ''' Transac OrderBooking
    ''' </summary>
    Public Function Get_OB_Header(ByVal iReqNo As String) As DataSet
        Try
            cmdText = "SELECT OrderNo, OrderDate"
            ' Both branches turn stored yyyy/mm/dd text into dd/mm/yyyy display text: MySQL parses
            ' it with STR_TO_DATE and reformats it, while other drivers cast it to DATETIME and
            ' use CONVERT style 103. Option Compare Text lets the driver name match regardless of
            ' case.
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText += ", date_format(STR_TO_DATE(OrderDate,'%Y/%m/%d'),'%d/%m/%Y') AS ReqDateDisplay"
                    ' The CASE keeps an empty ShipDate as an empty string instead of passing it
                    ' through the date conversion. The SQL Server branch below does the same.
                    cmdText += " , (CASE ShipDate WHEN '' then '' ELSE date_format(STR_TO_DATE(ShipDate,'%Y/%m/%d'),'%d/%m/%Y') END ) AS ShipDateDisplay"

                Case Else
                    cmdText += ", CONVERT(VARCHAR(10), CAST(OrderDate AS DATETIME), 103) AS ReqDateDisplay"
                    cmdText += ", (CASE ShipDate WHEN '' then '' ELSE CONVERT(VARCHAR(10), CAST(ShipDate AS DATETIME), 103) END ) AS ShipDateDisplay"

            End Select

            ' The raw ShipDate is selected as well, so callers get both the stored text and the
            ' display form.
            cmdText += " ,SalesNo, VanNo, ShipDate,OrderStatus,last_modified"
            cmdText += " ,CompanyID,BranchCode,CustNo,TotalBeforeDisc,DiscPerAmt,DiscBaht,TotalCoupon,TotalUseDisc,CustDisc,NetTotal,OverCreditAmt FROM OrderHeader"
            cmdText += " WHERE OrderNo = " & CSQ(iReqNo)

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "OBHeader")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read OrderHeader)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Callers get Nothing after an error, so they must test the result before reading its
            ' OBHeader table.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Transac PreCN
    ''' </summary>
    Public Function Get_PreCN_Header(ByVal iReqNo As String) As DataSet
        Try
            ' SELECT * returns every RefundHeader column, and the driver-specific ReqDateDisplay
            ' column is added after them. The result table is named Header.
            cmdText = "SELECT * "
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText += ", date_format(STR_TO_DATE(RefundDate,'%Y/%m/%d'),'%d/%m/%Y') AS ReqDateDisplay"


                Case Else
                    cmdText += ", CONVERT(VARCHAR(10), CAST(RefundDate AS DATETIME), 103) AS ReqDateDisplay"

            End Select

            cmdText += " FROM RefundHeader"
            cmdText += " WHERE RefundNo = " & CSQ(iReqNo)

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "Header")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Transac PreCN
    ''' </summary>
    Public Function Get_PreCN_Status(ByVal iDocNo As String) As String
        ' CheckStatus is returned only when an exception is caught; otherwise the value from
        ' Execute_Scalar_String is returned directly.
        Dim CheckStatus As String = ""
        Try
            cmdText = " SELECT RefundStatus from RefundHeader WHERE RefundNo = " & CSQ(iDocNo)

            Return Execute_Scalar_String()


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_PreCN_Status")
        End Try
        Return CheckStatus
    End Function


    ''' <summary>
    ''' Transac PreOB
    ''' </summary>
    Public Function Get_OB_OrderStatus(ByVal iOrderNo As String) As String
        ' Same pattern as Get_PreCN_Status: the empty CheckStatus is the result only after an
        ' error.
        Dim CheckStatus As String = ""


        Try
            cmdText = " SELECT OrderStatus from OrderHeader WHERE OrderNo = " & CSQ(iOrderNo)

            Return Execute_Scalar_String()


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OB_OrderStatus")
        End Try
        Return CheckStatus
    End Function

    ''' <summary>
    '''  Transac PreOB
    ''' </summary>
    Public Function Get_OB_BookedQty(ByVal iOrderNo As String, ByVal iItemCode As String, ByVal iSeq As Integer) As Integer

        Try

            ' Same lookup as Get_OB_TransferQty but reads OrderQty. An error here also makes the
            ' function return 0.
            cmdText = " SELECT d1.OrderQty from OrderDetail d1 WHERE d1.OrderNo = " & CSQ(iOrderNo)
            cmdText += " AND d1.ItemCode = " & CSQ(iItemCode)
            cmdText += " AND d1.Seq =" & iSeq
            Return Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OB_TransferQty")
        End Try

    End Function

    ''' <summary>
    ''' Loads a document's Transac_Detail lines with item description, unit name and the TransferQty
    ''' still recorded on the source order line. The correlated subquery finds that line by treating
    ''' th.RefNo as OrderNo and td.SuggestQty as Seq, so rows created from an order must keep the
    ''' source Seq in SuggestQty. If no line matches, TransferQty is NULL.
    ''' </summary>
    Public Function GetTransacDetailByDocNo_CreateFrom_OB(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        Try
            'DocNo,TransacType,Seq,ItemCode,IsFree,PackSize,Qty,UnitCode
            'Cost,Price,Amount
            'ItemDisc,DiscLevel1,DiscLevel2,DiscLevel3,ItemDiscPerAmt,ItemDiscBaht
            'AvgGroupDisc,GroupDiscLevel1,GroupDiscLevel2,GroupDiscLevel3,GroupDiscPerAmt,GroupDiscBaht
            'AvgCustDisc,AvgShopTypeDisc,AvgDiscPer,AvgDiscBaht,NetAmount,VatAmount
            'FreeBy,Selected,WhsCode
            'ItemPoint,GroupPoint
            'FlagFree
            'FreeByPromType,FreeByPromNo,FreeByPromCode,FreeByStepNo
            'GLAccount
            'OrderType
            'PointByPromType,PointByPromNo,PointByPromCode
            'FreeItemDisc,FreeDiscLevel1,FreeDiscLevel2,FreeDiscLevel3,FreeItemDiscPerAmt,FreeItemDiscBaht
            'FreeAvgGroupDisc,FreeGroupDiscLevel1,FreeGroupDiscLevel2,FreeGroupDiscLevel3,FreeGroupDiscPerAmt,FreeGroupDiscBaht
            cmdText = "SELECT td.*, i.ItemDesc, td.IsFree, u.UnitName, (SELECT d1.TransferQty from OrderDetail d1 WHERE d1.OrderNo = th.RefNo AND d1.ItemCode = td.ItemCode AND d1.Seq = td.SuggestQty) AS TransferQty "
            cmdText += " FROM Transac_Detail td"
            ' Joining on both DocNo and TransacType stops the query from matching headers of other
            ' transaction types that use the same DocNo.
            cmdText += " INNER JOIN Transac_Header th ON td.DocNo = th.DocNo AND td.TransacType = th.TransacType "
            ' These inner joins drop any detail line whose ItemCode or UnitCode has no matching
            ' Item or Unit row.
            cmdText += " INNER JOIN Item i ON td.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u ON td.UnitCode = u.UnitCode"

            cmdText += " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText += " AND td.TransacType = " & CSQ(iDocType)
            cmdText += " ORDER BY td.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "TransacDetail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & vbCrLf & ex.Message, "GetTransacDetailByDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Nothing is the failure signal here, just as in the header readers.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Transac Detail where Create From
    ''' </summary>
    Public Function GetTransacDetailByDocNo_CreateFrom_CN(ByVal iDocNo As String, ByVal iDocType As String) As DataSet
        ' Same query as the order version, except the subquery reads ReturnedQty from
        ' RefundDetail, matching th.RefNo to RefundNo and td.SuggestQty to Seq. The result table
        ' keeps the same name, TransacDetail.
        Try
            'DocNo,TransacType,Seq,ItemCode,IsFree,PackSize,Qty,UnitCode
            'Cost,Price,Amount
            'ItemDisc,DiscLevel1,DiscLevel2,DiscLevel3,ItemDiscPerAmt,ItemDiscBaht
            'AvgGroupDisc,GroupDiscLevel1,GroupDiscLevel2,GroupDiscLevel3,GroupDiscPerAmt,GroupDiscBaht
            'AvgCustDisc,AvgShopTypeDisc,AvgDiscPer,AvgDiscBaht,NetAmount,VatAmount
            'FreeBy,Selected,WhsCode
            'ItemPoint,GroupPoint
            'FlagFree
            'FreeByPromType,FreeByPromNo,FreeByPromCode,FreeByStepNo
            'GLAccount
            'OrderType
            'PointByPromType,PointByPromNo,PointByPromCode
            'FreeItemDisc,FreeDiscLevel1,FreeDiscLevel2,FreeDiscLevel3,FreeItemDiscPerAmt,FreeItemDiscBaht
            'FreeAvgGroupDisc,FreeGroupDiscLevel1,FreeGroupDiscLevel2,FreeGroupDiscLevel3,FreeGroupDiscPerAmt,FreeGroupDiscBaht
            cmdText = "SELECT td.*, i.ItemDesc, td.IsFree, u.UnitName, (SELECT d1.ReturnedQty from RefundDetail d1 WHERE d1.RefundNo = th.RefNo AND d1.ItemCode = td.ItemCode AND d1.Seq = td.SuggestQty) AS ReturnedQty "
            cmdText += " FROM Transac_Detail td"
            cmdText += " INNER JOIN Transac_Header th ON td.DocNo = th.DocNo AND td.TransacType = th.TransacType "
            cmdText += " INNER JOIN Item i ON td.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u ON td.UnitCode = u.UnitCode"

            cmdText += " WHERE td.DocNo = " & CSQ(iDocNo)
            cmdText += " AND td.TransacType = " & CSQ(iDocType)
            cmdText += " ORDER BY td.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "TransacDetail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & vbCrLf & ex.Message, "GetTransacDetailByDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <remarks>PreOB</remarks>
    Public Function Get_OB_OrderDetail_byRecord(ByVal iOrderNo As String, ByVal iItemCode As String, ByVal iSeq As Integer) As DataTable
        ' dt is created before the Try, so the caller receives it even after an error and should
        ' check its rows rather than test for Nothing.
        Dim dt As New DataTable
        Try
            cmdText = "select * from orderDetail where OrderNo =" & CSQ(iOrderNo)
            cmdText += " and ItemCode =" & CSQ(iItemCode)
            ' iSeq is an Integer, so it is added to the SQL as a number without CSQ.
            cmdText += " and Seq =" & iSeq


            Fill_DataTable(dt, "OrderDetailItemOB")


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_OrderDetail_OB_byRecord")
        End Try
        Return dt
    End Function

    ''' <remarks>PreCN</remarks>
    Public Function Get_PreCN_DetailByDocNo(ByVal iReqNo As String) As DataSet
        Try
            cmdText = "SELECT rd.*, i.ItemDesc, u.UnitName"
            ' Factor4 and Weight from Item are added to every detail row for the caller.
            cmdText += " ,i.Factor4,i.Weight"
            cmdText += " FROM RefundDetail rd"
            cmdText += " INNER JOIN Item i On rd.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u On rd.UnitCode = u.UnitCode"
            ' Keeps only lines whose RefundQty differs from ReturnedQty, with NULL counted as 0.
            ' Example: RefundQty 5 with ReturnedQty NULL is kept (5 <> 0), while RefundQty 5 with
            ' ReturnedQty 5 is dropped.
            cmdText += " WHERE  rd.RefundQty <> ISNULL(rd.ReturnedQty,0)"
            cmdText += " AND rd.RefundNo = " & CSQ(iReqNo)
            cmdText += " ORDER BY rd.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "Detail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read Detail)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Public Function Get_OB_DetailByDocNo(ByVal iReqNo As String) As DataSet
        Try
            cmdText = "SELECT rd.*, i.ItemDesc, u.UnitName"
            cmdText += " ,i.Factor4,i.Weight"
            cmdText += " FROM OrderDetail rd"
            cmdText += " INNER JOIN Item i On rd.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u On rd.UnitCode = u.UnitCode"
            ' Same outstanding-line filter for orders: a line with OrderQty 10 and TransferQty 4
            ' stays, and one with TransferQty 10 is left out.
            cmdText += " WHERE rd.OrderQty <> ISNULL(rd.TransferQty,0)"
            cmdText += " AND rd.OrderNo = " & CSQ(iReqNo)
            cmdText += " ORDER BY rd.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "OBDetail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read ReqDetail)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every line of the order without the outstanding filter, under the same OBDetail
    ''' table name as Get_OB_DetailByDocNo, so code that reads OBDetail works with either result.
    ''' </summary>
    Public Function Get_OB_DetailByDocNo_View_ALL(ByVal iReqNo As String) As DataSet
        Try
            cmdText = "SELECT rd.*, i.ItemDesc, u.UnitName"
            cmdText += " ,i.Factor4,i.Weight"
            cmdText += " FROM OrderDetail rd"
            cmdText += " INNER JOIN Item i On rd.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u On rd.UnitCode = u.UnitCode"
            cmdText += " WHERE rd.OrderNo = " & CSQ(iReqNo)
            cmdText += " ORDER BY rd.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "OBDetail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read ReqDetail)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Refund version of the view-all query: it returns all RefundDetail lines under the same
    ''' Detail table name that Get_PreCN_DetailByDocNo uses.
    ''' </summary>
    Public Function Get_CN_DetailByDocNo_View_ALL(ByVal iRefundNo As String) As DataSet
        Try
            cmdText = "SELECT rd.*, i.ItemDesc, u.UnitName"
            cmdText += " ,i.Factor4,i.Weight"
            cmdText += " FROM RefundDetail rd"
            cmdText += " INNER JOIN Item i On rd.ItemCode = i.ItemCode"
            cmdText += " INNER JOIN Unit u On rd.UnitCode = u.UnitCode"
            cmdText += " WHERE rd.RefundNo = " & CSQ(iRefundNo)
            cmdText += " ORDER BY rd.Seq"

            Dim DataSet As New DataSet
            Fill_DataSet(DataSet, "Detail")

            Return DataSet
        Catch ex As Exception
            MessageBox.Show("Could not read Detail)!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fills the caller's DataSet with the order's lines, ordered by Seq, under OrderDetail_OB and
    ''' also returns that DataSet. After an error the function returns Nothing, while ds keeps any
    ''' tables it already held.
    ''' </summary>
    Public Function GetOrderDetail_For_Create_Invoice(ByVal iOrderNo As String, ByRef ds As DataSet) As DataSet

        Try
            cmdText = "select * from orderDetail where orderNo =" & CSQ(iOrderNo) & " order by Seq"
            Fill_DataSet(ds, "OrderDetail_OB")
            Return ds

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOrderHeader_For_Create_Invoice")
        End Try

    End Function

    ''' <summary>
    ''' Uses the table name OrderHeader_OB, which differs from OrderDetail_OB, so the header and
    ''' detail results do not share a table name when filled into one DataSet.
    ''' </summary>
    Public Function GetOrderHeader_For_Create_Invoice(ByVal iOrderNo As String, ByRef ds As DataSet) As DataSet

        Try
            cmdText = "select * from orderheader where orderNo =" & CSQ(iOrderNo)
            Fill_DataSet(ds, "OrderHeader_OB")
            Return ds

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetOrderHeader_For_Create_Invoice")
        End Try

    End Function


    ''' <summary>
    ''' Builds a single INSERT whose column list and VALUES list must stay in the same order. Text
    ''' fields go through CSQ, numeric fields through CStr, and the log is written only when
    ''' Execute_NonQuery reports at least one affected row.
    ''' </summary>
    Public Function AddTransacDetail_OB(ByVal record As TransacDetailType) As Int16
        Try
            cmdText = " INSERT INTO Transac_Detail(DocNo,TransacType,Seq,ItemCode,IsFree,PackSize,Qty,UnitCode,UnitFactor"
            cmdText += " ,Cost,Price,Amount,ItemDisc,DiscLevel1,DiscLevel2,DiscLevel3,ItemDiscPerAmt,ItemDiscBaht"
            cmdText += " ,AvgGroupDisc,GroupDiscLevel1,GroupDiscLevel2,GroupDiscLevel3,GroupDiscPerAmt,GroupDiscBaht"
            cmdText += " ,AvgCustDisc,AvgShopTypeDisc,AvgDiscPer,AvgDiscBaht,NetAmount,VatAmount"
            cmdText += " ,FreeBy,Selected,WhsCode,ItemPoint,GroupPoint,FlagFree"
            cmdText += " ,FreeByPromType,FreeByPromNo,FreeByPromCode,FreeByStepNo,GLAccount,OrderType"
            cmdText += " ,PointByPromType,PointByPromNo,PointByPromCode"
            cmdText += " ,FreeItemDisc,FreeDiscLevel1,FreeDiscLevel2,FreeDiscLevel3,FreeItemDiscPerAmt,FreeItemDiscBaht"
            cmdText += " ,FreeAvgGroupDisc,FreeGroupDiscLevel1,FreeGroupDiscLevel2,FreeGroupDiscLevel3,FreeGroupDiscPerAmt,FreeGroupDiscBaht"
            cmdText += " ,BudgetCode,AccountCode,SubAccountCode,CostCenterCode,RefQty,SuggestQty,RTypeCode,InvNumber,InvDate,RefUnitCode,RefUnitFactor)"

            cmdText += " VALUES("
            cmdText += " " & CSQ(record.DocNo)
            cmdText += "," & CSQ(record.TransacType)
            cmdText += "," & CStr(record.Seq)
            cmdText += "," & CSQ(record.ItemCode)

            cmdText += "," & CStr(record.IsFree)
            cmdText += "," & CStr(record.PackSize)
            cmdText += "," & CStr(record.Qty)
            cmdText += "," & CSQ(record.UnitCode)
            cmdText += "," & CStr(record.UnitFactor)

            cmdText += "," & CStr(record.Cost)
            cmdText += "," & CStr(record.Price)
            cmdText += "," & CStr(record.Amount)

            cmdText += "," & CStr(record.ItemDisc)
            cmdText += "," & CStr(record.DiscLevel1)
            cmdText += "," & CStr(record.DiscLevel2)
            cmdText += "," & CStr(record.DiscLevel3)
            cmdText += "," & CStr(record.ItemDiscPerAmt)
            cmdText += "," & CStr(record.ItemDiscBaht)

            cmdText += "," & CStr(record.AvgGroupDisc)
            cmdText += "," & CStr(record.GroupDiscLevel1)
            cmdText += "," & CStr(record.GroupDiscLevel2)
            cmdText += "," & CStr(record.GroupDiscLevel3)
            cmdText += "," & CStr(record.GroupDiscPerAmt)
            cmdText += "," & CStr(record.GroupDiscBaht)

            cmdText += "," & CStr(record.AvgCustDisc)
            cmdText += "," & CStr(record.AvgShopTypeDisc)
            cmdText += "," & CStr(record.AvgDiscPer)
            cmdText += "," & CStr(record.AvgDiscBaht)
            cmdText += "," & CStr(record.NetAmount)
            cmdText += "," & CStr(record.VatAmount)

            cmdText += "," & CSQ(record.FreeBy)
            cmdText += "," & CStr(record.Selected)
            cmdText += "," & CSQ(record.WhsCode)

            cmdText += "," & CStr(record.ItemPoint)
            cmdText += "," & CStr(record.GroupPoint)

            cmdText += "," & CSQ(record.FlagFree)

            cmdText += "," & CSQ(record.FreeByPromType)
            cmdText += "," & CSQ(record.FreeByPromNo)
            cmdText += "," & CSQ(record.FreeByPromCode)
            cmdText += "," & CStr(record.FreeByStepNo)
            cmdText += "," & CSQ(record.GLAccount)
            cmdText += "," & CSQ(record.OrderType)

            cmdText += "," & CSQ(record.PointByPromType)
            cmdText += "," & CSQ(record.PointByPromNo)
            cmdText += "," & CSQ(record.PointByPromCode)

            cmdText += "," & CStr(record.FreeItemDisc)
            cmdText += "," & CStr(record.FreeDiscLevel1)
            cmdText += "," & CStr(record.FreeDiscLevel2)
            cmdText += "," & CStr(record.FreeDiscLevel3)
            cmdText += "," & CStr(record.FreeItemDiscPerAmt)
            cmdText += "," & CStr(record.FreeItemDiscBaht)

            cmdText += "," & CStr(record.FreeAvgGroupDisc)
            cmdText += "," & CStr(record.FreeGroupDiscLevel1)
            cmdText += "," & CStr(record.FreeGroupDiscLevel2)
            cmdText += "," & CStr(record.FreeGroupDiscLevel3)
            cmdText += "," & CStr(record.FreeGroupDiscPerAmt)
            cmdText += "," & CStr(record.FreeGroupDiscBaht)

            ' These four empty strings fill BudgetCode, AccountCode, SubAccountCode and
            ' CostCenterCode, so this method never takes those columns from the record.
            cmdText += ",''"
            cmdText += ",''"
            cmdText += ",''"
            cmdText += ",''"

            cmdText += "," & CStr(record.RefQty)
            ' The create-from queries compare SuggestQty with the source line's Seq, so the caller
            ' must set it to that Seq for TransferQty or ReturnedQty to be found later.
            cmdText += "," & CStr(record.SuggestQty)

            cmdText += "," & CSQ(CV.String(record.RTypeCode))
            cmdText += "," & CSQ(CV.String(record.InvNumber))
            cmdText += "," & CSQ(CV.String(record.InvDate))
            cmdText += "," & CSQ(CV.String(record.RefUnitCode))
            ' RefUnitFactor is converted to an integer, then to text, and written as a quoted
            ' value, unlike the other numeric fields.
            cmdText += "," & CSQ(CStr(CV.Integer(record.RefUnitFactor)))

            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not add new record to Transac_Detail!" & vbCrLf & ex.Message, "AddTransacDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Returns the affected-row count kept in the shared recordAffect field.
        Return recordAffect
    End Function


    ''' <summary>
    ''' Sets a new OrderStatus. When iCurrentOrderStaus is given, the WHERE clause also requires the
    ''' order to still have that status, so the update works as a check-and-set. Example: if the
    ''' status was changed elsewhere after the caller read it, no row matches, no log is written and
    ''' 0 is returned.
    ''' </summary>
    Public Function UpdateDocStatus_OB(ByVal iDocNo As String, ByVal iNewStatus As String, Optional ByVal iCurrentOrderStaus As String = "") As Int16

        Try
            cmdText = "UPDATE OrderHeader SET OrderStatus = " & CSQ(iNewStatus) & " WHERE OrderNo = " & CSQ(iDocNo)

            ' The default empty string skips the status condition, so the update applies whatever
            ' the current status is.
            If iCurrentOrderStaus.Length > 0 Then
                cmdText += " AND OrderStatus =" & CSQ(iCurrentOrderStaus)
            End If


            recordAffect = Execute_NonQuery()
            ' The log is written only when a row actually changed, so a guarded update that
            ' matched nothing leaves no log entry.
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbCrLf & ex.Message, "UpdateDocStatus_OB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return recordAffect
    End Function

    ''' <summary>
    ''' Stamps last_modified on the order, using the same optional current-status guard as
    ''' UpdateDocStatus_OB, and returns the affected-row count.
    ''' </summary>
    Public Function Update_LastModified_OB(ByVal iDocNo As String, Optional ByVal iCurrentOrderStaus As String = "") As Int16

        Try
            ' The timestamp comes from the database server's clock, not the client machine.
            ' Execute_NonQuery turns GETDATE() into NOW() for MySQL.
            cmdText = "UPDATE OrderHeader SET last_modified = GETDATE() "
            cmdText += " WHERE OrderNo = " & CSQ(iDocNo)

            ' With a status given, an order whose status has already moved on keeps its old
            ' last_modified and the function returns 0.
            If iCurrentOrderStaus.Length > 0 Then
                cmdText += " AND OrderStatus =" & CSQ(iCurrentOrderStaus)
            End If


            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbCrLf & ex.Message, "UpdateDocStatus_OB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return recordAffect
    End Function

End Class
