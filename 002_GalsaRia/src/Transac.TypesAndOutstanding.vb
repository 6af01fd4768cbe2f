' Declares the record shapes for transaction headers, detail lines, coupons, header codes and
' outstanding invoices, and provides SQL write and lookup helpers over the transaction, order,
' refund, payment and OutStanding tables. Every method first writes its statement into the
' inherited cmdText and then calls a parameterless execute or fill routine, so no other command
' may run between those two steps. The write helpers call Save_Log only after at least one row
' changed. A failure is shown in a message box or swallowed, and becomes a False, empty or
' row-count result instead of being thrown. Option Compare Text makes string comparisons in this
' code, such as the DB_DRIVER check, ignore case.
Option Compare Text
Partial Public Class Transac
    Inherits Database

#Region "Public Structure"
    ''' <summary>
    ''' Holds the header fields of one transaction document. In a Structure, fields declared with
    ''' Dim are Public and the Friend ones are visible only inside this assembly. Dates and times
    ''' are kept as strings, so their format depends on whoever fills them.
    ''' </summary>
    Public Structure TransacHeaderType
        Dim DocNo As String
        Dim TransacType As String
        Dim DocDate As String
        Dim DocTime As String
        Dim ShipDate As String
        Dim SalesNo As String
        Dim VanNo As String
        Dim CustNo As String
        Dim RefNo As String
        Dim RefDate As String
        Dim PriceListNo As String
        Dim VatType As String
        Dim VisitDate As String
        Dim TotalBeforeDisc As Double
        Dim CustDisc As Double
        Dim ShopTypeDisc As Double
        Dim DiscPer As Single
        Dim DiscPerAmt As Double
        Dim DiscBaht As Double
        Dim TotalAfterDisc As Double
        Dim VatTotal As Double
        Dim NetTotal As Double
        Dim DocStatus As String
        Dim Note As String
        Dim OverCredit As Short
        Dim CreditLimit As Double
        Dim CreditBalance As Double
        Dim SumNetTotal As Double
        Dim OverCreditAmt As Double
        Dim Latitude As String
        Dim Longtitude As String
        Dim SatelliteTime As String
        Dim ShipAddr As String
        Dim UpdateStk As Short
        Dim Date1 As String
        Dim Date2 As String
        Dim OneDay As Short
        Dim OrderType As String
        Dim TotalRequisVolume As Double
        Dim TotalCurrentStockVolume As Double
        Dim TotalVolume As Double
        Dim TotalRequisWeight As Double
        Dim TotalCurrentStockWeight As Double
        Dim GrandTotalWeight As Double
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend OnetimeName As String
        Friend Addr1 As String
        Friend Tumbol As String
        Friend AmphurCode As String
        Friend ProvCode As String
        Friend PostCode As String
        Friend Phone As String
        Friend TotalCoupon As Double
        Friend PrefixCode As String
        Friend Status As String
        Friend TimeIn As String
        Friend TimeOut As String
        Friend Approved As Short
        Friend FromVanNo As String
        Friend TotalPoint As Double
        Friend DirectShip As Short
        Friend BranchNo As String
        Friend Export As Short
        Friend EndPeriod As Short
        Friend CNDisc As Double
        Friend TripGroupCode As String
        Friend ShopTypeCode As String
        Friend TotalUseDisc As Double
        Friend Flag1 As String
        Friend RefInvNo As String
        Friend RefInvDate As String
        Friend UniversalDateTime As String
        Friend TimeZone As String
    End Structure
    ''' <summary>
    ''' Holds one detail line of a document. Seq is a Short here, while the OrderDetail and
    ''' RefundDetail helpers below take the sequence as an Integer. Selected matches the column that
    ''' UpdateTransac_Detail_SelectedField sets to 1.
    ''' </summary>
    Public Structure TransacDetailType
        Dim DocNo As String
        Dim TransacType As String
        Dim Seq As Short
        Dim ItemCode As String
        Dim IsFree As Short
        Dim PackSize As Short
        Dim Qty As Integer
        Dim UnitCode As String
        Dim UnitFactor As Single
        Dim RefQty As Integer
        Dim RefUnitCode As String
        Dim RefUnitFactor As Single
        Dim Cost As Double
        Dim Price As Double
        Dim Amount As Double
        Dim ItemDisc As Double
        Dim DiscLevel1 As Single
        Dim DiscLevel2 As Single
        Dim DiscLevel3 As Single
        Dim ItemDiscPerAmt As Double
        Dim ItemDiscBaht As Double
        Dim AvgGroupDisc As Double
        Friend GroupDiscLevel1 As Double
        Friend GroupDiscLevel2 As Double
        Friend GroupDiscLevel3 As Double
        Friend GroupDiscPerAmt As Double
        Friend GroupDiscBaht As Double
        Dim AvgCustDisc As Double
        Dim AvgShopTypeDisc As Double
        Dim AvgDiscPer As Double
        Dim AvgDiscBaht As Double
        Dim NetAmount As Double
        Dim VatAmount As Double
        Dim FreeBy As String
        Dim RTypeCode As String
        Dim InvNumber As String
        Dim InvDate As String
        Friend FlagFree As String
        Friend FreeByPromType As String
        Friend FreeByPromNo As String
        Friend FreeByPromCode As String
        Friend GLAccount As String
        Dim Selected As Short
        Dim TranNote As String
        Dim WhsCode As String
        Dim KeyInQty As Integer
        Dim SuggestQty As Single
        Dim RequisVolume As Double
        Dim CurrentStock As String
        Dim CurrentStockVolume As Double
        Dim TotalVolume As Double
        Dim RequisWeight As Double
        Dim CurrentStockWeight As Double
        Dim TotalWeight As Double
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend Status As String
        Friend TimeIn As String
        Friend TimeOut As String
        Friend RefInvNo As String
        Friend RefInvDate As String
        Friend AdjIncrease As Short
        Dim ItemPoint As Double
        Dim GroupPoint As Double
        Dim FreeByStepNo As Short
        Dim OrderType As String
        Dim PointByPromType As String
        Dim PointByPromNo As String
        Dim PointByPromCode As String
        Friend FreeItemDisc As Double
        Friend FreeDiscLevel1 As Double
        Friend FreeDiscLevel2 As Double
        Friend FreeDiscLevel3 As Double
        Friend FreeItemDiscPerAmt As Double
        Friend FreeItemDiscBaht As Double
        Friend FreeAvgGroupDisc As Double
        Friend FreeGroupDiscLevel1 As Double
        Friend FreeGroupDiscLevel2 As Double
        Friend FreeGroupDiscLevel3 As Double
        Friend FreeGroupDiscPerAmt As Double
        Friend FreeGroupDiscBaht As Double
        Friend VatRate As Double
    End Structure
    ''' <summary>
    ''' Holds a coupon line. Value and Amount are separate Doubles and nothing here derives one from
    ''' the other, so callers must keep them consistent.
    ''' </summary>
    Public Structure TransacDetailCouponType
        Friend IsRecord As Boolean
        Friend DocNo As String
        Friend TransacType As String
        Friend Seq As Integer
        Friend CouponCode As String
        Friend CouponQty As Integer
        Friend Value As Double
        Friend Amount As Double
        Friend OrderType As String
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend Status As String
        Friend TimeIn As String
        Friend TimeOut As String
    End Structure
    Public Structure HeaderCode
        Friend CompanyID As String
        Friend BranchCode As String
        Friend DocCode As String
        Friend PrefixCode As String
        Friend SalesNo As String
        Friend VanNo As String
        Friend VanPrefixCode As String
        Friend PaymentCode As String
    End Structure
    ''' <summary>
    ''' Mirrors the row that SaveOutStanding inserts. Every field except IsRecord is written as a
    ''' column value, and the Double amounts are formatted with the invariant culture.
    ''' </summary>
    Public Structure OutStanding
        Public IsRecord As Boolean
        Public CustNo As String
        Public InvNumber As String
        Public InvDate As String
        Public Balance As Double
        Public PayTotal As Double
        Public Completely As Short
        Public TransferAmt As Double
        Friend CompanyID As String
        Friend BranchCode As String
    End Structure
#End Region

#Region " Check Update Stk "
    ''' <summary>
    ''' Sets RefundStatus on one refund and returns the number of rows changed as an Int16. On an
    ''' error it shows a message box and still returns recordAffect.
    ''' </summary>
    Public Function UpdateDocStatus_CN(ByVal iDocNo As String, ByVal iNewStatus As String, Optional ByVal iCurrentStaus As String = "") As Int16
        Try
            cmdText = "UPDATE RefundHeader SET RefundStatus = " & CSQ(iNewStatus) & " WHERE RefundNo = " & CSQ(iDocNo)
            ' An empty iCurrentStaus, the default, updates the row whatever its status is.
            ' Otherwise the row changes only if it still holds that status: new "X" with current
            ' "Y" leaves a row already at "X" alone and returns 0.
            If iCurrentStaus.Length > 0 Then
                cmdText &= " AND RefundStatus =" & CSQ(iCurrentStaus)
            End If
            recordAffect = Execute_NonQuery()
            ' The log entry is written only after a real change, so a guarded update that matched
            ' nothing leaves no entry.
            If recordAffect > 0 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's status!" & vbNewLine & ex.Message, "UpdateDocStatus_OB", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Adds a transferred quantity to one order line, found by OrderNo and Seq, and returns the
    ''' number of rows changed.
    ''' </summary>
    Public Function UpdateOrder_Detail_OB_TransferQtyField(ByVal iDocNo As String, ByVal iSeq As Integer, ByVal iTransferQty As Integer) As Int16
        Try
            ' ISNULL treats a TransferQty that was never set as zero, so a first call with 5
            ' stores 5 and a later call with 3 stores 8. A negative argument subtracts.
            cmdText = "update OrderDetail set TransferQty = ISNULL(TransferQty,0) + " & iTransferQty
            cmdText &= " WHERE OrderNo = " & CSQ(iDocNo)
            ' Seq goes through CSQ like the string keys, while the added quantity above is
            ' concatenated without it.
            cmdText &= " and Seq = " & CSQ(iSeq)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's selected status!" & vbNewLine & ex.Message, "Update selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Uses the same pattern as the order version on RefundDetail.ReturnedQty, found by RefundNo
    ''' and Seq. A NULL ReturnedQty starts from zero.
    ''' </summary>
    Public Function UpdateRefund_Detail_CN_TransferQtyField(ByVal iDocNo As String, ByVal iSeq As Integer, ByVal iReturnQty As Integer) As Int16
        Try
            cmdText = "update RefundDetail set ReturnedQty = ISNULL(ReturnedQty,0) + " & iReturnQty
            cmdText &= " WHERE RefundNo = " & CSQ(iDocNo)
            cmdText &= " and Seq = " & CSQ(iSeq)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's selected status!" & vbNewLine & ex.Message, "Update selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Marks every detail line of the given document and transaction type in one statement. It
    ''' returns the number of lines changed, which is 0 when the document has no lines of that type.
    ''' </summary>
    Public Function UpdateTransac_Detail_SelectedField(ByVal iDocNo As String, ByVal iDocType As String) As Int16
        Try
            cmdText = "update transac_detail set selected = 1 where docno =" & CSQ(iDocNo)
            cmdText &= " and TransacType = " & CSQ(iDocType)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not update document's selected status!" & vbNewLine & ex.Message, "Update selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
#End Region

#Region "Export"
    ''' <summary>
    ''' Inserts one OutStanding row from the structure and returns True only when the insert reports
    ''' at least one affected row.
    ''' </summary>
    Public Function SaveOutStanding(ByVal rOutStanding As OutStanding) As Boolean
        Try

            cmdText = " INSERT INTO OutStanding(CustNo,InvNumber,InvDate,Balance,PayTotal,Completely,TransferAmt"
            cmdText &= " ,CompanyID,BranchCode)"
            cmdText &= " VALUES("
            cmdText &= " " + CSQ(rOutStanding.CustNo) + ""
            cmdText &= "," + CSQ(rOutStanding.InvNumber) + ""
            cmdText &= "," + CSQ(rOutStanding.InvDate) + ""
            ' The invariant culture keeps '.' as the decimal separator. A Balance of 1234.5 is
            ' therefore written as 1234.5, not 1234,5, whose comma would shift every later value
            ' in the VALUES list.
            cmdText &= "," + rOutStanding.Balance.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText &= "," + rOutStanding.PayTotal.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Completely is a Short, so CStr gives a plain integer with no culture-dependent
            ' separators.
            cmdText &= "," + CStr(rOutStanding.Completely)
            cmdText &= "," + rOutStanding.TransferAmt.ToString(System.Globalization.CultureInfo.InvariantCulture)
            cmdText &= "," + CSQ(rOutStanding.CompanyID) + ""
            cmdText &= "," + CSQ(rOutStanding.BranchCode) + ""
            cmdText &= ")"

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "SaveOutStanding", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every OutStanding row for the customer and invoice number pair. False means nothing
    ''' matched or the delete failed.
    ''' </summary>
    Public Function DeleteOutStanding(ByVal CustNo As String, ByVal InvNumber As String) As Boolean
        Try

            cmdText = "DELETE FROM OutStanding"
            cmdText &= " WHERE CustNo = " + CSQ(CustNo) + ""
            cmdText &= " AND InvNumber = " + CSQ(InvNumber) + ""

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "DeleteOutStanding", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the CustNo of the TransacType '3' document that matches DocNo and SalesNo. If the
    ''' query throws, it returns an empty string without showing a message, unlike the update
    ''' helpers.
    ''' </summary>
    Friend Function Get_CustNo(ByVal xDocNo As String, ByVal xSalesNo As String) As String
        Dim Result As String = ""

        Try

            cmdText = " SELECT CustNo FROM Transac_Header WHERE DocNo = " & CSQ(xDocNo) & " AND SalesNo = " & CSQ(xSalesNo) & " AND TransacType = '3'"

            Result = Execute_Scalar_String()

        Catch ex As Exception
            Result = ""
        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Replaces CustNo on Transac_Header rows that match DocNo and SalesNo. Unlike Get_CustNo it
    ''' has no TransacType filter, so every transaction type sharing that DocNo and SalesNo is
    ''' changed.
    ''' </summary>
    Friend Function Update_Transac_Header_CustNo_From_OneTime(ByVal xSalesNo As String, ByVal xDocNo As String, ByVal xNewCustNo As String) As Boolean
        Try

            cmdText = " UPDATE Transac_Header SET CustNo = " & CSQ(xNewCustNo) & " WHERE DocNo = " & CSQ(xDocNo) & " AND SalesNo = " & CSQ(xSalesNo)

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Update_Transac_Header_CustNo_From_OneTime", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Does the same reassignment on OrderHeader, whose document number column is OrderNo. It
    ''' returns True only when at least one row changed.
    ''' </summary>
    Friend Function Update_OrderHeader_CustNo_From_OneTime(ByVal xSalesNo As String, ByVal xDocNo As String, ByVal xNewCustNo As String) As Boolean
        Try

            cmdText = " UPDATE OrderHeader SET CustNo = " & CSQ(xNewCustNo) & " WHERE OrderNo = " & CSQ(xDocNo) & " AND SalesNo = " & CSQ(xSalesNo)

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Update_Transac_Header_CustNo_From_OneTime", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' xPaymentNo is matched against PaymentDetail.InvNo, so the argument is an invoice number.
    ''' Every payment header for the SalesNo whose details reference that invoice gets the new
    ''' CustNo, so an invoice paid in two payments updates two headers.
    ''' </summary>
    Friend Function Update_PaymentHeader_CustNo_From_OneTime(ByVal xSalesNo As String, ByVal xPaymentNo As String, ByVal xNewCustNo As String) As Boolean
        Try

            cmdText = " UPDATE PaymentHeader SET CustNo = " & CSQ(xNewCustNo) & " WHERE PaymentNo IN (SELECT PaymentNo FROM PaymentDetail WHERE InvNo = " & CSQ(xPaymentNo) & ") AND SalesNo = " & CSQ(xSalesNo)

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Update_Payment_Header_CustNo_From_OneTime", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves OutStanding rows for one invoice from xCustNo to xNewCustNo. The old customer must
    ''' still match, so repeating the call after success changes nothing and returns False.
    ''' </summary>
    Friend Function Update_Outstanding_CustNo_From_OneTime(ByVal xCustNo As String, ByVal xInvNumber As String, ByVal xNewCustNo As String) As Boolean
        Try

            cmdText = " UPDATE Outstanding SET CustNo = " & CSQ(xNewCustNo) & " WHERE CustNo = " & CSQ(xCustNo) & " AND InvNumber = " & CSQ(xInvNumber)

            recordAffect = Execute_NonQuery()
            If recordAffect >= 1 Then
                Call Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Update_Outstanding_CustNo_From_OneTime", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Fills dsData with the type 'A' transactions whose DocDate lies in the range, and returns the
    ''' same DataSet so callers can use either the ByRef argument or the result. On an error a
    ''' message box appears and dsData is still returned.
    ''' </summary>
    Friend Function Lookup_ViewDocument(ByRef dsData As DataSet, ByVal iFromDate As String, ByVal iToDate As String) As DataSet
        Try
            'Table Index
            '0 Transac_Header
            If DB_DRIVER = "MySQL ODBC" Then
                ' Both branches show DocDate as dd/mm/yyyy in DateDisplay: MySQL through
                ' DATE_FORMAT, the other driver through CONVERT style 103. The BETWEEN bounds are
                ' string literals compared with DocDate as stored, and both ends are included.
                cmdText = " SELECT DATE_FORMAT(CAST(DocDate AS DATETIME), '%d/%m/%Y') As DateDisplay ,DocNo,FromVanNo,VanNo, RefNo ,DocStatus FROM Transac_Header WHERE DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & " AND TransacType = 'A' "
            Else
                cmdText = " SELECT CONVERT(VARCHAR(10), CAST(DocDate AS DATETIME), 103) As DateDisplay ,DocNo,FromVanNo,VanNo, RefNo ,DocStatus FROM Transac_Header WHERE DocDate BETWEEN " & CSQ(iFromDate) & " AND " & CSQ(iToDate) & " AND TransacType = 'A' "
            End If
            ' The sales filter runs only when the branch filter returns True. Both filters get
            ' cmdText before ORDER BY is added, so ORDER BY stays last.
            If Filter_Security_Branch(cmdText, False, "") Then Filter_Security_Sales(cmdText, False, "")
            cmdText &= " ORDER BY DocDate,DocNo"
            ' The rows go into a table named Transac_Header, which is the index 0 table listed
            ' above when dsData starts empty.
            Fill_DataSet(dsData, "Transac_Header")
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, "Lookup_ViewDocument", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

End Class
