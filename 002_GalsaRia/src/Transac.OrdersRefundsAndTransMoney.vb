' Reads sales documents for an export step: orders with their coupons, refunds, money transfers
' and new one-time customers. It also sets their export flags and appends per-user row filters to
' SQL text. Every method follows the same path: it writes a complete SQL statement into the
' inherited cmdText field, then calls an inherited executor that takes no arguments (Fill_DataSet,
' Execute_NonQuery, Execute_Reader or an Execute_Scalar variant). So the text must be finished
' before that call, and the next method overwrites it. The modified-only reads pick rows whose
' Export is 0 or NULL, so once an Update sets a non-zero flag, those rows drop out of the next
' modified-only read. Errors are mostly shown in a message box and signalled through the shared
' result field, a Nothing return or a zero or empty default, and Option Compare Text makes = and
' Select Case string tests in this file ignore case.
Option Compare Text
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms


Partial Public Class Transac
    Inherits Database
    ''' <summary>
    ''' Loads the header codes of one salesperson from Sales, returning a HeaderCode object even
    ''' when no row matches; result becomes False only when an exception is raised.
    ''' </summary>
    Friend Function Get_HeaderCode(ByVal iSalesNo As String) As HeaderCode
        Dim ret As New HeaderCode
        Try
            cmdText = " SELECT S.CompanyID,S.BranchCode,S.PrefixCode,S.SalesNo,S.VanNo "
            cmdText += ",V.PrefixCode AS VanPrefixCode "
            cmdText += ",S.PaymentCode"
            ' The outer join keeps the Sales row when its VanNo has no match in Van; in that case
            ' only VanPrefixCode is read from a NULL column.
            cmdText += " FROM Sales S LEFT OUTER JOIN Van V ON S.VanNo = V.VanNo"

            cmdText += " WHERE S.SalesNo = " & CSQ(iSalesNo)

            Execute_Reader()
            ' Only the ODBC connection type reads the row here; the type name is upper-cased
            ' before it is compared.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case Is = "ODBC"
                    If Odbc_Dr.Read Then
                        ret.CompanyID = CV.String(Odbc_Dr("CompanyID"))
                        ret.BranchCode = CV.String(Odbc_Dr("BranchCode"))
                        ret.PrefixCode = CV.String(Odbc_Dr("PrefixCode"))
                        ret.SalesNo = CV.String(Odbc_Dr("SalesNo"))
                        ' DocCode is not part of the query and is set to an empty string in both
                        ' branches.
                        ret.DocCode = ""
                        ret.VanNo = CV.String(Odbc_Dr("VanNo"))
                        ret.VanPrefixCode = CV.String(Odbc_Dr("VanPrefixCode"))
                        ret.PaymentCode = CV.String(Odbc_Dr("PaymentCode"))
                    Else
                        ' No matching salesperson: the input number is echoed back and every other
                        ' code is an empty string, so callers get strings rather than Nothing.
                        ret.SalesNo = iSalesNo
                        ret.CompanyID = ""
                        ret.BranchCode = ""
                        ret.PrefixCode = ""
                        ret.DocCode = ""
                        ret.VanNo = ""
                        ret.VanPrefixCode = ""
                        ret.PaymentCode = ""
                    End If
                    ' The shared reader is closed on the ODBC branch after at most one row has
                    ' been read.
                    Odbc_Dr.Close()
            End Select
            result = True
        Catch ex As Exception
            ' After an error, ret is returned as filled so far, and result tells the caller the
            ' read failed.
            MessageBox.Show(ex.Message, "Get_HeaderCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Totals the CN-type payment lines of every payment that includes the given invoice. The inner
    ''' query finds those PaymentNo values, and the outer SUM then counts all CN lines of those
    ''' payments, including lines for other invoices. Example: invoice A sits in payment P, and P
    ''' holds CN lines of 100 for A and 50 for B, so the result is 150. Any exception returns 0 with
    ''' no message.
    ''' </summary>
    Friend Function Get_Payment_CN(ByVal iInvNo As String) As Double
        Dim ret As Double = 0.0
        Try
            cmdText = " SELECT SUM(PaymentAmt)" & _
                      " FROM PaymentDetail" & _
                      " WHERE PaymentNo IN (SELECT DISTINCT PaymentNo FROM PaymentDetail WHERE InvNo = " & CSQ(iInvNo) & ")" & _
                      " AND PaymentType = 'CN'"
            ret = Execute_Scalar_Double()
        Catch ex As Exception
            ret = 0.0
        End Try
        Return ret
    End Function

#Region "Order"
    ''' <summary>
    ''' Returns a new DataSet whose OrderHeader table holds orders with OrderDate between the two
    ''' quoted date strings, both ends inclusive under BETWEEN. RefDate is a constant empty column.
    ''' On failure a message is shown and Nothing is returned.
    ''' </summary>
    Public Function Get_OrderHeader(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Dim ds As DataSet
        Try
            cmdText = " SELECT OrderNo, OrderDate, OrderTime, ShipDate, SalesNo, VanNo, CustNo, PONo" & _
                      ",'' AS RefDate, PriceListNo, VatType, VDate, TotalBeforeDisc" & _
                      ", CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht" & _
                      ", TotalAfterDisc, VatTotal, NetTotal, OrderStatus, Note, OverCredit" & _
                      ", CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt, Latitude, Longtitude" & _
                      ", SatelliteTime, ShipAddr, OrderType" & _
                      " FROM OrderHeader" & _
                      " WHERE (OrderDate Between " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & ")"
            ' Modified-only keeps orders that no Update_Export_OrderHeader call has flagged yet.
            If iModifiedOnly = True Then
                cmdText += " AND (Export = 0 Or Export IS NULL)"
            End If
            cmdText += " ORDER BY OrderNo"
            ds = New DataSet
            Me.Fill_DataSet(ds, "OrderHeader")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read OrderHeader data!" & ControlChars.NewLine & ex.Message, "Get_OrderHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a new DataSet holding the lines of one order in Seq order, with the item description
    ''' and unit name attached.
    ''' </summary>
    Public Function Get_OrderDetail(ByVal iOrderNo As String) As DataSet
        Dim ds As DataSet
        Try
            ' The inner joins drop any line whose ItemCode or UnitCode has no match in Item or
            ' Unit. Columns written as 0 or '' are fixed placeholders, so the table carries those
            ' column names with default values.
            cmdText = " SELECT td.OrderNo, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree" & _
            ", td.PackSize, td.OrderQty, td.UnitCode, td.UnitFactor, u.UnitName" & _
            ",0 AS RefQty,'' AS RefUnitCode,0 AS RefUnitFactor" & _
            ", td.Cost, td.Price, td.Amount, td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3" & _
            ", td.ItemDiscPerAmt, td.ItemDiscBaht, td.GroupDiscLevel1, td.GroupDiscLevel2, td.GroupDiscLevel3" & _
            ", td.GroupDiscPerAmt, td.GroupDiscBaht, td.AvgGroupDisc, td.AvgCustDisc, td.AvgShopTypeDisc" & _
            ", td.AvgDiscPer, td.AvgDiscBaht, td.NetAmount, td.VatAmount, td.FreeBy" & _
            ",'' AS RTypeCode" & _
            ",'' AS InvNumber,'' AS InvDate" & _
            ", td.FlagFree, td.FreeByPromType, td.FreeByPromNo, td.FreeByPromCode, td.GLAccount, td.Selected" & _
            ",'' AS TranNote, td.WhsCode" & _
            ",0 AS KeyInQty,0 AS SuggestQty" & _
            ",0 AS RequisVolume,0 AS CurrentStock,0 AS CurrentStockVolume,0 AS TotalVolume" & _
            ",0 AS RequisWeight,0 AS CurrentStockWeight,0 AS TotalWeight" & _
            " FROM OrderDetail td INNER JOIN Item i" & _
            " ON td.ItemCode = i.ItemCode INNER JOIN Unit u" & _
            " ON td.UnitCode = u.UnitCode" & _
            " WHERE td.OrderNo = " & CSQ(iOrderNo) & _
            " ORDER BY td.Seq"
            ds = New DataSet
            Me.Fill_DataSet(ds, "OrderDetail")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read OrderDetail data!" & ControlChars.NewLine & ex.Message, "ASA Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Marks every not-yet-exported order with iExport, and rows already flagged keep their value.
    ''' The number of changed rows goes to recordAffect; the return value only says whether the
    ''' command ran.
    ''' </summary>
    Public Function Update_Export_OrderHeader(ByVal iExport As Short) As Boolean
        Try
            ' last_modified is assigned its own value, so the column appears in the SET list but
            ' keeps its stored value.
            cmdText = " UPDATE OrderHeader SET Export = " & iExport & _
                      ", last_modified = last_modified" & _
                      " WHERE (Export = 0 OR Export IS NULL)"
            Me.recordAffect = Me.Execute_NonQuery()
            result = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_OrderHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same as the overload above, limited to one OrderNo; an order already flagged is left alone,
    ''' and recordAffect is then 0.
    ''' </summary>
    Public Function Update_Export_OrderHeader(ByVal iOrderNo As String, ByVal iExport As Short) As Boolean
        Try
            cmdText = " UPDATE OrderHeader SET Export = " & iExport & _
                      ", last_modified = last_modified" & _
                      " WHERE OrderNo = " & CSQ(iOrderNo) & _
                      " AND (Export = 0 OR Export IS NULL)"
            Me.recordAffect = Me.Execute_NonQuery()
            result = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_OrderHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Sets the flag on every order dated in the range, whatever its current Export value, and
    ''' returns the number of rows changed instead of a success flag.
    ''' </summary>
    Public Function Update_Export_OrderHeader(ByVal iFromDate As String, ByVal iToDate As String, ByVal iExport As Short) As Short
        Try
            cmdText = " UPDATE OrderHeader SET Export = " & iExport & _
                      ", last_modified = last_modified" & _
                      " WHERE OrderDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Me.recordAffect = Me.Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_OrderHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' Fills the caller's DataSet with an OrderHeader table ordered by OrderNo and returns that
    ''' same object, or Nothing after an error message. The WHERE clause comes only from
    ''' modified-only, so without it every order is read. Compared with Get_OrderHeader, PONo is
    ''' renamed RefNo and TotalCoupon is added.
    ''' </summary>
    Public Function Select_OrderHeader(ByVal dsData As DataSet, ByVal iFromDate As String, ByVal iToDate As String, _
                                       ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT OrderNo, OrderDate, OrderTime, ShipDate, SalesNo, VanNo, CustNo, PONo AS RefNo" & _
                      ",'' AS RefDate, PriceListNo, VatType, VDate, TotalBeforeDisc" & _
                      ", CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht" & _
                      ", TotalAfterDisc, VatTotal, NetTotal, OrderStatus, Note, OverCredit" & _
                      ", CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt, Latitude, Longtitude" & _
                      ", SatelliteTime, ShipAddr, OrderType, TotalCoupon" & _
                      " FROM OrderHeader"
            If iModifiedOnly = True Then
                cmdText += " WHERE (Export = 0 Or Export IS NULL)"
            End If
            cmdText += " ORDER BY OrderNo"
            Me.Fill_DataSet(dsData, "OrderHeader")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read OrderHeader data!" & ControlChars.NewLine & ex.Message, "Get_OrderHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as Get_OrderDetail but fills the caller's DataSet under OrderDetail,
    ''' then returns that same object.
    ''' </summary>
    Public Function Select_OrderDetail(ByRef dsData As DataSet, ByVal iOrderNo As String) As DataSet
        Try
            cmdText = " SELECT td.OrderNo, td.Seq, td.ItemCode, i.ItemDesc, td.IsFree" & _
            ", td.PackSize, td.OrderQty, td.UnitCode, td.UnitFactor, u.UnitName" & _
            ",0 AS RefQty,'' AS RefUnitCode,0 AS RefUnitFactor" & _
            ", td.Cost, td.Price, td.Amount, td.ItemDisc, td.DiscLevel1, td.DiscLevel2, td.DiscLevel3" & _
            ", td.ItemDiscPerAmt, td.ItemDiscBaht, td.GroupDiscLevel1, td.GroupDiscLevel2, td.GroupDiscLevel3" & _
            ", td.GroupDiscPerAmt, td.GroupDiscBaht, td.AvgGroupDisc, td.AvgCustDisc, td.AvgShopTypeDisc" & _
            ", td.AvgDiscPer, td.AvgDiscBaht, td.NetAmount, td.VatAmount, td.FreeBy" & _
            ",'' AS RTypeCode" & _
            ",'' AS InvNumber,'' AS InvDate" & _
            ", td.FlagFree, td.FreeByPromType, td.FreeByPromNo, td.FreeByPromCode, td.GLAccount, td.Selected" & _
            ",'' AS TranNote, td.WhsCode" & _
            ",0 AS KeyInQty,0 AS SuggestQty" & _
            ",0 AS RequisVolume,0 AS CurrentStock,0 AS CurrentStockVolume,0 AS TotalVolume" & _
            ",0 AS RequisWeight,0 AS CurrentStockWeight,0 AS TotalWeight" & _
            " FROM OrderDetail td INNER JOIN Item i" & _
            " ON td.ItemCode = i.ItemCode INNER JOIN Unit u" & _
            " ON td.UnitCode = u.UnitCode" & _
            " WHERE td.OrderNo = " & CSQ(iOrderNo) & _
            " ORDER BY td.Seq"
            Me.Fill_DataSet(dsData, "OrderDetail")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read OrderDetail data!" & ControlChars.NewLine & ex.Message, "Select_OrderDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

#Region "OrderCoupon"
    ''' <summary>
    ''' Fills OrderDetailCoupon with the coupon lines of one order, sorted by Seq; iDocNo is matched
    ''' against OrderNo.
    ''' </summary>
    Public Function Select_OrderDetailCoupon(ByRef dsData As DataSet, ByVal iDocNo As String) As DataSet
        Try
            cmdText = " SELECT OrderNo,Seq,CouponCode,CouponQty,Value,Amount,OrderType" & _
                        " FROM OrderDetailCoupon" & _
                        " WHERE OrderNo = " & CSQ(iDocNo) & _
                        " ORDER BY Seq"
            Me.Fill_DataSet(dsData, "OrderDetailCoupon")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransacDetail data!" & ControlChars.NewLine & ex.Message, "Select_OrderDetailCoupon", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

#End Region

#End Region
#Region "Refund"
    ''' <summary>
    ''' Fills RefundHeader with all refunds ordered by RefundNo, or with only unexported ones when
    ''' iModifiedOnly is True; that flag alone decides whether there is a WHERE clause.
    ''' </summary>
    Friend Function Select_RefundHeader(ByVal dsData As DataSet, ByVal iFromDate As String, ByVal iToDate As String, _
                                   ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT RefundNo,RefundDate,SalesNo,CustNo,VanNo,InvNumber,TotalAmount" & _
                        ",VatTotal,NetTotal,RefundStatus,VatType" & _
                        " FROM RefundHeader"
            If iModifiedOnly = True Then
                cmdText += " WHERE (Export = 0 Or Export IS NULL)"
            End If
            cmdText += " ORDER BY RefundNo"
            Me.Fill_DataSet(dsData, "RefundHeader")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" & ControlChars.NewLine & ex.Message, "Select_RefundHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills RefundDetail with the lines of one refund; sorting by RefundNo and then Seq keeps the
    ''' lines in entry order.
    ''' </summary>
    Friend Function Select_RefundDetail(ByRef dsDetail As DataSet, ByVal iRefundNo As String) As DataSet
        Try
            cmdText = " SELECT RefundNo, Seq, ItemCode, RTypeCode, PackSize," & _
                        " RefundQty, Price, Amount, VatAmount, NetAmount" & _
                        " FROM RefundDetail" & _
                        " WHERE RefundNo = " & CSQ(iRefundNo) & _
                        " ORDER BY RefundNo, Seq"
            Me.Fill_DataSet(dsDetail, "RefundDetail")
            Return dsDetail
        Catch ex As Exception
            MessageBox.Show("Could not read RefundDetail data!" & ControlChars.NewLine & ex.Message, "Select_RefundDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
#End Region

#Region "TRANSMONEY"
    ''' <summary>
    ''' Unlike the order and refund reads, this one always filters on DocStatus, so the
    ''' modified-only test is appended with AND instead of opening the WHERE clause.
    ''' </summary>
    Friend Function Select_TransMoneyHeader(ByRef dsData As DataSet, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
        Try
            cmdText = " SELECT DocNo,DocDate,DocTime,SalesNo,TransferNo,TransferDate,BankCode,PaymentCode,NetTotal,TransferTotal,DocStatus,Note"
            cmdText += " FROM TransMoneyHeader"
            cmdText += " WHERE DocStatus = " & CSQ(iDocStatus)
            If iModifiedOnly = True Then
                cmdText += " AND (Export = 0 Or Export IS NULL)"
            End If
            cmdText += " ORDER BY DocNo"
            Me.Fill_DataSet(dsData, "TransMoneyHeader")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransMoneyHeader data!" & ControlChars.NewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills TransMoneyDetail with the invoice lines of one transfer document in Seq order, each
    ''' line carrying the invoice's net amount and the amount transferred.
    ''' </summary>
    Friend Function Select_TransMoneyDetail(ByRef dsData As DataSet, ByVal iDocNo As String) As DataSet
        Try
            cmdText = " SELECT d.DocNo, d.Seq, d.InvNo, d.InvDate, d.NetAmt, d.TransferAmt"
            cmdText += " FROM TransMoneyDetail d"
            cmdText += " WHERE d.DocNo = " & CSQ(iDocNo)
            cmdText += " ORDER BY d.Seq"
            Me.Fill_DataSet(dsData, "TransMoneyDetail")
            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read TransMoneyDetail data!" & ControlChars.NewLine & ex.Message, "ASA Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Flags the TransMoneyHeader rows whose Export is 0 or NULL with iExport; recordAffect gets
    ''' the count, and the return value only reports success.
    ''' </summary>
    Friend Function Update_ExportFlag(ByVal iExport As Short) As Boolean
        Try
            cmdText = " UPDATE TransMoneyHeader SET Export = " & iExport & " ,last_modified = last_modified WHERE (Export = 0 OR Export IS NULL)"
            Me.recordAffect = Me.Execute_NonQuery()
            result = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_TransMoneyHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Sets the flag on every transfer document whose DocDate is in the range, whatever its current
    ''' value, and returns the count of rows changed.
    ''' </summary>
    Friend Function Update_Export_TransMoneyHeader(ByVal iFromDate As String, ByVal iToDate As String, _
                                                   ByVal iExport As Short) As Short
        Try
            cmdText = " UPDATE TransMoneyHeader SET Export = " & iExport & " ,last_modified = last_modified" & _
                      " WHERE DocDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            Me.recordAffect = Me.Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_TransMoneyHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
#End Region

#Region "CustOneTime"
    ''' <summary>
    ''' Fills a table named NewCustOneTime, not the source table name, with one-time customers
    ''' marked NewOneTime = 1 and not yet exported, sorted by SalesNo then DocNo. After an error it
    ''' still returns dsData rather than Nothing.
    ''' </summary>
    Friend Function Select_NewOneTime(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT SalesNo,DocNo,CustName,Addr1,Addr2,Tumbol,AmphurCode,ProvCode" & _
                      ",Postcode,Tel,CompanyID,BranchCode" & _
                      " ,Latitude,Longitude" & _
                      " ,NewOneTime,ShopTypeCode,TripGroupCode" & _
                      " FROM CustOneTime" & _
                      " WHERE NewOneTime = 1 AND (Export = 0 Or Export IS NULL)" & _
                      " ORDER BY SalesNo,DocNo"
            Me.Fill_DataSet(dsData, "NewCustOneTime")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_NewOneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Flags the one-time customer identified by the SalesNo and DocNo pair, and only while it is
    ''' still unexported; this pairs with Select_NewOneTime.
    ''' </summary>
    Friend Function Update_Export_CustOneTime(ByVal iSalesNo As String, ByVal iDocNo As String, ByVal iExport As Short) As Boolean
        Try
            cmdText = " UPDATE CustOneTime SET Export = " & iExport & ", last_modified = last_modified" & _
                      " WHERE SalesNo = " & CSQ(iSalesNo) & _
                      " AND DocNo = " & CSQ(iDocNo) & _
                      " AND (Export = 0 OR Export IS NULL)"
            Me.recordAffect = Me.Execute_NonQuery()
            result = True
        Catch ex As Exception
            MessageBox.Show("Could not update Export Flag!" & ControlChars.NewLine & ex.Message, "Update_Export_CustOneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function
#End Region

    ''' <summary>
    ''' Looks up the CustNo of a one-time customer whose Value3 holds the van of the given
    ''' salesperson; the subquery goes from SalesNo to VanNo. An exception yields an empty string
    ''' with no message.
    ''' </summary>
    Friend Function Get_Code_CustOneTime(ByVal iSalesNo As String) As String
        Dim iCustNo As String = ""
        Try
            cmdText = " SELECT CustNo FROM Customer WHERE OneTime = 1 AND Value3 IN (SELECT VanNo FROM Sales WHERE SalesNo = " & CSQ(iSalesNo) & ")"
            iCustNo = Execute_Scalar_String()
            Return iCustNo
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Appends a branch restriction to the caller's SQL text: WHERE_Condition True opens a new
    ''' WHERE clause, and False extends an existing one with AND. iPrefix_Table is written in front
    ''' of BranchCode to qualify the column. Returns True when text was appended, and False when
    ''' nothing was added, either for an admin group or after an error.
    ''' </summary>
    Friend Function Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean
        Try
            ' Group names are trimmed and lower-cased before matching, so " Admin " also counts;
            ' these groups see every branch, and icmdtext is left unchanged.
            Select Case Login_Account.GroupID.ToLower.Trim
                Case Is = "rbsadmin", "admin", "administrator", "administrators"
                    'Do not filters data of Group of 'RBSADMIN','ADMIN','ADMINISTRATOR','ADMINISTRATORS'
                    result = False
                    Return result
            End Select

            'Filter Data by Employee's Branch
            If Login_Account.EmpCode.Trim = "" Then
                ' When the account has no employee code, its UserID is looked up in EmpOfBranch
                ' instead, so the same table serves both kinds of login.
                If WHERE_Condition = True Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.UserID) & ")"
            Else
                If WHERE_Condition = True Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                icmdtext += " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & ")"
            End If
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Filter_Security_Branch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Appends a salesperson restriction to the caller's SQL text, adding WHERE or AND the same way
    ''' Filter_Security_Branch1 does. Admin groups get no filter and a False result. A blank EmpCode
    ''' also leaves the text unchanged but still returns True, so True does not prove that a filter
    ''' was added.
    ''' </summary>
    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean
        Try
            Select Case Login_Account.GroupID.ToLower.Trim
                Case Is = "rbsadmin", "admin", "administrator", "administrators"
                    'Do not filters data of Group of 'RBSADMIN','ADMIN','ADMINISTRATOR','ADMINISTRATORS'
                    result = False
                    Return result
            End Select
            If Login_Account.EmpCode.Trim <> "" Then
                If WHERE_Condition = True Then
                    icmdtext += " WHERE"
                Else
                    icmdtext += " AND"
                End If
                ' SalesNo must equal an EmpCode reachable from the login employee through
                ' ManagerNo, down to four levels: the employee, the direct reports, and three
                ' nested levels below them. Example: if E manages A, A manages B, B manages C and
                ' C manages D, then E, A, B, C and D pass, and D's own reports do not. =ANY works
                ' like IN here.
                icmdtext += " " & iPrefix_Table & " SalesNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & _
                            " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & _
                            " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & ")" & _
                            " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & "))" & _
                            " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & "))) )"
            End If
            result = True
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, "Filter_Security_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function
End Class
