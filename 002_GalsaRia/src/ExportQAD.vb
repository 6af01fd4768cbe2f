' Writes sales, return and payment documents from the database into pipe-delimited text files in
' the folder given through InterfacePath. Each export function follows the same steps: it reads
' the header rows, opens a new file, and begins a database transaction. It then writes one H1 line
' per header followed by that header's D1 lines, and sets each header's export flag. At the end it
' commits. Any exception rolls the transaction back and deletes the part-written file through
' Delete_PartialFile. Option Compare Text makes every = and <> string comparison in the file
' case-insensitive.
Option Compare Text

Public Class ExportQAD
    Private Shared Result As Boolean = False
    ''' <summary>
    ''' Folder that both export functions put their files in. It is filled only through
    ''' InterfacePath. If it is left empty, the path becomes a backslash plus the file name, which
    ''' points at the root of the current drive.
    ''' </summary>
    Private Shared _InterfacePath As String = ""

#Region "Structure Layout"
    'Invoice Head
    Public Structure Invoice_Header
        ''' <summary>
        ''' The fields name the columns of the H1 sales line, from RecordCode through
        ''' TotalInvoiceAmount. IsRecord has no column of its own.
        ''' </summary>
        Friend IsRecord As Boolean
        Friend RecordCode As String
        Friend OrderNumber As String
        Friend Sold_To As String
        Friend Bill_To As String
        Friend Ship_To As String
        Friend OrderDate As Date
        Friend RequiredDate As Date
        Friend DueDate As Date
        Friend PerformDate As Date
        Friend PricingDate As Date
        Friend PurchaseOrder As String
        Friend Remarks As String
        Friend LinePricing As String
        Friend Manual As String
        Friend Site As String
        Friend Channel As String
        Friend Project As String
        Friend LastShip As Date
        Friend Currency As String
        Friend Language As String
        Friend TaxDate As Date
        Friend FixedPrice As String
        Friend Cr_Terms As String
        Friend CreditTermsInt As Single
        Friend TaxUsage As String
        Friend TaxEnvironmt As String
        Friend TaxClass As String
        Friend Taxable As String
        Friend TaxIn As String
        Friend Salesperson1 As String
        Friend Salesperson2 As String
        Friend Salesperson3 As String
        Friend Salesperson4 As String
        Friend Commission1 As String
        Friend Commission2 As String
        Friend Commission3 As String
        Friend Commission4 As String
        Friend ShipVia As String
        Friend BillOfLading As String
        Friend CommentsHeader1 As String
        Friend CommentsHeader2 As String
        Friend CommentsHeader3 As String
        Friend CommentsHeader4 As String
        Friend SODisc As Single
        Friend TrailerCode1 As String
        Friend TrailerAmt1 As Single
        Friend TrailerCode2 As String
        Friend TrailerAmt2 As Single
        Friend TrailerCode3 As String
        Friend TrailerAmt3 As Single
        Friend Revision As Single
        Friend FOBPoint As String
        Friend InvoiceNumber As String
        Friend Prepaid As Single
        Friend SOType As String
        Friend InvoiceAmount As Single
        Friend DiscountAmount As Single
        Friend TaxAmount As Single
        Friend TotalInvoiceAmount As Single
    End Structure
    'Invoice Detail
    Public Structure Invoice_Detail
        ''' <summary>
        ''' The fields name, in order, the columns of the D1 sales line. IsRecord has no column.
        ''' </summary>
        Friend IsRecord As Boolean
        Friend RecordCode As String
        Friend Line As Single
        Friend ItemNumber As String
        Friend Site As String
        Friend InvoiceQty As Integer
        Friend UM As String
        Friend PricingDate As Date
        Friend ListPrice As Single
        Friend LineDiscount As Single
        Friend NetPrice As Single
        Friend Location As String
        Friend Lot_Serial As String
        Friend Ref As String
        Friend SalesAccount As String
        Friend SalesSubAcc As String
        Friend SalesCC As String
        Friend SalesProject As String
        Friend DiscAcct_PromotionAcct As String
        Friend DiscSubAcc_PromotionSubAcc As String
        Friend DiscCC_PromotionCC As String
        Friend DiscProject_PromotionProject As String
        Friend RequiredDate As Date
        Friend DueDate As Date
        Friend PerformDate As Date
        Friend FixedPrice As String
        Friend ItemType As String
        Friend UMConversion As Single
        Friend CommentsLine1 As String
        Friend CommentsLine2 As String
        Friend CommentsLine3 As String
        Friend CommentsLine4 As String
        Friend CommentsLine5 As String
        Friend Promotion As String
        Friend TaxUsage As String
        Friend TaxEnvironmt As String
        Friend TaxClass As String
        Friend Taxable As String
        Friend TaxIn As String
        Friend LineAmount As Single
        Friend DiscountAmount As Single
    End Structure
    'Payment Header
    Public Structure Payment_Header
        ''' <summary>
        ''' The fields name the H1 payment columns through TransferType. The H1 payment line then
        ''' adds a transfer date and a transfer number after TransferType.
        ''' </summary>
        Friend IsRecord As Boolean
        Friend RecordCode As String
        Friend Check As String
        Friend BillTo As String
        Friend Currency As String
        Friend CheckControl As Single
        Friend CheckDate As Date
        Friend Effective As Date
        Friend BankCode As String
        Friend Remark As String
        Friend Type As String
        Friend Salesperson As String
        Friend TransferType As String
    End Structure
    'Payment Detail
    Public Structure Payment_Detail
        ''' <summary>
        ''' The fields name the four columns of the D1 payment line that follow the record code.
        ''' </summary>
        Friend IsRecord As Boolean
        Friend RecordCode As String
        Friend InvoiceNumber As String
        Friend AmountToApply As Single
        Friend CashAmount As Single
        Friend DiscountAmount As Single
    End Structure
#End Region

    ''' <summary>
    ''' Write-only, so the folder can be set but not read back. It must be set before calling either
    ''' export function, because the file path is built from it at the moment the file is opened.
    ''' </summary>
    Friend Shared WriteOnly Property InterfacePath() As String
        Set(ByVal Value As String)
            _InterfacePath = Value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------
    Friend Shared Function Sales_And_Return_Transaction _
        (ByRef iProgress As System.Windows.Forms.ProgressBar) As ExportData.AffectRow
        'Function ใช้ override Records รายการที่มีการ Transfer Files
        Dim oTransac As New Transac, oDataSet As New DataSet
        ' oResult carries Total (header rows found), Count (headers processed so far), Inserted
        ' and Result back to the caller. It also drives the progress bar.
        Dim oResult As New ExportData.AffectRow, l_String As String = ""
        Dim l_PathFileName As String, o_FileStream As System.IO.FileStream
        Dim o_StreamWriter As System.IO.StreamWriter
        'Invoice Detail
        Dim RecordNumber As Integer
        Dim ItemCode As String
        Dim UnitCode As String
        Dim SubAccountCode As String
        Dim DepartmentCode As String
        Dim UnitFactor As Single
        Dim Qty As Integer
        Dim QtyOfUnit As Integer
        Dim QtyTotal As Integer
        Dim Price As Single
        Dim Amount As Single
        Dim DetailDiscount As Single
        Dim NetAmount As Single
        Dim IsFree As Short
        Dim sIsFree As String
        'Invoice Heade
        Dim DocStatus As String
        Dim DocNo As String
        Dim DocDate As String
        Dim TransacType As String
        Dim VanNo As String
        Dim CustNo As String
        Dim SalesNo As String
        Dim TotalBeforeDisc As Single
        Dim DiscPer As Single
        Dim HeaderDiscount As Single
        Dim VatTotal As Single
        Dim NetTotal As Single
        Dim Note As String
        Dim FolderName As String
        ' One database transaction covers every header written to the file. Flags are set only for
        ' documents whose lines were written. A failure anywhere undoes all flag updates and
        ' removes the file, so the database and the file stay consistent.
        Try
            '<<<Select Data for Transfer>>>
            Call oTransac.Select_Transac_Header(oDataSet, "'" & "3" & "','" & "4" & "'", "'" & "P" & "','" & "C" & "'", True)
            oResult.Total = oDataSet.Tables("Transac_Header").Rows.Count
            ' Result is set to True before any rows are handled, so a run that finds nothing still
            ' reports success.
            oResult.Result = True

            ' Exit Try goes straight to Finally. No file is created, and because Total is 0 the
            ' Finally block does not touch the unopened streams.
            If oResult.Total = 0 Then
                Exit Try
            End If
            '<<<Setup Status Bar>>>
            iProgress.Maximum = oResult.Total
            iProgress.Value = oResult.Count
            '<<<Setup Folder Name of Export Document>>>
            FolderName = "I" & LANRERO.CurrentDate_YYMMDD("") & (LANRERO.CurrentTime_HHmm).Replace(":", "") & ".csv"
            l_PathFileName = _InterfacePath & "\" & FolderName
            '<<<Open File>>>
            o_FileStream = New System.IO.FileStream(l_PathFileName, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.Read)
            ' Text is encoded with code page 874 rather than the StreamWriter default of UTF-8, so
            ' any reader of the file has to use the same code page.
            o_StreamWriter = New System.IO.StreamWriter(o_FileStream, System.Text.Encoding.GetEncoding(874))
            '=============================================================================
            '<<<Begin Transaction>>>
            Call oTransac.BEGIN_TRANS()
            '<<<Start Process>>>
            'Transac_Header
            DocStatus = ""
            DocNo = "" : DocDate = "" : TransacType = ""
            VanNo = "" : SalesNo = "" : CustNo = ""
            DiscPer = 0 : VatTotal = 0
            NetTotal = 0 : HeaderDiscount = 0 : Note = ""
            TotalBeforeDisc = 0
            ' Each header row produces exactly one H1 line. For documents that are not cancelled,
            ' it is followed by its D1 lines, so the file interleaves headers and their details.
            For Each dr_Header As DataRow In oDataSet.Tables("Transac_Header").Rows
                DocStatus = CV.String(dr_Header.Item("DocStatus"))
                DocNo = CV.String(dr_Header.Item("DocNo"))
                TransacType = CV.String(dr_Header.Item("TransacType"))
                ' DocDate is formatted once with "/" and reused for every date column in both the
                ' H1 line and the D1 lines.
                DocDate = CV.StringDDMMYY(dr_Header.Item("DocDate"), "/")
                VanNo = CV.String(dr_Header.Item("VanNo"))
                SalesNo = CV.String(dr_Header.Item("SalesNo"))
                CustNo = CV.String(dr_Header.Item("CustNo"))
                TotalBeforeDisc = CV.Single(dr_Header.Item("TotalBeforeDisc"))
                DiscPer = CV.Single(dr_Header.Item("DiscPer"))
                HeaderDiscount = CV.Single(dr_Header.Item("HeaderDiscount"))
                VatTotal = CV.Single(dr_Header.Item("VatTotal"))
                NetTotal = CV.Single(dr_Header.Item("NetTotal"))
                Note = CV.String(dr_Header.Item("Note"))
                ' A cancelled document still gets an H1 line, but the remark becomes "Cancel" and
                ' all five amounts become 0.00. The detail block below is skipped for it.
                If DocStatus.ToUpper = "C" Then
                    Note = "Cancel"
                    TotalBeforeDisc = 0
                    DiscPer = 0
                    HeaderDiscount = 0
                    VatTotal = 0
                    NetTotal = 0
                End If

                ' Columns are positional. Every empty column still needs its "|" so that the later
                ' columns keep their places. Site, currency, credit terms and tax codes are
                ' written as fixed text, not taken from the row.
                l_String = "H1"
                l_String &= "|" & DocNo      'Order No.
                l_String &= "|" & CustNo     'Sold To
                l_String &= "|" & CustNo     'Bill To
                l_String &= "|" & CustNo     'Ship To
                l_String &= "|" & DocDate    'Transation Date
                l_String &= "|" & DocDate    'Required Date
                l_String &= "|" & DocDate    'Due Date
                l_String &= "|" & DocDate    'Perform Date
                l_String &= "|" & DocDate    'Pricing Date
                l_String &= "|"              'Purchase Order
                l_String &= "|" & Note       'Remark
                l_String &= "|Yes"           'Line Pricing
                l_String &= "|"              'Manual
                l_String &= "|0110"          'Site
                l_String &= "|"              'Channel
                l_String &= "|"              'Project
                l_String &= "|" & DocDate    'Last Shipped
                l_String &= "|THB"           'Currency
                l_String &= "|"              'Language
                l_String &= "|" & DocDate    'Taxt Date
                l_String &= "|Yes"           'Fixed Price
                l_String &= "|CASH"          'Credit Term
                l_String &= "|0.00"          'Credit Term Interval
                l_String &= "|V07"           'Tax Usage
                l_String &= "|THAI-ENV"      'Tax Environment
                l_String &= "|00"            'Tax Class
                l_String &= "|Yes"           'Taxable
                l_String &= "|No"            'Tax In
                l_String &= "|" & SalesNo    'Sales Person No.
                l_String &= "|"              'Sales Person No.2
                l_String &= "|"              'Sales Person No.3
                l_String &= "|"              'Sales Person No.4
                l_String &= "|"              'Sales Commission No.1
                l_String &= "|"              'Sales Commission No.2
                l_String &= "|"              'Sales Commission No.3
                l_String &= "|"              'Sales Commission No.4
                l_String &= "|"              'Shipped Via
                l_String &= "|"              'Buy of Lading
                l_String &= "|"              'Comments, Header, Line1
                l_String &= "|"              'Comments, Header, Line2
                l_String &= "|"              'Comments, Header, Line3
                l_String &= "|"              'Comments, Header, Line4
                l_String &= "|"
                ' DiscPer uses the default number format, unlike the fixed two-decimal amounts. A
                ' value of 5 is written as "5" and 2.5 as "2.5".
                l_String &= "|" & DiscPer    'SO Discount Percent
                l_String &= "|"              'Trailer Code 1
                l_String &= "|0.00"          'Trailer Amount 1
                l_String &= "|"              'Trailer Code 2
                l_String &= "|0.00"          'Trailer Amount 2
                l_String &= "|"              'Trailer Code 3
                l_String &= "|0.00"          'Trailer Amount 3
                l_String &= "|"              'Revision
                l_String &= "|"              'FOB Pioint
                l_String &= "|" & DocNo      'Invoice Number
                l_String &= "|0.00"          'Prepaid
                ' Only TransacType "4" gives SO type C. Type "3", and anything else, gives I.
                If TransacType = "4" Then
                    l_String &= "|C"
                Else
                    l_String &= "|I"    'SO Type
                End If
                ' The "###0.00" format always has two decimals and no thousands separator. For
                ' example, 1234.5 is written as "1234.50" and 0 as "0.00".
                l_String &= "|" & TotalBeforeDisc.ToString("###0.00")        'Invoice Amount
                l_String &= "|" & HeaderDiscount.ToString("###0.00")         'Total Discount Amount
                l_String &= "|" & VatTotal.ToString("###0.00")               'Total Tax Amount
                l_String &= "|" & NetTotal.ToString("###0.00")               'Total Invoice Amount
                o_StreamWriter.WriteLine(l_String)

                '<<<Start Detail>>>
                If DocStatus.ToUpper <> "C" Then
                    Dim l_DataSet As New DataSet
                    ' Line numbers start again at 1 for every document and go up by one per detail
                    ' row written.
                    RecordNumber = 1
                    Qty = 0 : QtyTotal = 0 : UnitFactor = 0
                    Price = 0 : Amount = 0 : DetailDiscount = 0
                    NetAmount = 0 : IsFree = 0
                    ItemCode = "" : UnitCode = "" : SubAccountCode = ""
                    DepartmentCode = "" : sIsFree = "" : QtyOfUnit = 0

                    ' Detail rows are selected by both DocNo and TransacType, so a sale and a
                    ' return that share a number stay apart.
                    Call oTransac.Select_Transac_Detail(l_DataSet, DocNo, TransacType)
                    For Each DrDetail As DataRow In l_DataSet.Tables("Transac_Detail").Rows
                        QtyTotal = CV.Integer(DrDetail.Item("Qty"))
                        UnitFactor = CV.Single(DrDetail.Item("UnitFactor"))
                        Price = CV.Single(DrDetail.Item("Price"))
                        Amount = CV.Single(DrDetail.Item("Amount"))
                        DetailDiscount = CV.Single(DrDetail.Item("DetailDiscount"))
                        NetAmount = CV.Single(DrDetail.Item("NetAmount"))
                        IsFree = CV.Bit(DrDetail.Item("IsFree"))
                        ' Integer division gives whole selling units. For example, QtyTotal 25
                        ' with UnitFactor 12 gives 2. UnitFactor is first rounded to a whole
                        ' number. A UnitFactor of 0 throws DivideByZeroException, which rolls back
                        ' the whole run.
                        QtyOfUnit = QtyTotal \ UnitFactor
                        ' A free line overrides the values read from the row. The discount becomes
                        ' 100 and the net becomes 0, and the list amount is rebuilt from whole
                        ' units. For example, 2 units at a price of 300 give "600.00".
                        If IsFree = 0 Then
                            sIsFree = "No"
                        Else
                            sIsFree = "Yes"
                            DetailDiscount = 100
                            NetAmount = 0
                            Amount = QtyOfUnit * Price
                        End If
                        '-----
                        l_String = "D1"
                        ' The line number is written without padding, as 1, 2, 3 and so on.
                        l_String &= "|" & RecordNumber.ToString("###0")                 'Line
                        l_String &= "|" & CV.String(DrDetail.Item("ItemCode"))          'Item Number
                        l_String &= "|0110"                                             'Site
                        ' The quantity is the row's Qty as read, not QtyOfUnit. It is written as a
                        ' whole number with no decimals.
                        l_String &= "|" & QtyTotal.ToString("###0")                     'Qty Invoice
                        l_String &= "|" & CV.String(DrDetail.Item("UnitCode"))          'U/M
                        l_String &= "|" & DocDate                                       'Prising Date
                        If IsFree = 0 Then
                            l_String &= "|" & Amount.ToString("###0.00")                'List Price
                            l_String &= "|" & DetailDiscount.ToString("###0.00")        'Line Discount
                            l_String &= "|" & NetAmount.ToString("###0.00")             'Net Price
                        Else
                            l_String &= "|" & Amount.ToString("###0.00")                'List Price
                            l_String &= "|" & DetailDiscount.ToString("###0.00")        'Line Discount
                            l_String &= "|" & NetAmount.ToString("###0.00")             'Net Price
                        End If

                        ' The van number from the header is used as the stock location on every
                        ' line of the document.
                        l_String &= "|" & VanNo                                         'Location
                        l_String &= "|-"                                                'Lot Serial
                        l_String &= "|"                                                 'References
                        l_String &= "|"                                                 'Sales Account
                        l_String &= "|"                                                 'Sales Sub Account
                        l_String &= "|"                                                 'Sales Cost Center
                        l_String &= "|"                                                 'Sales Project
                        l_String &= "|" & CV.String(DrDetail.Item("AccountCode"))       'Disc Account
                        l_String &= "|" & CV.String(DrDetail.Item("SubAccountCode"))    'Disc Sub Account
                        l_String &= "|" & CV.String(DrDetail.Item("CostCenterCode"))    'Disc Cost Center
                        l_String &= "|"                                                 'Disc Project
                        l_String &= "|" & DocDate                                       'Required Date
                        l_String &= "|" & DocDate                                       'Due Date
                        l_String &= "|" & DocDate                                       'Perform Date
                        l_String &= "|Yes"                                              'Fixed Price
                        l_String &= "|"                                                 'Item Type
                        ' UnitFactor is read from the row again and written with two decimals. For
                        ' example, 12 becomes "12.00".
                        l_String &= "|" & CV.Single(DrDetail.Item("UnitFactor")).ToString("###0.00")    'U/M Conversion
                        l_String &= "|"                                                 'Comments,Line 1
                        l_String &= "|"                                                 'Comments,Line 2
                        l_String &= "|"                                                 'Comments,Line 3
                        l_String &= "|"                                                 'Comments,Line 4
                        l_String &= "|"                                                 'Comments,Line 5
                        ' Promotion is Yes or No, taken from the IsFree bit of the row.
                        l_String &= "|" & sIsFree                                       'Promotion
                        l_String &= "|V07"                                              'Tax Usage
                        l_String &= "|THAI-ENV"                                         'Tax Environment
                        l_String &= "|00"                                               'Tax Class
                        l_String &= "|Yes"                                              'Taxable
                        l_String &= "|No"                                               'Tax In
                        ' The Amount and DetailDiscount values already written in the list price
                        ' and line discount columns are repeated here in the last two columns. For
                        ' a free line they are the rebuilt amount and 100.
                        l_String &= "|" & Amount.ToString("###0.00")                    'Line Amt (excl. Tax)
                        l_String &= "|" & DetailDiscount.ToString("###0.00")            'Disc Amt (ก่อนภาษี)
                        o_StreamWriter.WriteLine(l_String)
                        RecordNumber += 1
                    Next
                End If
                '<<<End Detail>>>
                oResult.Inserted += 1
                oResult.Result = True
                'Update Flag Export File.
                Call oTransac.Update_ExportFlag(DocNo, TransacType, 1)
                oResult.Count += 1
                iProgress.Value = oResult.Count
                ' DoEvents lets the form repaint the progress bar between documents while this
                ' loop runs on the UI thread.
                System.Windows.Forms.Application.DoEvents()
            Next

            If oResult.Result = True Then
                ' Buffered text is flushed before the commit, so a write failure is raised while
                ' the transaction can still be rolled back.
                o_StreamWriter.Flush()
                Call oTransac.COMMIT_TRANS()
                oResult.Result = True
            Else
                Call oTransac.ROLLBACK_TRANS()
                oResult.Result = False
            End If
        Catch ex As Exception
            ' Rollback undoes every export flag set so far. The part-written file is then deleted.
            ' The user sees the message, and the caller gets Result False.
            Call oTransac.ROLLBACK_TRANS()
            oResult.Result = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "Sales_And_Return_Transaction", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            ' If the failure happened before the file was opened, the file stream is still Nothing
            ' and Delete_PartialFile returns at once.
            Delete_PartialFile(o_StreamWriter, o_FileStream, l_PathFileName)
        Finally
            'Close File.
            If oResult.Total > 0 Then
                If o_StreamWriter IsNot Nothing Then o_StreamWriter.Close()
                If o_FileStream IsNot Nothing Then o_FileStream.Close()
            End If
        End Try
        Return oResult
    End Function

    Friend Shared Function Payment_Transaction(ByRef iProgress As System.Windows.Forms.ProgressBar) As ExportData.AffectRow
        'Function ใช้ override Records รายการที่มีการ Transfer Files
        Dim oPayment As New Payment, oDataSet As New DataSet
        Dim l_Result As New ExportData.AffectRow, l_String As String = ""
        Dim l_PathFileName As String, o_FileStream As System.IO.FileStream
        Dim o_StreamWriter As System.IO.StreamWriter
        'Payment Header
        Dim PaymentNo As String, PaymentDate As String, PaymentType As String
        Dim CheqNo As String, CheqDate As String, PaymentAmt As Single
        Dim InvNo As String, TransferNo As String, TransferDate As String
        Dim FolderName As String
        Dim ReturnNo As String
        'Payment Detail
        Dim InvoiceAmount As Single, TotalCash As Single, TotalDisc As Single
        ' Same steps as the sales export: select headers, open a "P" file, begin a transaction,
        ' write H1 and D1 lines per payment, flag each payment, then commit. On error it rolls
        ' back and deletes the file.
        Try
            '<<<Select Data for Transfer>>>
            Call oPayment.Select_Header_ByTransferMoney_Export(oDataSet, True)
            ' Total counts payment headers only. Count and the progress bar also move once per
            ' header, whatever the number of detail lines.
            l_Result.Total = oDataSet.Tables("PaymentHeader").Rows.Count
            l_Result.Result = True

            ' With no rows the function returns Total 0 and Result True, and no file is created.
            If l_Result.Total = 0 Then
                Exit Try
            End If
            '<<<Setup Status Bar>>>
            iProgress.Maximum = l_Result.Total
            iProgress.Value = l_Result.Count
            '<<<Setup Folder Name of Export Document>>>
            FolderName = "P" & LANRERO.CurrentDate_YYMMDD("") & (LANRERO.CurrentTime_HHmm).Replace(":", "") & ".csv"
            l_PathFileName = _InterfacePath & "\" & FolderName
            '<<<Open File>>>
            o_FileStream = New System.IO.FileStream(l_PathFileName, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.Read)
            ' The payment file uses the same code page 874 encoding as the sales file.
            o_StreamWriter = New System.IO.StreamWriter(o_FileStream, System.Text.Encoding.GetEncoding(874))
            '=============================================================================
            '<<<Begin Transaction>>>
            Call oPayment.BEGIN_TRANS()
            '<<<Start Process>>>
            'Payment Header
            PaymentNo = "" : PaymentDate = "" : PaymentType = ""
            CheqNo = "" : CheqDate = "" : PaymentAmt = 0
            InvNo = "" : TransferNo = "" : TransferDate = ""
            ReturnNo = ""
            For Each dr_Header As DataRow In oDataSet.Tables("PaymentHeader").Rows
                PaymentNo = CV.String(dr_Header.Item("PaymentNo"))
                PaymentDate = CV.StringDDMMYY(dr_Header.Item("PaymentDate"), "/")
                PaymentType = CV.String(dr_Header.Item("PaymentType"))
                CheqNo = CV.String(dr_Header.Item("CheqNo"))
                CheqDate = CV.StringDDMMYY(dr_Header.Item("CheqDate"), "/")
                PaymentAmt = CV.Single(dr_Header.Item("PaymentAmt"))
                InvNo = CV.String(dr_Header.Item("InvNo"))
                TransferNo = CV.String(dr_Header.Item("TransferNo"))
                ' The raw value is read first and formatted as a date only when it is not empty. A
                ' missing transfer date therefore stays blank in the output.
                TransferDate = CV.String(dr_Header.Item("TransferDate"))
                If TransferDate <> "" Then
                    TransferDate = CV.StringDDMMYY(dr_Header.Item("TransferDate"), "/")
                End If
                ' ReturnNo is reset for every header, so a "RETURN" remark from one payment cannot
                ' carry over to the next.
                ReturnNo = ""
                ' A cheque number of "RETURN", in any letter case, is moved to the Remark column,
                ' and the Check column is left empty.
                If CheqNo.ToUpper = "RETURN" Then
                    ReturnNo = CheqNo
                    CheqNo = ""
                End If
                l_String = "H1"                                                             'Record Code
                l_String &= "|" & CheqNo                                                    'Check NO
                l_String &= "|" & CV.String(dr_Header.Item("CustNo"))                       'Bill To
                l_String &= "|THB"                                                          'Currency
                l_String &= "|" & PaymentAmt.ToString("###0.00")                            'Check Control
                ' Cheque payments use the cheque date in the Check Date column. Every other type
                ' uses the payment date.
                If PaymentType.ToUpper = "CQ" Then
                    l_String &= "|" & CheqDate                                              'Check Date
                Else : l_String &= "|" & PaymentDate                                        'Check Date
                End If
                l_String &= "|" & PaymentDate                                               'Effective Date
                l_String &= "|" & CV.String(dr_Header.Item("BankCode"))                     'Bank Code
                l_String &= "|" & ReturnNo                                                  'Remark

                ' Only CQ is written as Check. CA, and any other code or an empty one, is written
                ' as Cash.
                Select Case PaymentType.ToUpper
                    Case "CA" : l_String &= "|Cash"                                         'Type
                    Case "CQ" : l_String &= "|Check"
                    Case Else : l_String &= "|Cash"
                End Select
                l_String &= "|" & CV.String(dr_Header.Item("SalesNo"))                      'SalesNo
                l_String &= "|" & CV.String(dr_Header.Item("PaymentCode"))                  'TransferType
                ' These two columns come after TransferType and complete the H1 payment line.
                l_String &= "|" & TransferDate
                l_String &= "|" & TransferNo
                o_StreamWriter.WriteLine(l_String)
                '<<<Header End>>>
                '<<<Create Detail>>>
                Dim l_DataSet As New DataSet
                InvoiceAmount = 0 : TotalCash = 0
                TotalDisc = 0
                ' Details are selected by the InvNo of the header. The loop below then overwrites
                ' InvNo with each detail row's own number, and the next header reads it again from
                ' its own row.
                Call oPayment.Select_Detail_ByTransferMoney_Export(l_DataSet, InvNo, True)
                For Each dr_Detail As DataRow In l_DataSet.Tables("PaymentDetail").Rows
                    InvNo = CV.String(dr_Detail.Item("InvNo"))
                    InvoiceAmount = CV.Single(dr_Detail.Item("InvoiceAmount"))
                    ' Cash and cheque amounts are added together into the Cash Amount column. For
                    ' example, 500 cash plus 1500 cheque is written as "2000.00".
                    TotalCash = CV.Single(dr_Detail.Item("TotalCash")) + CV.Single(dr_Detail.Item("TotalCheq"))
                    TotalDisc = CV.Single(dr_Detail.Item("TotalDisc"))

                    l_String = "D1"
                    l_String &= "|" & InvNo                                                 'SalesReturn Cash
                    l_String &= "|" & InvoiceAmount.ToString("###0.00")                     'Amount to Apply
                    l_String &= "|" & TotalCash.ToString("###0.00")                         'Cash Amount
                    l_String &= "|" & TotalDisc.ToString("###0.00")                         'Discount Amount
                    o_StreamWriter.WriteLine(l_String)
                Next
                '<<<Detail End>>>
                l_Result.Inserted += 1
                l_Result.Result = True
                'Update Flag Export File.
                Call oPayment.Update_ExportFlag(PaymentNo, 1)
                l_Result.Count += 1
                iProgress.Value = l_Result.Count
                System.Windows.Forms.Application.DoEvents()
            Next
            If l_Result.Result = True Then
                ' The text is flushed before the commit, so a write error can still roll the
                ' transaction back.
                o_StreamWriter.Flush()
                Call oPayment.COMMIT_TRANS()
                l_Result.Result = True
            Else
                Call oPayment.ROLLBACK_TRANS()
                l_Result.Result = False
            End If
        Catch ex As Exception
            ' Rolls back all payment flags set in this run. The part-written "P" file is then
            ' removed.
            Call oPayment.ROLLBACK_TRANS()
            l_Result.Result = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "Payment_Transaction", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Delete_PartialFile(o_StreamWriter, o_FileStream, l_PathFileName)
        Finally
            'Close File.
            If l_Result.Total > 0 Then
                If o_StreamWriter IsNot Nothing Then o_StreamWriter.Close()
                If o_FileStream IsNot Nothing Then o_FileStream.Close()
            End If
        End Try
        Return l_Result
    End Function

    ''' <summary>
    ''' Closes an export file that was left part-written by an error and deletes it, so the rolled
    ''' back documents are not sent twice.
    ''' </summary>
    Private Shared Sub Delete_PartialFile(ByVal iStreamWriter As System.IO.StreamWriter, ByVal iFileStream As System.IO.FileStream, ByVal iPathFileName As String)
        ' A Nothing file stream means the failure came before the file was created, so there is
        ' nothing to close or delete.
        If iFileStream Is Nothing Then Exit Sub
        ' Closing the writer flushes buffered text, and that can throw. The error is swallowed so
        ' that the file stream close and the delete below still run.
        Try
            If iStreamWriter IsNot Nothing Then iStreamWriter.Close()
        Catch
        End Try
        ' The handle must be released first, because File.Delete fails on a file still held open
        ' without delete sharing.
        iFileStream.Close()
        System.IO.File.Delete(iPathFileName)
    End Sub
End Class
