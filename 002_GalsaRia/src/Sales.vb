Option Compare Text

''' <summary>
''' Data access for the Sales table and the employee, van and SalesProduct rows tied to it. Each
''' method builds an SQL string in the inherited cmdText and runs it through an inherited Execute_*
''' or Fill_* call, then reads recordAffect or the filled data. Because cmdText and recordAffect are
''' shared instance state, calls on one instance must not overlap. Most methods report errors in a
''' message box, but every *_Import method stores the message in ERR and returns False instead.
''' </summary>
Public Class Sales
    Inherits Database

    ''' <summary>
    ''' One salesman row passed between Get_Sales and the save methods. Most string fields come in
    ''' Format/No pairs that map one-to-one to Sales columns of the same names. IsRecord is not a
    ''' column: Get_Sales sets it to say whether the row exists, and Save_Sales and
    ''' Save_Sales_Employee use it to choose between UPDATE and INSERT.
    ''' </summary>
    Public Structure SalesType
        Public SalesNo As String
        Public SalesName As String
        Public Passwd As String
        Public CompanyID As String
        Public PaymentCode As String
        Public SupNo As String
        Public VanNo As String
        Public WhsCode As String
        Public OrderType As String
        Public OrderFormat As String
        Public OrderNo As String
        Public RefundFormat As String
        Public RefundNo As String
        Public ReqFormat As String
        Public ReqNo As String
        Public CountFormat As String
        Public CountNo As String
        Public RewardFormat As String
        Public RewardNo As String
        Public PaymentFormat As String
        Public PaymentNo As String
        Public POrderFormat As String
        Public POrderNo As String
        Public BuyBottleFormat As String
        Public BuyBottleNo As String
        Public CaseInsuranceFormat As String
        Public CaseInsuranceNo As String
        Public CaseRefundFormat As String
        Public CaseRefundNo As String
        Public TempInvFormat As String
        Public TempInvNo As String
        Public TransferFormat As String
        Public TransferNo As String
        ''' <summary>
        ''' Get_Sales reads these Short flags through CV.Bit and resets them to 0 when no row is
        ''' found. AddSales, Save_Sales and Save_Sales_Employee's UPDATE differ in whether they pass
        ''' them through CSQ or concatenate them as bare numbers.
        ''' </summary>
        Public ItemDisc As Short
        Public GroupDisc As Short
        Public CustDisc As Short
        Public ShopTypeDisc As Short
        Public UseGPS As Short
        ''' <summary>
        ''' BranchCode is written by every Sales insert except SaveDefaultFormat. PrefixCode is
        ''' written only by AddSales_Import, and Get_Sales never reads it back.
        ''' </summary>
        Friend BranchCode As String
        Friend PrefixCode As String
        Friend IsRecord As Boolean
        ''' <summary>
        ''' UseRePrint has no column of its own. Get_Sales fills it as a copy of ItemDisc, and no
        ''' save method writes it.
        ''' </summary>
        Friend UseRePrint As Short
        Friend InvoiceTBFormat As String
        Friend InvoiceTBNo As String
        Friend InvCRTBFormat As String
        Friend InvCRTBNo As String

        Friend ReturnTBFormat As String
        Friend ReturnTBNo As String

        Friend ExchangeFormat As String
        Friend ExchangeNo As String

        Friend CustStockFormat As String
        Friend CustStockNo As String

        Friend SurveyFormat As String
        Friend SurveyNo As String
        ''' <summary>
        ''' PriceRequest and Active are concatenated into SQL as plain numbers (1 becomes the text
        ''' 1), not passed through CSQ. Active = 1 is what Get_Count_Sales_License counts.
        ''' </summary>
        Friend PriceRequest As Short
        Friend Active As Short
        Friend GroupCode As String
    End Structure

    ''' <summary>
    ''' Holds the message of an exception caught by the import-style methods. It is assigned only
    ''' inside Catch blocks, so a later successful call leaves an older message in place.
    ''' </summary>
    Private _ERR As String

    ''' <summary>
    ''' Turns a comma-separated sales number list into a comma-separated list of CSQ values for an
    ''' SQL IN (...) clause. Nothing or blank input returns "". Example: A01, 'B,02', N'C''3' splits
    ''' into A01, 'B,02' and N'C''3'. These are reduced to A01, B,02 and C'3, each is passed through
    ''' CSQ, and the results are joined with commas.
    ''' </summary>
    Private Function Quote_SalesNo_List(ByVal iList As String) As String
        If iList Is Nothing OrElse iList.Trim = "" Then Return ""
        Dim items As New System.Collections.Generic.List(Of String)
        Dim current As New System.Text.StringBuilder
        Dim inQuote As Boolean = False
        ' Splits on commas, but not on a comma inside a quoted item. Each ' flips inQuote, so a
        ' doubled '' flips twice and leaves the state unchanged. The quote characters are kept in
        ' the piece so the trimming step below can see them.
        For Each ch As Char In iList
            If ch = "'"c Then inQuote = Not inQuote
            If ch = ","c AndAlso Not inQuote Then
                items.Add(current.ToString)
                current.Clear()
            Else
                current.Append(ch)
            End If
        Next
        ' The last piece has no trailing comma, so it is added after the loop. An input that ends
        ' in a comma, or that contains ,, in the middle, yields an empty item there, and that item
        ' still goes through CSQ.
        items.Add(current.ToString)
        Dim quoted As New System.Collections.Generic.List(Of String)
        For Each raw As String In items
            Dim item As String = raw.Trim
            ' Drops an N or n prefix in front of a quoted item so the quote stripping below
            ' applies to it. The length check of 3 covers the prefix plus both quotes.
            If item.Length >= 3 AndAlso (item.StartsWith("N'") OrElse item.StartsWith("n'")) AndAlso item.EndsWith("'") Then
                item = item.Substring(1)
            End If
            ' Strips one outer pair of quotes and turns each doubled '' back into a single '. This
            ' way quoted and bare items reach CSQ in the same raw form. An item of just '' becomes
            ' empty, while a lone ' is left as it is.
            If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                item = item.Substring(1, item.Length - 2).Replace("''", "'")
            End If
            quoted.Add(CSQ(item))
        Next
        Return String.Join(",", quoted)
    End Function

    ''' <summary>
    ''' Exposes _ERR to callers. It is meaningful after one of the import-style methods has returned
    ''' False because of an exception.
    ''' </summary>
    Friend ReadOnly Property ERR() As String
        Get
            Return _ERR
        End Get
    End Property

    ''' <summary>
    ''' Inserts a Sales row holding only SalesNo and the Format/No pairs, leaving all other columns
    ''' to whatever the table supplies. Returns the affected row count as a Short, and logs the
    ''' statement as an insert only when a row was written.
    ''' </summary>
    Function SaveDefaultFormat(ByVal record As SalesType) As Short
        Try
            With Me
                ' The column list and the VALUES list are paired by position. Adding or removing a
                ' pair means changing both lists at the same index, or values land in the wrong
                ' columns.
                .cmdText = "INSERT INTO Sales(SalesNo " _
                & ", OrderFormat, OrderNo" _
                & ", RefundFormat, RefundNo" _
                & ", ReqFormat, ReqNo" _
                & ", CountFormat, CountNo" _
                & ", RewardFormat, RewardNo" _
                & ", PaymentFormat, PaymentNo" _
                & ", POrderFormat, POrderNo" _
                & ", BuyBottleFormat, BuyBottleNo" _
                & ", CaseInsuranceFormat, CaseInsuranceNo" _
                & ", CaseRefundFormat, CaseRefundNo" _
                & ", TempInvFormat, TempInvNo" _
                & ", TransferFormat, TransferNo" _
                & ", InvoiceTBFormat,InvoiceTBNo" _
                & ",InvCRTBFormat,InvCRTBNo" _
                & ",ReturnTBFormat,ReturnTBNo" _
                & ",ExchangeFormat,ExchangeNo" _
                & ",CustStockFormat,CustStockNo" _
                & ",SurveyFormat,SurveyNo" _
                & ")" _
                & " VALUES(" _
                & CSQ(record.SalesNo) _
                & ", " & CSQ(record.OrderFormat) _
                & ", " & CSQ(record.OrderNo) _
                & ", " & CSQ(record.RefundFormat) _
                & ", " & CSQ(record.RefundNo) _
                & ", " & CSQ(record.ReqFormat) _
                & ", " & CSQ(record.ReqNo) _
                & ", " & CSQ(record.CountFormat) _
                & ", " & CSQ(record.CountNo) _
                & ", " & CSQ(record.RewardFormat) _
                & ", " & CSQ(record.RewardNo) _
                & ", " & CSQ(record.PaymentFormat) _
                & ", " & CSQ(record.PaymentNo) _
                & ", " & CSQ(record.POrderFormat) _
                & ", " & CSQ(record.POrderNo) _
                & ", " & CSQ(record.BuyBottleFormat) _
                & ", " & CSQ(record.BuyBottleNo) _
                & ", " & CSQ(record.CaseInsuranceFormat) _
                & ", " & CSQ(record.CaseInsuranceNo) _
                & ", " & CSQ(record.CaseRefundFormat) _
                & ", " & CSQ(record.CaseRefundNo) _
                & ", " & CSQ(record.TempInvFormat) _
                & ", " & CSQ(record.TempInvNo) _
                & ", " & CSQ(record.TransferFormat) _
                & ", " & CSQ(record.TransferNo) _
                & ", " & CSQ(record.InvoiceTBFormat) _
                & ", " & CSQ(record.InvoiceTBNo) _
                & ", " & CSQ(record.InvCRTBFormat) _
                & ", " & CSQ(record.InvCRTBNo) _
                & ", " & CSQ(record.ReturnTBFormat) _
                & ", " & CSQ(record.ReturnTBNo) _
                & ", " & CSQ(record.ExchangeFormat) _
                & ", " & CSQ(record.ExchangeNo) _
                & ", " & CSQ(record.CustStockFormat) _
                & ", " & CSQ(record.CustStockNo) _
                & ", " & CSQ(record.SurveyFormat) _
                & ", " & CSQ(record.SurveyNo) _
                & ")"
                recordAffect = .Execute_NonQuery
                ' Logging happens only after the statement has affected at least one row, and it
                ' records the same cmdText that was just executed.
                If recordAffect > 0 Then
                    ' Of the five numeric arguments to Save_Log, the Sales inserts in this class
                    ' set the second to 1, the updates set the third and the deletes set the
                    ' fourth. The same pattern recurs in the methods below.
                    Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "SaveDefaultFormat")
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' Inserts a complete salesman row: master fields, every Format/No pair, the discount and GPS
    ''' flags, BranchCode, PriceRequest, Active and GroupCode. Returns the affected row count and
    ''' logs only on success.
    ''' </summary>
    Function AddSales(ByVal record As SalesType) As Short
        Try
            With Me
                ' Columns and VALUES are matched by position. The discount and GPS Shorts go
                ' through CSQ here, while PriceRequest and Active near the end are appended as
                ' bare numbers.
                .cmdText = "INSERT INTO Sales(SalesNo, SalesName, Passwd, CompanyID, SupNo, PaymentCode, VanNo, WhsCode, OrderType" _
                & ", OrderFormat, OrderNo, RefundFormat, RefundNo" _
                & ", ReqFormat, ReqNo, CountFormat, CountNo" _
                & ", RewardFormat, RewardNo, PaymentFormat, PaymentNo" _
                & ", POrderFormat, POrderNo" _
                & ", BuyBottleFormat, BuyBottleNo" _
                & ", CaseInsuranceFormat, CaseInsuranceNo" _
                & ", CaseRefundFormat, CaseRefundNo" _
                & ", TempInvFormat, TempInvNo" _
                & ", TransferFormat, TransferNo" _
                & ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc" _
                & ", UseGPS, BranchCode" _
                & ", InvoiceTBFormat,InvoiceTBNo" _
                & ",InvCRTBFormat,InvCRTBNo" _
                & ",ReturnTBFormat,ReturnTBNo" _
                & ",ExchangeFormat,ExchangeNo" _
                & ",CustStockFormat,CustStockNo" _
                & ",SurveyFormat,SurveyNo" _
                & " ,PriceRequest" _
                & " ,Active" _
                & " ,GroupCode" _
                & ")" _
                & " VALUES(" _
                & CSQ(record.SalesNo) _
                & ", " & CSQ(record.SalesName) _
                & ", " & CSQ(record.Passwd) _
                & ", " & CSQ(record.CompanyID) _
                & ", " & CSQ(record.SupNo) _
                & ", " & CSQ(record.PaymentCode) _
                & ", " & CSQ(record.VanNo) _
                & ", " & CSQ(record.WhsCode) _
                & ", " & CSQ(record.OrderType) _
                & ", " & CSQ(record.OrderFormat) _
                & ", " & CSQ(record.OrderNo) _
                & ", " & CSQ(record.RefundFormat) _
                & ", " & CSQ(record.RefundNo) _
                & ", " & CSQ(record.ReqFormat) _
                & ", " & CSQ(record.ReqNo) _
                & ", " & CSQ(record.CountFormat) _
                & ", " & CSQ(record.CountNo) _
                & ", " & CSQ(record.RewardFormat) _
                & ", " & CSQ(record.RewardNo) _
                & ", " & CSQ(record.PaymentFormat) _
                & ", " & CSQ(record.PaymentNo) _
                & ", " & CSQ(record.POrderFormat) _
                & ", " & CSQ(record.POrderNo) _
                & ", " & CSQ(record.BuyBottleFormat) _
                & ", " & CSQ(record.BuyBottleNo) _
                & ", " & CSQ(record.CaseInsuranceFormat) _
                & ", " & CSQ(record.CaseInsuranceNo) _
                & ", " & CSQ(record.CaseRefundFormat) _
                & ", " & CSQ(record.CaseRefundNo) _
                & ", " & CSQ(record.TempInvFormat) _
                & ", " & CSQ(record.TempInvNo) _
                & ", " & CSQ(record.TransferFormat) _
                & ", " & CSQ(record.TransferNo) _
                & ", " & CSQ(record.ItemDisc) _
                & ", " & CSQ(record.GroupDisc) _
                & ", " & CSQ(record.CustDisc) _
                & ", " & CSQ(record.ShopTypeDisc) _
                & ", " & CSQ(record.UseGPS) _
                & ", " & CSQ(record.BranchCode) _
                & ", " & CSQ(record.InvoiceTBFormat) _
                & ", " & CSQ(record.InvoiceTBNo) _
                & ", " & CSQ(record.InvCRTBFormat) _
                & ", " & CSQ(record.InvCRTBNo) _
                & ", " & CSQ(record.ReturnTBFormat) _
                & ", " & CSQ(record.ReturnTBNo) _
                & ", " & CSQ(record.ExchangeFormat) _
                & ", " & CSQ(record.ExchangeNo) _
                & ", " & CSQ(record.CustStockFormat) _
                & ", " & CSQ(record.CustStockNo) _
                & ", " & CSQ(record.SurveyFormat) _
                & ", " & CSQ(record.SurveyNo) _
                & ", " & record.PriceRequest _
                & ", " & record.Active _
                & ", " & CSQ(record.GroupCode) _
                & ")"
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            ' The exception is reported to the user and not rethrown. The caller learns of the
            ' failure only through the returned count.
            Call MessageBox.Show("Could not add new record to sales!" & ControlChars.NewLine & ex.Message, "AddSales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Overwrites every editable column of the row whose SalesNo matches. SalesNo appears only in
    ''' the WHERE clause, so it cannot be renamed here. An unknown SalesNo returns 0 and writes no
    ''' log entry.
    ''' </summary>
    Function EditSales(ByVal record As SalesType) As Short
        Try
            With Me
                ' Unlike AddSales, the discount and GPS Shorts are concatenated as bare numbers in
                ' this statement. The WHERE clause must stay at the end, after the whole SET list.
                .cmdText = " UPDATE Sales SET SalesName = " & CSQ(record.SalesName) _
                & ", Passwd = " & CSQ(record.Passwd) _
                & ", CompanyID = " & CSQ(record.CompanyID) _
                & ", SupNo = " & CSQ(record.SupNo) _
                & ", PaymentCode = " & CSQ(record.PaymentCode) _
                & ", VanNo = " & CSQ(record.VanNo) _
                & ", WhsCode = " & CSQ(record.WhsCode) _
                & ", OrderType = " & CSQ(record.OrderType) _
                & ", OrderFormat = " & CSQ(record.OrderFormat) _
                & ", OrderNo = " & CSQ(record.OrderNo) _
                & ", RefundFormat = " & CSQ(record.RefundFormat) _
                & ", RefundNo = " & CSQ(record.RefundNo) _
                & ", ReqFormat = " & CSQ(record.ReqFormat) _
                & ", ReqNo = " & CSQ(record.ReqNo) _
                & ", CountFormat = " & CSQ(record.CountFormat) _
                & ", CountNo = " & CSQ(record.CountNo) _
                & ", RewardFormat = " & CSQ(record.RewardFormat) _
                & ", RewardNo = " & CSQ(record.RewardNo) _
                & ", PaymentFormat = " & CSQ(record.PaymentFormat) _
                & ", PaymentNo = " & CSQ(record.PaymentNo) _
                & ", POrderFormat = " & CSQ(record.POrderFormat) _
                & ", POrderNo = " & CSQ(record.POrderNo) _
                & ", BuyBottleFormat = " & CSQ(record.BuyBottleFormat) _
                & ", BuyBottleNo = " & CSQ(record.BuyBottleNo) _
                & ", CaseInsuranceFormat = " & CSQ(record.CaseInsuranceFormat) _
                & ", CaseInsuranceNo = " & CSQ(record.CaseInsuranceNo) _
                & ", CaseRefundFormat = " & CSQ(record.CaseRefundFormat) _
                & ", CaseRefundNo = " & CSQ(record.CaseRefundNo) _
                & ", TempInvFormat = " & CSQ(record.TempInvFormat) _
                & ", TempInvNo = " & CSQ(record.TempInvNo) _
                & ", TransferFormat = " & CSQ(record.TransferFormat) _
                & ", TransferNo = " & CSQ(record.TransferNo) _
                & ", ItemDisc = " & record.ItemDisc _
                & ", GroupDisc = " & record.GroupDisc _
                & ", CustDisc = " & record.CustDisc _
                & ", ShopTypeDisc = " & record.ShopTypeDisc _
                & ", UseGPS = " & record.UseGPS _
                & ", BranchCode = " & CSQ(record.BranchCode) _
                & ", InvoiceTBFormat = " & CSQ(record.InvoiceTBFormat) _
                & ", InvoiceTBNo = " & CSQ(record.InvoiceTBNo) _
                & ", InvCRTBFormat = " & CSQ(record.InvCRTBFormat) _
                & ", InvCRTBNo = " & CSQ(record.InvCRTBNo) _
                & ", ReturnTBFormat = " & CSQ(record.ReturnTBFormat) _
                & ", ReturnTBNo = " & CSQ(record.ReturnTBNo) _
                & ", ExchangeFormat = " & CSQ(record.ExchangeFormat) _
                & ", ExchangeNo = " & CSQ(record.ExchangeNo) _
                & ", CustStockFormat = " & CSQ(record.CustStockFormat) _
                & ", CustStockNo = " & CSQ(record.CustStockNo) _
                & ", SurveyFormat = " & CSQ(record.SurveyFormat) _
                & ", SurveyNo = " & CSQ(record.SurveyNo) _
                & ", PriceRequest = " & record.PriceRequest _
                & ", Active = " & record.Active _
                & ", GroupCode = " & CSQ(record.GroupCode) _
                & " WHERE SalesNo = " & CSQ(record.SalesNo)
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    ' This update is logged with the edit flag in the third numeric slot.
                    Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 0, 1, 0, 0)
                End If
            End With
        Catch ex As Exception
            Call MessageBox.Show("Could not edit record to sales!" & ControlChars.NewLine & ex.Message, "EditSales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Creates the employee row for an imported salesman, with Empcode taken from SalesNo.
    ''' PositionCode is fixed to P01, which is what Lookup_Sales, Lookup_Sales_WH and
    ''' Lookup_Sales_ByPromTargetCode require in Employee, so the salesman appears there only once
    ''' this row exists. EmpStatus is fixed to N. Returns True only when a row was inserted.
    ''' </summary>
    Function AddEmployee_Import(ByVal record As SalesType) As Boolean
        Try
            With Me
                .cmdText = " INSERT INTO employee (Empcode,EmpName,PositionCode,EmpStatus,CompanyID,BranchCode) VALUES  (" _
                            & CSQ(record.SalesNo) _
                            & " ," & CSQ(record.SalesName) _
                            & " ,'P01','N' ," _
                            & CSQ(record.CompanyID) _
                            & " ," & CSQ(record.BranchCode) _
                            & " )"

                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            ' Import methods keep the error for the caller instead of showing a message box, so a
            ' batch run is not interrupted by dialogs.
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renames the employee whose Empcode equals the sales number, and changes no other column.
    ''' False covers both "no matching employee" (ERR untouched) and an exception (ERR set).
    ''' Exist_Employee answers the existence question separately.
    ''' </summary>
    Function EditEmployee_Import(ByVal record As SalesType) As Boolean
        Try
            cmdText = " Update employee SET " _
                        & " EmpName = " & CSQ(record.SalesName) _
                         & " WHERE Empcode = " & CSQ(record.SalesNo)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Minimal insert for imports: master fields, BranchCode and PrefixCode. CustDisc and
    ''' ShopTypeDisc are forced to 1, and every other column, including the Format/No pairs, WhsCode
    ''' and Active, is left to the table. Unlike AddSales, nothing is logged.
    ''' </summary>
    Function AddSales_Import(ByVal record As SalesType) As Boolean
        Try
            With Me


                .cmdText = " INSERT INTO Sales(SalesNo,SalesName,Passwd,CompanyID,SupNo,PaymentCode,VanNo,CustDisc,ShopTypeDisc"
                .cmdText &= " ,BranchCode,PrefixCode)"
                .cmdText &= " VALUES(" & CSQ(record.SalesNo)
                .cmdText &= ", " & CSQ(record.SalesName)
                .cmdText &= ", " & CSQ(record.Passwd)
                .cmdText &= ", " & CSQ(record.CompanyID)
                .cmdText &= ", " & CSQ(record.SupNo)
                .cmdText &= ", " & CSQ(record.PaymentCode)
                .cmdText &= ", " & CSQ(record.VanNo)
                ' These two literal 1 values line up with CustDisc and ShopTypeDisc in the column
                ' list, so both lists must keep the same order.
                .cmdText &= ", 1"
                .cmdText &= ", 1"
                .cmdText &= ", " & CSQ(record.BranchCode)
                .cmdText &= ", " & CSQ(record.PrefixCode)

                .cmdText &= ")"
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' On re-import only SalesName changes; every other setting of an existing salesman stays as it
    ''' was. Returns False when no row has that SalesNo or when the statement throws.
    ''' </summary>
    Function EditSales_Import(ByVal record As SalesType) As Boolean
        Try
            cmdText = " UPDATE Sales SET"
            cmdText &= " SalesName = " & CSQ(record.SalesName)
            cmdText &= " WHERE SalesNo = " & CSQ(record.SalesNo)
            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without an exception, even if no row had that SalesNo.
    ''' The affected count lands in recordAffect without being tested, and no log entry is written.
    ''' </summary>
    Function Delete_Sales_Import(ByVal iSalesNo As String) As Boolean
        Try
            Me.cmdText = "DELETE FROM Sales" & " WHERE SalesNo = " & CSQ(iSalesNo)
            recordAffect = Me.Execute_NonQuery()


            Return True
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Interactive delete. Returns the number of rows removed (0 for an unknown SalesNo) and logs
    ''' with the delete flag only when something was removed. Employee and SalesProduct rows for the
    ''' same number are not touched here; Delete_Product_Sales removes the latter.
    ''' </summary>
    Function DeleteSales(ByVal iSalesNo As String) As Short
        Try
            cmdText = "DELETE FROM Sales" & " WHERE SalesNo = " & CSQ(iSalesNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            Call MessageBox.Show("Could not delete record from sales!" & ControlChars.NewLine & ex.Message, "DeleteSales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Reads CompanyID from Company with no WHERE clause, so a single value comes back even if the
    ''' table has several rows. Any exception yields an empty string, with no message shown.
    ''' </summary>
    Function GetCompanyID() As String
        Dim CompanyID As String = ""
        Try
            cmdText = " SELECT CompanyID FROM Company"
            CompanyID = Execute_Scalar_String()
        Catch ex As Exception
            CompanyID = ""
        End Try
        Return CompanyID
    End Function

    ''' <summary>
    ''' True when at least one Sales row has this SalesNo. recordAffect is reused to hold the count,
    ''' replacing the value left by any earlier statement. An exception returns False, the same
    ''' answer as "not found".
    ''' </summary>
    Friend Function Exist_Salesman(ByVal xSalesNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(SalesNo) FROM Sales WHERE SalesNo = " & CSQ(xSalesNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check against employee.Empcode, which AddEmployee_Import fills with the sales number.
    ''' </summary>
    Friend Function Exist_Employee(ByVal xSalesNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(Empcode) FROM employee WHERE Empcode = " & CSQ(xSalesNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads one salesman into a SalesType. IsRecord reports whether the row was found, and
    ''' Save_Sales and Save_Sales_Employee use it to UPDATE or INSERT under the same SalesNo. Rows
    ''' are read only when Use_Connection_Type is ODBC (compared after ToUpper). For any other type
    ''' the default SalesType comes back, with IsRecord False and all fields at their type defaults,
    ''' including SalesNo.
    ''' </summary>
    Friend Function Get_Sales(ByVal iSalesNo As String) As SalesType
        Dim result As New SalesType
        Try
            ' PrefixCode is not selected, so a record from here always carries PrefixCode as
            ' Nothing.
            cmdText = " SELECT SalesNo, SalesName, Passwd, CompanyID, SupNo, PaymentCode, VanNo, WhsCode, OrderType" _
            & ", OrderFormat, OrderNo, RefundFormat, RefundNo, ReqFormat, ReqNo, CountFormat, CountNo, RewardFormat, RewardNo, PaymentFormat, PaymentNo" _
            & ", POrderFormat, POrderNo, BuyBottleFormat, BuyBottleNo" _
            & ", CaseInsuranceFormat, CaseInsuranceNo, CaseRefundFormat, CaseRefundNo" _
            & ", TempInvFormat, TempInvNo, TransferFormat, TransferNo" _
            & ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc" _
            & ", UseGPS, BranchCode" _
            & ", InvoiceTBFormat" _
            & ",InvoiceTBNo" _
            & ",InvCRTBFormat" _
            & ",InvCRTBNo" _
            & ",ReturnTBFormat" _
            & ",ReturnTBNo" _
            & ",ExchangeFormat" _
            & ",ExchangeNo" _
            & ",CustStockFormat" _
            & ",CustStockNo" _
            & ",SurveyFormat" _
            & ",SurveyNo" _
            & " ,PriceRequest" _
            & " ,Active" _
            & " ,GroupCode" _
            & " FROM Sales WHERE SalesNo = " & CSQ(iSalesNo)
            ' Odbc_Dr, read below, is not created in this method. It is read after Execute_Reader
            ' and closed at the end of the ODBC branch.
            Call Execute_Reader()

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' Only the first returned row is read.
                    If Odbc_Dr.Read Then
                        With result
                            .IsRecord = True
                            ' SalesNo is copied from the argument rather than from the row.
                            .SalesNo = iSalesNo
                            .SalesName = CV.String(Odbc_Dr.Item("SalesName"))
                            .Passwd = CV.String(Odbc_Dr.Item("Passwd"))
                            .CompanyID = CV.String(Odbc_Dr.Item("CompanyID"))
                            .SupNo = CV.String(Odbc_Dr.Item("SupNo"))
                            .PaymentCode = CV.String(Odbc_Dr.Item("PaymentCode"))
                            .VanNo = CV.String(Odbc_Dr.Item("VanNo"))
                            .WhsCode = CV.String(Odbc_Dr.Item("WhsCode"))
                            .OrderType = CV.String(Odbc_Dr.Item("OrderType"))
                            .OrderFormat = CV.String(Odbc_Dr.Item("OrderFormat"))
                            .OrderNo = CV.String(Odbc_Dr.Item("OrderNo"))
                            .RefundFormat = CV.String(Odbc_Dr.Item("RefundFormat"))
                            .RefundNo = CV.String(Odbc_Dr.Item("RefundNo"))
                            .ReqFormat = CV.String(Odbc_Dr.Item("ReqFormat"))
                            .ReqNo = CV.String(Odbc_Dr.Item("ReqNo"))
                            .CountFormat = CV.String(Odbc_Dr.Item("CountFormat"))
                            .CountNo = CV.String(Odbc_Dr.Item("CountNo"))
                            .RewardFormat = CV.String(Odbc_Dr.Item("RewardFormat"))
                            .RewardNo = CV.String(Odbc_Dr.Item("RewardNo"))
                            .PaymentFormat = CV.String(Odbc_Dr.Item("PaymentFormat"))
                            .PaymentNo = CV.String(Odbc_Dr.Item("PaymentNo"))
                            .POrderFormat = CV.String(Odbc_Dr.Item("POrderFormat"))
                            .POrderNo = CV.String(Odbc_Dr.Item("POrderNo"))
                            .BuyBottleFormat = CV.String(Odbc_Dr.Item("BuyBottleFormat"))
                            .BuyBottleNo = CV.String(Odbc_Dr.Item("BuyBottleNo"))
                            .CaseInsuranceFormat = CV.String(Odbc_Dr.Item("CaseInsuranceFormat"))
                            .CaseInsuranceNo = CV.String(Odbc_Dr.Item("CaseInsuranceNo"))
                            .CaseRefundFormat = CV.String(Odbc_Dr.Item("CaseRefundFormat"))
                            .CaseRefundNo = CV.String(Odbc_Dr.Item("CaseRefundNo"))
                            .TempInvFormat = CV.String(Odbc_Dr.Item("TempInvFormat"))
                            .TempInvNo = CV.String(Odbc_Dr.Item("TempInvNo"))
                            .TransferFormat = CV.String(Odbc_Dr.Item("TransferFormat"))
                            .TransferNo = CV.String(Odbc_Dr.Item("TransferNo"))
                            .ItemDisc = CV.Bit(Odbc_Dr.Item("ItemDisc"))
                            .GroupDisc = CV.Bit(Odbc_Dr.Item("GroupDisc"))
                            .CustDisc = CV.Bit(Odbc_Dr.Item("CustDisc"))
                            .ShopTypeDisc = CV.Bit(Odbc_Dr.Item("ShopTypeDisc"))
                            .UseGPS = CV.Bit(Odbc_Dr.Item("UseGPS"))
                            .BranchCode = CV.String(Odbc_Dr.Item("BranchCode"))
                            ' UseRePrint is taken from ItemDisc rather than from a column of its
                            ' own, so both always hold the same value in a record loaded here.
                            .UseRePrint = .ItemDisc
                            .InvoiceTBFormat = CV.String(Odbc_Dr.Item("InvoiceTBFormat"))
                            .InvoiceTBNo = CV.String(Odbc_Dr.Item("InvoiceTBNo"))
                            .InvCRTBFormat = CV.String(Odbc_Dr.Item("InvCRTBFormat"))
                            .InvCRTBNo = CV.String(Odbc_Dr.Item("InvCRTBNo"))

                            .ReturnTBFormat = CV.String(Odbc_Dr.Item("ReturnTBFormat"))
                            .ReturnTBNo = CV.String(Odbc_Dr.Item("ReturnTBNo"))

                            .ExchangeFormat = CV.String(Odbc_Dr.Item("ExchangeFormat"))
                            .ExchangeNo = CV.String(Odbc_Dr.Item("ExchangeNo"))

                            .CustStockFormat = CV.String(Odbc_Dr.Item("CustStockFormat"))
                            .CustStockNo = CV.String(Odbc_Dr.Item("CustStockNo"))

                            .SurveyFormat = CV.String(Odbc_Dr.Item("SurveyFormat"))
                            .SurveyNo = CV.String(Odbc_Dr.Item("SurveyNo"))

                            .PriceRequest = CV.Bit(Odbc_Dr.Item("PriceRequest"))
                            .Active = CV.Bit(Odbc_Dr.Item("Active"))
                            .GroupCode = CV.String(Odbc_Dr.Item("GroupCode"))

                        End With
                    Else
                        With result
                            ' When no row matches, every field is set to "" or 0 so callers get
                            ' empty strings instead of Nothing. IsRecord False then steers the
                            ' next Save_Sales into an INSERT.
                            .IsRecord = False
                            .SalesNo = iSalesNo
                            .SalesName = ""
                            .Passwd = ""
                            .CompanyID = ""
                            .SupNo = ""
                            .PaymentCode = ""
                            .VanNo = ""
                            .WhsCode = ""
                            .OrderType = ""
                            .OrderFormat = ""
                            .OrderNo = ""
                            .RefundFormat = ""
                            .RefundNo = ""
                            .ReqFormat = ""
                            .ReqNo = ""
                            .CountFormat = ""
                            .CountNo = ""
                            .RewardFormat = ""
                            .RewardNo = ""
                            .PaymentFormat = ""
                            .PaymentNo = ""
                            .POrderFormat = ""
                            .POrderNo = ""
                            .BuyBottleFormat = ""
                            .BuyBottleNo = ""
                            .CaseInsuranceFormat = ""
                            .CaseInsuranceNo = ""
                            .CaseRefundFormat = ""
                            .CaseRefundNo = ""
                            .TempInvFormat = ""
                            .TempInvNo = ""
                            .TransferFormat = ""
                            .TransferNo = ""
                            .ItemDisc = 0
                            .GroupDisc = 0
                            .CustDisc = 0
                            .ShopTypeDisc = 0
                            .UseGPS = 0
                            .BranchCode = ""
                            .UseRePrint = 0
                            .InvoiceTBFormat = ""
                            .InvoiceTBNo = ""
                            .InvCRTBFormat = ""
                            .InvCRTBNo = ""

                            .ReturnTBFormat = ""
                            .ReturnTBNo = ""

                            .ExchangeFormat = ""
                            .ExchangeNo = ""

                            .CustStockFormat = ""
                            .CustStockNo = ""

                            .SurveyFormat = ""
                            .SurveyNo = ""
                            .PriceRequest = 0
                            .Active = 0
                            .GroupCode = ""

                        End With
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            ' After an exception a message is shown and the function returns whatever had been
            ' filled into result by then.
            Call MessageBox.Show(ex.Message, "Get_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Save driven by IsRecord: UPDATE when Get_Sales found the row, INSERT otherwise. Both
    ''' statements stop at BranchCode. The TB, Exchange, CustStock and Survey pairs, PriceRequest,
    ''' Active and GroupCode are neither changed by the update nor supplied by the insert. Returns
    ''' True only when a row was affected, and logs the call as an edit or an add to match.
    ''' </summary>
    Friend Function Save_Sales(ByVal rSales As SalesType) As Boolean
        Try
            With Me
                If rSales.IsRecord Then
                    ' In both branches the discount and GPS Shorts go through CSQ, as in AddSales.
                    .cmdText = " UPDATE Sales SET SalesName = " & CSQ(rSales.SalesName) _
                    & ", Passwd = " & CSQ(rSales.Passwd) _
                    & ", CompanyID = " & CSQ(rSales.CompanyID) _
                    & ", SupNo = " & CSQ(rSales.SupNo) _
                    & ", PaymentCode = " & CSQ(rSales.PaymentCode) _
                    & ", VanNo = " & CSQ(rSales.VanNo) _
                    & ", WhsCode = " & CSQ(rSales.WhsCode) _
                    & ", OrderType = " & CSQ(rSales.OrderType) _
                    & ", OrderFormat = " & CSQ(rSales.OrderFormat) _
                    & ", OrderNo = " & CSQ(rSales.OrderNo) _
                    & ", RefundFormat = " & CSQ(rSales.RefundFormat) _
                    & ", RefundNo = " & CSQ(rSales.RefundNo) _
                    & ", ReqFormat = " & CSQ(rSales.ReqFormat) _
                    & ", ReqNo = " & CSQ(rSales.ReqNo) _
                    & ", CountFormat = " & CSQ(rSales.CountFormat) _
                    & ", CountNo = " & CSQ(rSales.CountNo) _
                    & ", RewardFormat = " & CSQ(rSales.RewardFormat) _
                    & ", RewardNo = " & CSQ(rSales.RewardNo) _
                    & ", PaymentFormat = " & CSQ(rSales.PaymentFormat) _
                    & ", PaymentNo = " & CSQ(rSales.PaymentNo) _
                    & ", POrderFormat = " & CSQ(rSales.POrderFormat) _
                    & ", POrderNo = " & CSQ(rSales.POrderNo) _
                    & ", BuyBottleFormat = " & CSQ(rSales.BuyBottleFormat) _
                    & ", BuyBottleNo = " & CSQ(rSales.BuyBottleNo) _
                    & ", CaseInsuranceFormat = " & CSQ(rSales.CaseInsuranceFormat) _
                    & ", CaseInsuranceNo = " & CSQ(rSales.CaseInsuranceNo) _
                    & ", CaseRefundFormat = " & CSQ(rSales.CaseRefundFormat) _
                    & ", CaseRefundNo = " & CSQ(rSales.CaseRefundNo) _
                    & ", TempInvFormat = " & CSQ(rSales.TempInvFormat) _
                    & ", TempInvNo = " & CSQ(rSales.TempInvNo) _
                    & ", TransferFormat = " & CSQ(rSales.TransferFormat) _
                    & ", TransferNo = " & CSQ(rSales.TransferNo) _
                    & ", ItemDisc = " & CSQ(rSales.ItemDisc) _
                    & ", GroupDisc = " & CSQ(rSales.GroupDisc) _
                    & ", CustDisc = " & CSQ(rSales.CustDisc) _
                    & ", ShopTypeDisc = " & CSQ(rSales.ShopTypeDisc) _
                    & ", UseGPS = " & CSQ(rSales.UseGPS) _
                    & ", BranchCode = " & CSQ(rSales.BranchCode) _
                    & " WHERE SalesNo = " & CSQ(rSales.SalesNo)
                Else
                    .cmdText = " INSERT INTO Sales(SalesNo, SalesName, Passwd, CompanyID, SupNo, PaymentCode, VanNo, WhsCode, OrderType" _
                    & ", OrderFormat, OrderNo, RefundFormat, RefundNo" _
                    & ", ReqFormat, ReqNo, CountFormat, CountNo" _
                    & ", RewardFormat, RewardNo, PaymentFormat, PaymentNo" _
                    & ", POrderFormat, POrderNo" _
                    & ", BuyBottleFormat, BuyBottleNo" _
                    & ", CaseInsuranceFormat, CaseInsuranceNo" _
                    & ", CaseRefundFormat, CaseRefundNo" _
                    & ", TempInvFormat, TempInvNo" _
                    & ", TransferFormat, TransferNo" _
                    & ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc" _
                    & ", UseGPS, BranchCode" _
                    & ") VALUES( " & CSQ(rSales.SalesNo) _
                    & "," & CSQ(rSales.SalesName) _
                    & "," & CSQ(rSales.Passwd) _
                    & "," & CSQ(rSales.CompanyID) _
                    & "," & CSQ(rSales.SupNo) _
                    & "," & CSQ(rSales.PaymentCode) _
                    & "," & CSQ(rSales.VanNo) _
                    & "," & CSQ(rSales.WhsCode) _
                    & "," & CSQ(rSales.OrderType) _
                    & "," & CSQ(rSales.OrderFormat) _
                    & "," & CSQ(rSales.OrderNo) _
                    & "," & CSQ(rSales.RefundFormat) _
                    & "," & CSQ(rSales.RefundNo) _
                    & "," & CSQ(rSales.ReqFormat) _
                    & "," & CSQ(rSales.ReqNo) _
                    & "," & CSQ(rSales.CountFormat) _
                    & "," & CSQ(rSales.CountNo) _
                    & "," & CSQ(rSales.RewardFormat) _
                    & "," & CSQ(rSales.RewardNo) _
                    & "," & CSQ(rSales.PaymentFormat) _
                    & "," & CSQ(rSales.PaymentNo) _
                    & "," & CSQ(rSales.POrderFormat) _
                    & "," & CSQ(rSales.POrderNo) _
                    & "," & CSQ(rSales.BuyBottleFormat) _
                    & "," & CSQ(rSales.BuyBottleNo) _
                    & "," & CSQ(rSales.CaseInsuranceFormat) _
                    & "," & CSQ(rSales.CaseInsuranceNo) _
                    & "," & CSQ(rSales.CaseRefundFormat) _
                    & "," & CSQ(rSales.CaseRefundNo) _
                    & "," & CSQ(rSales.TempInvFormat) _
                    & "," & CSQ(rSales.TempInvNo) _
                    & "," & CSQ(rSales.TransferFormat) _
                    & "," & CSQ(rSales.TransferNo) _
                    & "," & CSQ(rSales.ItemDisc) _
                    & "," & CSQ(rSales.GroupDisc) _
                    & "," & CSQ(rSales.CustDisc) _
                    & "," & CSQ(rSales.ShopTypeDisc) _
                    & "," & CSQ(rSales.UseGPS) _
                    & "," & CSQ(rSales.BranchCode) _
                    & ")"
                End If
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    ' The result is set by assigning to the function name. On the exception path
                    ' the False assigned in the Catch is what the caller receives.
                    Save_Sales = True
                    If rSales.IsRecord Then
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 0, 1, 0, 0)
                    Else
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                    End If
                Else : Save_Sales = False
                End If
            End With
        Catch ex As Exception
            Save_Sales = False
            Call MessageBox.Show(ex.Message, "Save_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Variant of Save_Sales with a narrower UPDATE and a wider INSERT. The UPDATE touches only
    ''' SalesName, SupNo, CompanyID, BranchCode and Active, leaving an existing salesman's Format/No
    ''' settings alone. The INSERT writes every Format/No pair plus Active, but not PriceRequest or
    ''' GroupCode.
    ''' </summary>
    Friend Function Save_Sales_Employee(ByVal rSales As SalesType) As Boolean
        Try
            With Me
                If rSales.IsRecord Then
                    ' Active is concatenated as a bare number here, the same way as in EditSales.
                    .cmdText = " UPDATE Sales SET SalesName = " & CSQ(rSales.SalesName) _
                    & ", SupNo = " & CSQ(rSales.SupNo) _
                    & ", CompanyID = " & CSQ(rSales.CompanyID) _
                    & ", BranchCode = " & CSQ(rSales.BranchCode) _
                    & ", Active = " & rSales.Active _
                    & " WHERE SalesNo = " & CSQ(rSales.SalesNo)
                Else
                    ' Column order differs from AddSales: the TB, Exchange, CustStock and Survey
                    ' pairs come before the discount columns. The VALUES list follows that same
                    ' order, with the discount and GPS Shorts and Active appended as bare numbers.
                    .cmdText = " INSERT INTO Sales(SalesNo, SalesName, Passwd, CompanyID, SupNo, PaymentCode, VanNo, WhsCode, OrderType" _
                    & ", OrderFormat, OrderNo, RefundFormat, RefundNo" _
                    & ", ReqFormat, ReqNo, CountFormat, CountNo" _
                    & ", RewardFormat, RewardNo, PaymentFormat, PaymentNo" _
                    & ", POrderFormat, POrderNo" _
                    & ", BuyBottleFormat, BuyBottleNo" _
                    & ", CaseInsuranceFormat, CaseInsuranceNo" _
                    & ", CaseRefundFormat, CaseRefundNo" _
                    & ", TempInvFormat, TempInvNo" _
                    & ", TransferFormat, TransferNo" _
                    & ", InvoiceTBFormat,InvoiceTBNo" _
                    & ",InvCRTBFormat,InvCRTBNo" _
                    & ",ReturnTBFormat,ReturnTBNo" _
                    & ",ExchangeFormat,ExchangeNo" _
                    & ",CustStockFormat,CustStockNo" _
                    & ",SurveyFormat,SurveyNo" _
                    & ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc" _
                    & ", UseGPS, BranchCode" _
                    & ", Active" _
                    & ") VALUES( " & CSQ(rSales.SalesNo) _
                    & "," & CSQ(rSales.SalesName) _
                    & "," & CSQ(rSales.Passwd) _
                    & "," & CSQ(rSales.CompanyID) _
                    & "," & CSQ(rSales.SupNo) _
                    & "," & CSQ(rSales.PaymentCode) _
                    & "," & CSQ(rSales.VanNo) _
                    & "," & CSQ(rSales.WhsCode) _
                    & "," & CSQ(rSales.OrderType) _
                    & "," & CSQ(rSales.OrderFormat) _
                    & "," & CSQ(rSales.OrderNo) _
                    & "," & CSQ(rSales.RefundFormat) _
                    & "," & CSQ(rSales.RefundNo) _
                    & "," & CSQ(rSales.ReqFormat) _
                    & "," & CSQ(rSales.ReqNo) _
                    & "," & CSQ(rSales.CountFormat) _
                    & "," & CSQ(rSales.CountNo) _
                    & "," & CSQ(rSales.RewardFormat) _
                    & "," & CSQ(rSales.RewardNo) _
                    & "," & CSQ(rSales.PaymentFormat) _
                    & "," & CSQ(rSales.PaymentNo) _
                    & "," & CSQ(rSales.POrderFormat) _
                    & "," & CSQ(rSales.POrderNo) _
                    & "," & CSQ(rSales.BuyBottleFormat) _
                    & "," & CSQ(rSales.BuyBottleNo) _
                    & "," & CSQ(rSales.CaseInsuranceFormat) _
                    & "," & CSQ(rSales.CaseInsuranceNo) _
                    & "," & CSQ(rSales.CaseRefundFormat) _
                    & "," & CSQ(rSales.CaseRefundNo) _
                    & "," & CSQ(rSales.TempInvFormat) _
                    & "," & CSQ(rSales.TempInvNo) _
                    & "," & CSQ(rSales.TransferFormat) _
                    & "," & CSQ(rSales.TransferNo) _
                    & ", " & CSQ(rSales.InvoiceTBFormat) _
                    & ", " & CSQ(rSales.InvoiceTBNo) _
                    & ", " & CSQ(rSales.InvCRTBFormat) _
                    & ", " & CSQ(rSales.InvCRTBNo) _
                    & ", " & CSQ(rSales.ReturnTBFormat) _
                    & ", " & CSQ(rSales.ReturnTBNo) _
                    & ", " & CSQ(rSales.ExchangeFormat) _
                    & ", " & CSQ(rSales.ExchangeNo) _
                    & ", " & CSQ(rSales.CustStockFormat) _
                    & ", " & CSQ(rSales.CustStockNo) _
                    & ", " & CSQ(rSales.SurveyFormat) _
                    & ", " & CSQ(rSales.SurveyNo) _
                    & "," & rSales.ItemDisc _
                    & "," & rSales.GroupDisc _
                    & "," & rSales.CustDisc _
                    & "," & rSales.ShopTypeDisc _
                    & "," & rSales.UseGPS _
                    & "," & CSQ(rSales.BranchCode) _
                    & "," & rSales.Active _
                    & ")"
                End If
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    Save_Sales_Employee = True
                    If rSales.IsRecord Then
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 0, 1, 0, 0)
                    Else
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                    End If
                Else : Save_Sales_Employee = False
                End If
            End With
        Catch ex As Exception
            Save_Sales_Employee = False
            Call MessageBox.Show(ex.Message, "Save_Sales_Employee", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Finds the salesman assigned to a van. ORDER BY SalesNo puts the lowest sales number first
    ''' when several salesmen share the van. On an exception the van number itself is returned in
    ''' place of a sales number.
    ''' </summary>
    Friend Function Get_Sales_ByVan(ByVal iVanNo As String) As String
        Dim iSalesNo As String
        Try
            cmdText = " SELECT SalesNo FROM Sales WHERE VanNo = " & CSQ(iVanNo) & " ORDER BY SalesNo"
            iSalesNo = Execute_Scalar_String()
        Catch ex As Exception
            iSalesNo = iVanNo
        End Try
        Return iSalesNo
    End Function

    ''' <summary>
    ''' Reverse of Get_Sales_ByVan. On an exception it returns the sales number it was given in
    ''' place of a van number.
    ''' </summary>
    Friend Function Get_VanNo_BySales(ByVal iSalesNo As String) As String
        Dim iVanNo As String
        Try
            cmdText = " SELECT VanNo FROM Sales WHERE SalesNo = " & CSQ(iSalesNo)
            iVanNo = Execute_Scalar_String()

        Catch ex As Exception
            iVanNo = iSalesNo
        End Try
        Return iVanNo
    End Function

    ''' <summary>
    ''' True when the van table has a row with both this van number and this branch. After an
    ''' exception the message is shown and the function returns False, the default of a Boolean
    ''' function that reaches its end without Return.
    ''' </summary>
    Friend Function IsVanNo_Match_Branch(ByVal iVanNo As String, ByVal iBranchCode As String) As Boolean
        Try
            cmdText = " SELECT count(*) FROM van" _
                             & " WHERE vanno = " & CSQ(iVanNo) _
                             & " AND BranchCode = " & CSQ(iBranchCode)

            If Execute_Scalar_Integer() > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "IsVanNo_Match_Branch")
        End Try
    End Function

    '********************* SELECT statement *********************
    Function GetSalesBySales(ByVal iSalesNo As String) As DataSet
        Dim dsData As New DataSet
        Try
            ' Van is joined with LEFT OUTER JOIN, so a salesman with no VanNo, or one naming a
            ' missing van, still comes back with VanDesc and Volume null.
            cmdText = " SELECT s.SalesNo, s.SalesName, s.Passwd, s.CompanyID, s.PaymentCode, s.SupNo, s.VanNo, v.VanDesc, v.Volume, s.WhsCode"
            cmdText &= ", s.OrderType, s.OrderFormat, s.OrderNo, s.RefundFormat, s.RefundNo, s.ReqFormat, s.ReqNo, s.CountFormat, s.CountNo"
            cmdText &= ", s.RewardFormat, s.RewardNo, s.PaymentFormat, s.PaymentNo, s.POrderFormat, s.POrderNo, s.BuyBottleFormat, s.BuyBottleNo"
            cmdText &= ", s.TempInvFormat, s.TempInvNo, s.CaseInsuranceFormat, s.CaseInsuranceNo, s.CaseRefundFormat, s.CaseRefundNo"
            cmdText &= ", s.TransferFormat, s.TransferNo"
            cmdText &= ", s.ItemDisc, s.GroupDisc, s.CustDisc, s.ShopTypeDisc"
            cmdText &= ", s.UseGPS, s.BranchCode"
            cmdText &= " FROM Sales s"
            cmdText &= " LEFT OUTER JOIN Van v ON (s.VanNo = v.VanNo)"
            cmdText &= " WHERE s.SalesNo = " & CSQ(iSalesNo)
            ' The query already has a WHERE, so both filters are told to append AND and are given
            ' the s. prefix to match the Sales alias. Here the sales filter is applied whatever
            ' the branch filter returns, unlike the lookup methods below.
            Call Filter_Security_Branch(cmdText, False, "s.")
            Call Filter_Security_Sales(cmdText, False, "s.")
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show("Could not read sales data!" & ControlChars.NewLine & ex.Message, "GetSalesBySales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Returns every salesman with no security filter, unlike the first Select_Sales_ListView
    ''' overload, which applies the branch and sales filters.
    ''' </summary>
    Function GetSalesAll() As DataSet
        Dim dsData As New DataSet
        Try
            cmdText = "SELECT SalesNo, SalesName, Passwd, CompanyID, PaymentCode, SupNo, VanNo, WhsCode"
            cmdText &= ", OrderType, OrderFormat, OrderNo, RefundFormat, RefundNo, ReqFormat, ReqNo, CountFormat, CountNo, RewardFormat, RewardNo, PaymentFormat, PaymentNo, POrderFormat, POrderNo, TempInvFormat, TempInvNo, BuyBottleFormat, BuyBottleNo"
            cmdText &= ", CaseInsuranceFormat, CaseInsuranceNo, CaseRefundFormat, CaseRefundNo"
            cmdText &= ", TransferFormat, TransferNo"
            cmdText &= ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc"
            cmdText &= ", UseGPS, BranchCode"
            cmdText &= " FROM Sales"
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show("Could not read sales data!" & ControlChars.NewLine & ex.Message, "GetSalesAll", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Returns "" if the query throws. For an unknown SalesNo the result is whatever
    ''' Execute_Scalar_String yields when no row matches.
    ''' </summary>
    Function GetSalesName(ByVal iSalesNo As String) As String
        Dim SalesName As String = ""
        Try
            cmdText = "SELECT SalesName FROM Sales"
            cmdText &= " WHERE SalesNo = " & CSQ(iSalesNo)
            SalesName = Execute_Scalar_String()
        Catch ex As Exception
            Call MessageBox.Show("Could not read sales data!" & ControlChars.NewLine & ex.Message, "GetSalesName", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return SalesName
    End Function

    ''' <summary>
    ''' Fills a new DataTable named Sales with only number and name, unfiltered and sorted by
    ''' SalesNo.
    ''' </summary>
    Function GetSalesLookup() As DataTable
        Dim tbl As New DataTable("Sales")
        Try
            cmdText = " SELECT SalesNo, SalesName FROM Sales ORDER BY SalesNo"
            Call Fill_DataTable(tbl, "Sales")
        Catch ex As Exception
            Call MessageBox.Show("Could not read sales data!" & ControlChars.NewLine & ex.Message, "GetSalesLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return tbl
    End Function

    ''' <summary>
    ''' Lists salesmen who also exist as P01 employees, the position AddEmployee_Import assigns. The
    ''' constant 0 AS CountSalesNo gives the same columns as Lookup_Sales_ByPromTargetCode, where
    ''' that column is computed. dsData is passed to Fill_DataSet and the same reference is
    ''' returned.
    ''' </summary>
    Friend Function Lookup_Sales(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT SalesNo, SalesName, VanNo, BranchCode ,0 AS CountSalesNo FROM Sales WHERE SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE PositionCode = 'P01')"
            ' The branch filter gets False because the query already has a WHERE. The sales
            ' filter, which also appends AND, is added only when the branch filter returns True.
            ' Filter_Security_Branch1 below, for instance, returns True only after appending its
            ' own clause and False for the admin groups.
            If Filter_Security_Branch(cmdText, False, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            ' ORDER BY is appended after the filters because they add their conditions at the end
            ' of the string. Appending it earlier would leave those conditions after ORDER BY.
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Like Lookup_Sales, but also limited to vans of the given warehouse whose IsWarehouse is 0,
    ''' and without the CountSalesNo column.
    ''' </summary>
    Friend Function Lookup_Sales_WH(ByRef dsData As DataSet, ByVal iWHCode As String) As DataSet
        Try
            cmdText = " SELECT SalesNo, SalesName, VanNo, BranchCode FROM Sales WHERE SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE PositionCode = 'P01') AND VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWHCode) & " AND IsWarehouse = 0)"
            If Filter_Security_Branch(cmdText, False, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales_WH", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Lists all salesmen with Volume, restricted only by the security filters. The base query has
    ''' no WHERE yet, so the branch filter is passed True to open one.
    ''' </summary>
    Friend Function Lookup_Sales(ByRef dsData As DataSet, ByVal iSalesNo As String) As DataSet
        Try
            cmdText = " SELECT SalesNo, SalesName, BranchCode, VanNo, Volume FROM Sales"
            If Filter_Security_Branch(cmdText, True, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Salesmen whose van belongs to the given warehouse. No security filters are applied, and
    ''' ORDER BY is already inside the string, so nothing may be appended after it.
    ''' </summary>
    Friend Function Lookup_Sales_ByWarehouse(ByRef dsData As DataSet, ByVal iWHCode As String) As DataSet
        Try
            cmdText = " SELECT SalesNo, SalesName, VanNo, BranchCode ,0 AS CountSalesNo FROM Sales WHERE VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWHCode) & ") ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales_ByBranch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' For each P01 salesman, CountSalesNo marks membership in stringSalesNo: it is 1 when
    ''' S.SalesNo is in the list built by Quote_SalesNo_List, otherwise 0. Example: with list
    ''' A01,A03 and salesmen A01, A02, A03, the column reads 1, 0, 1. The filters use the S. prefix
    ''' to match the alias.
    ''' </summary>
    Friend Function Lookup_Sales_ByPromTargetCode(ByRef dsData As DataSet, ByVal iPromTargetCode As String, ByVal stringSalesNo As String) As DataSet
        Try
            cmdText = " SELECT S.SalesNo, S.SalesName, S.VanNo, S.BranchCode ,(SELECT COUNT(SalesNo) FROM Sales WHERE SalesNo = S.SalesNo AND SalesNo IN (" & Quote_SalesNo_List(stringSalesNo) & ")) AS CountSalesNo FROM Sales S WHERE S.SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE PositionCode = 'P01')"
            If Filter_Security_Branch(cmdText, False, "S.") Then
                Call Filter_Security_Sales(cmdText, False, "S.")
            End If
            cmdText &= " ORDER BY S.SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales_ByPromTargetCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Warehouse-based counterpart of Lookup_Sales_ByPromTargetCode with the same CountSalesNo
    ''' marking. It applies no security filters and carries ORDER BY inline.
    ''' </summary>
    Friend Function Lookup_Sales_ByWarehouse_ByPromTargetCode(ByRef dsData As DataSet, ByVal iWHCode As String, ByVal iPromTargetCode As String, ByVal stringSalesNo As String) As DataSet
        Try
            cmdText = " SELECT S.SalesNo, S.SalesName, S.VanNo, S.BranchCode ,(SELECT COUNT(SalesNo) FROM Sales WHERE SalesNo = S.SalesNo AND SalesNo IN (" & Quote_SalesNo_List(stringSalesNo) & ")) AS CountSalesNo FROM Sales S WHERE S.VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWHCode) & ") ORDER BY S.SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Lookup_Sales_ByBranch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Returns master fields, the No columns rather than the Format columns, the discount and GPS
    ''' flags, PriceRequest and Active. Rows are limited by the branch and sales filters, with True
    ''' passed first because the query has no WHERE yet.
    ''' </summary>
    Function Select_Sales_ListView(ByRef dsSales As DataSet) As DataSet

        Try
            cmdText = "SELECT SalesNo, SalesName, Passwd, CompanyID, PaymentCode, SupNo, VanNo, WhsCode"
            cmdText &= ", OrderType, OrderNo, RefundNo, ReqNo, CountNo, RewardNo, PaymentNo, POrderNo, TempInvNo, BuyBottleNo"
            cmdText &= ", CaseInsuranceNo, CaseRefundNo"
            cmdText &= ", TransferNo"
            cmdText &= ",InvoiceTBNo,InvCRTBNo,ReturnTBNo,ExchangeNo"
            cmdText &= ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc"
            cmdText &= ", UseGPS, BranchCode"
            cmdText &= ", PriceRequest, Active"
            cmdText &= " FROM Sales"
            If Filter_Security_Branch(cmdText, True, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsSales, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsSales

    End Function

    ''' <summary>
    ''' Single-salesman version of the list query. It bypasses the security filters, so it returns
    ''' the row for whatever SalesNo is passed in.
    ''' </summary>
    Function Select_Sales_ListView(ByRef dsSales As DataSet, ByVal iSalesNo As String) As DataSet
        Try

            cmdText = "SELECT SalesNo, SalesName, Passwd, CompanyID, PaymentCode, SupNo, VanNo, WhsCode"
            cmdText &= ", OrderType, OrderNo, RefundNo, ReqNo, CountNo, RewardNo, PaymentNo, POrderNo, TempInvNo, BuyBottleNo"
            cmdText &= ", CaseInsuranceNo, CaseRefundNo"
            cmdText &= ", TransferNo"
            cmdText &= ",InvoiceTBNo,InvCRTBNo,ReturnTBNo,ExchangeNo"
            cmdText &= ", ItemDisc, GroupDisc, CustDisc, ShopTypeDisc"
            cmdText &= ", UseGPS, BranchCode"
            cmdText &= ", PriceRequest, Active"
            cmdText &= " FROM Sales"
            cmdText &= " WHERE SalesNo = " & CSQ(iSalesNo)
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsSales, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsSales
    End Function

    ''' <summary>
    ''' Number and name only, with the same WHERE-opening filter sequence as Select_Sales_ListView.
    ''' </summary>
    Friend Function Select_SalesView(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT SalesNo, SalesName FROM Sales"
            If Filter_Security_Branch(cmdText, True, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_SalesView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Builds combo-box rows: a pseudo entry for all salesmen followed by each salesman shown as
    ''' number plus name.
    ''' </summary>
    Friend Function Select_Sales_ComboBox(ByRef dsData As DataSet) As DataSet
        Try
            ' The pseudo row uses ' #1ALL' as both SalesNo and BranchCode. Its leading space makes
            ' it sort ahead of codes that begin with a letter or digit under ORDER BY SalesNo.
            ' UNION also removes any duplicate rows.
            cmdText = " SELECT ' #1ALL' AS SalesNo, '==All Salesman==' AS SalesName, ' #1ALL' AS BranchCode UNION"
            ' MySQL ODBC needs CONCAT, while the other branch joins strings with +. Both produce
            ' the number, two spaces, then the name. Under Option Compare Text this Select Case
            ' match ignores letter case.
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText &= " SELECT SalesNo, CONCAT(SalesNo,'  ',SalesName) AS SalesName, BranchCode FROM Sales"
                Case Else
                    cmdText &= " SELECT SalesNo, (SalesNo+'  '+SalesName) AS SalesName, BranchCode FROM Sales"
            End Select
            ' The filters are appended after the second SELECT, so they restrict only the Sales
            ' part and never remove the pseudo row. That SELECT has no WHERE, hence True.
            If Filter_Security_Branch(cmdText, True, "") Then
                Call Filter_Security_Sales(cmdText, False, "")
            End If
            ' This ORDER BY applies to the whole UNION result.
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_ComboBox", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' With an empty iStringSalesNo every salesman is returned; otherwise only those in the list.
    ''' In VB, Nothing compares equal to "", so Nothing also means all.
    ''' </summary>
    Friend Function Select_Sales_RPT(ByRef dsSales As DataSet, ByVal iStringSalesNo As String) As DataSet
        Try
            cmdText = " SELECT SalesNo,SalesName,VanNo FROM Sales"
            If iStringSalesNo = "" Then
            Else
                cmdText &= " WHERE SalesNo IN (" & Quote_SalesNo_List(iStringSalesNo) & ")"
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsSales, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsSales
    End Function

    ''' <summary>
    ''' Salesmen of one branch, with no security filter. Returns True after a successful fill and
    ''' False after an exception.
    ''' </summary>
    Friend Function Select_Sales_Branch_RPT(ByRef dsSales As DataSet, ByVal iBranchCode As String) As Boolean
        Try
            cmdText = " SELECT SalesNo,SalesName,VanNo FROM Sales WHERE BranchCode = " _
            & CSQ(iBranchCode) _
            & " ORDER BY SalesNo"
            Call Fill_DataSet(dsSales, "Sales")
            Return True
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_Branch_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Salesmen of one branch who have at least one Transac_Header row with TransacType '3'. The
    ''' first seven characters of that row's DocDate must equal iYYYYMM exactly, so the argument has
    ''' to match how DocDate is stored.
    ''' </summary>
    Friend Function Select_Sales_Branch_RPT(ByRef dsSales As DataSet, ByVal iBranchCode As String, ByVal iYYYYMM As String) As DataSet
        Try
            cmdText = " SELECT SalesNo,SalesName,VanNo FROM Sales WHERE BranchCode = " _
            & CSQ(iBranchCode) _
            & " AND SalesNo IN (SELECT DISTINCT SalesNo FROM Transac_Header WHERE TransacType = '3' AND LEFT(DocDate,7) = " & CSQ(iYYYYMM) & ")" _
            & " ORDER BY SalesNo"
            Call Fill_DataSet(dsSales, "Sales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_Branch_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsSales
    End Function

    ''' <summary>
    ''' Loads the listed salesmen into a table named PromTargetSales. The constant 0 AS SeqNo gives
    ''' each row that column ready for later numbering.
    ''' </summary>
    Friend Function Select_Sales_BySalesNo(ByRef dsData As DataSet, ByVal iSelected_SalesNo As String) As DataSet
        Try
            cmdText = " SELECT 0 AS SeqNo, SalesNo, SalesName FROM Sales WHERE SalesNo IN (" & Quote_SalesNo_List(iSelected_SalesNo) & ") ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "PromTargetSales")
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Sales_BySalesNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    '******* Security ******
    Friend Function Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, ByVal iPrefix_Table As String) As Boolean

        Try
            ' Group names are compared after ToLower and Trim. The four admin names get no clause
            ' and the function returns False, the default on that path. Every other group gets a
            ' BranchCode IN (...) condition based on EmpOfBranch, joined with WHERE or AND as the
            ' caller asks.
            Select Case Login_Account.GroupID.ToLower.Trim
                Case "rbsadmin", "admin", "administrator", "administrators"
                Case Else
                    ' A login without an EmpCode is matched in EmpOfBranch by its UserID instead.
                    If Login_Account.EmpCode.Trim = "" Then
                        If WHERE_Condition Then
                            icmdtext &= " WHERE"
                        Else
                            icmdtext &= " AND"
                        End If
                        icmdtext &= " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.UserID) & ")"
                    Else
                        If WHERE_Condition Then
                            icmdtext &= " WHERE"
                        Else
                            icmdtext &= " AND"
                        End If
                        icmdtext &= " " & iPrefix_Table & " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & ")"
                    End If
                    ' True here means a clause was appended. The lookup methods rely on that
                    ' before adding the sales filter with AND.
                    Return True
            End Select
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Filter_Security_Branch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Restricts SalesNo to the logged-in employee and the people below them in the
    ''' Employee.ManagerNo chain. Admin groups get no clause and return False. Other groups return
    ''' True even when EmpCode is blank and nothing was appended.
    ''' </summary>
    Friend Function Filter_Security_Sales(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean, _
Optional ByVal iPrefix_Table As String = "") As Boolean

        Try
            Select Case Login_Account.GroupID.ToLower.Trim
                Case "rbsadmin", "admin", "administrator", "administrators"
                Case Else
                    If Login_Account.EmpCode.Trim <> "" Then
                        '*** Login user not Admin (Not full license user)
                        If WHERE_Condition Then
                            icmdtext &= " WHERE"
                        Else
                            icmdtext &= " AND"
                        End If
                        ' Covers the employee and four levels beneath them. If X manages Y, Y
                        ' manages Z, Z manages W and W manages V, then X sees X, Y, Z, W and V,
                        ' but not anyone reporting to V. A fifth level would need one more nested
                        ' =ANY subquery.
                        icmdtext &= " " & iPrefix_Table & " SalesNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & " OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & ") OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & ")) OR ManagerNo =ANY(SELECT DISTINCT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo =ANY(SELECT EmpCode FROM Employee WHERE ManagerNo = " & CSQ(Login_Account.EmpCode) & "))) )"
                    End If
                    Return True
            End Select
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Filter_Security_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when the query throws, after showing a message.
    ''' </summary>
    Function Get_BranchCode(ByVal iSalesNo As String) As String
        Dim iBranchCode As String = ""
        Try
            cmdText = " SELECT BranchCode FROM Sales WHERE SalesNo = " & CSQ(iSalesNo)
            iBranchCode = Execute_Scalar_String()
        Catch ex As Exception
            Call MessageBox.Show("Could not read branch data!" & ControlChars.NewLine & ex.Message, "Get_BranchCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
            iBranchCode = ""
        End Try
        Return iBranchCode
    End Function

    ''' <summary>
    ''' Counts other salesmen on the same van, excluding iSalesNo_Except. 0 means the van is free
    ''' for that salesman; for example, van V1 used only by A01 gives 0 when checked for A01 and 1
    ''' for A02. An exception leaves the Integer result at its default of 0.
    ''' </summary>
    Function IsDuplicate_Van(ByVal iVanNo As String, ByVal iSalesNo_Except As String) As Integer
        Try
            cmdText = "select count(vanno) from Sales where SalesNo <> " & CSQ(iSalesNo_Except)
            cmdText &= " and vanNo = " & CSQ(iVanNo)
            IsDuplicate_Van = Execute_Scalar_Integer()
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "IsDuplicate_Van")
        End Try
    End Function

    Function GetSalesByBranch(ByVal iBranchCode As String) As DataSet
        Dim dsData As New DataSet
        Try
            ' The branch comes from the argument, with no security filter applied.
            cmdText = " SELECT s.SalesNo, s.SalesName, s.VanNo"
            cmdText &= " FROM Sales s"
            cmdText &= " LEFT OUTER JOIN Van v ON (s.VanNo = v.VanNo)"
            cmdText &= " WHERE s.BranchCode = " & CSQ(iBranchCode)
            Call Fill_DataSet(dsData, "Sales")
        Catch ex As Exception
            Call MessageBox.Show("Could not read sales data!" & ControlChars.NewLine & ex.Message, "GetSalesByBranch", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Counts active salesmen other than xSalesNo. For example, five active salesmen including A01
    ''' give 4 when called with A01, so the salesman passed in never counts toward the total.
    ''' Returns 0 on an exception.
    ''' </summary>
    Friend Function Get_Count_Sales_License(ByVal xSalesNo As String) As Integer
        Try
            cmdText = " SELECT COUNT(SalesNo) FROM Sales" _
                            & " WHERE Active = 1" _
                            & " AND SalesNo NOT IN (" & CSQ(xSalesNo) & ")"
            recordAffect = Execute_Scalar_Integer()
        Catch ex As Exception
            recordAffect = 0
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' With xModifiedOnly, only rows whose Exported is 0 or NULL are returned, which are the rows
    ''' Export_Salesman has not yet marked. Returns True after a fill and False after an exception.
    ''' </summary>
    Friend Function Select_Salesman_Export(ByRef dsData As DataSet, ByVal xModifiedOnly As Boolean) As Boolean
        Try
            cmdText = " SELECT SalesNo,SalesName,Passwd,CompanyID,PaymentCode,SupNo,VanNo,WhsCode,OrderType" _
                              & " FROM Sales"
            If xModifiedOnly Then
                cmdText &= " WHERE (Exported = 0 OR Exported IS NULL)"
            End If
            cmdText &= " ORDER BY SalesNo"
            Call Fill_DataSet(dsData, "Salesman")
            Return True
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Salesman_Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks one salesman as exported and stamps ExportedDate with GETDATE(). The Exported
    ''' condition keeps a second call from moving the date forward. Returns True even when no row
    ''' changed.
    ''' </summary>
    Friend Function Export_Salesman(ByVal xSalesNo As String) As Boolean
        Try
            cmdText = " UPDATE Sales SET Exported = 1" _
                       & " ,ExportedDate = GETDATE()" _
            & " WHERE SalesNo = " & CSQ(xSalesNo) _
            & " AND (Exported = 0 OR Exported IS NULL)"

            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Export_Salesman", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    '*** Product by Sales
    Friend Function Select_Product_Sales(ByRef dsData As DataSet, ByVal xSalesNo As String) As Boolean
        Try
            ' Items linked to the salesman through SalesProduct, with no security filter.
            cmdText = " SELECT SuperSKU,ItemCode,ItemDesc FROM Item" _
                        & " WHERE ItemCode IN (SELECT ItemCode FROM SalesProduct WHERE SalesNo = " & CSQ(xSalesNo) & ")" _
                        & " ORDER BY ItemCode"
            Call Fill_DataSet(dsData, "Product")
            Return True
        Catch ex As Exception
            Call MessageBox.Show(ex.Message, "Select_Product_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always inserts one SalesProduct link. xis_record only selects the log flag: True logs the
    ''' call as an edit even though the statement is an INSERT. A duplicate link is left to the
    ''' table to accept or reject.
    ''' </summary>
    Friend Function Save_Product_Sales(ByVal xis_record As Boolean, ByVal xSalesNo As String, ByVal xItemCode As String) As Boolean
        Try
            With Me
                .cmdText = " INSERT INTO SalesProduct(SalesNo,ItemCode) VALUES( " _
                & CSQ(xSalesNo) _
                & "," & CSQ(xItemCode) _
                & ")"
                recordAffect = .Execute_NonQuery
                If recordAffect > 0 Then
                    Save_Product_Sales = True
                    If xis_record Then
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 0, 1, 0, 0)
                    Else
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", .cmdText, 0, 1, 0, 0, 0)
                    End If
                Else : Save_Product_Sales = False
                End If
            End With
        Catch ex As Exception
            Save_Product_Sales = False
            Call MessageBox.Show(ex.Message, "Save_Product_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Removes every product link of one salesman. Returns False, with no log entry, when the
    ''' salesman had none.
    ''' </summary>
    Friend Function Delete_Product_Sales(ByVal xSalesNo As String) As Boolean
        Try
            cmdText = " DELETE FROM SalesProduct WHERE SalesNo = " & CSQ(xSalesNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_Product_Sales = True
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else : Delete_Product_Sales = False
            End If
        Catch ex As Exception
            Delete_Product_Sales = False
            Call MessageBox.Show(ex.Message, "Delete_Product_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Removes a single salesman and item link. Returns False when that pair did not exist.
    ''' </summary>
    Friend Function Delete_Product_Sales(ByVal xSalesNo As String, ByVal xItemCode As String) As Boolean
        Try
            cmdText = " DELETE FROM SalesProduct" _
                        & " WHERE SalesNo = " & CSQ(xSalesNo) _
                        & " AND ItemCode = " & CSQ(xItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Delete_Product_Sales = True
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else : Delete_Product_Sales = False
            End If
        Catch ex As Exception
            Delete_Product_Sales = False
            Call MessageBox.Show(ex.Message, "Delete_Product_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Import counterpart of Save_Product_Sales. It runs through Execute_NonQuery_NoMSG, writes no
    ''' log, and reports exceptions through ERR. xis_record has no effect here.
    ''' </summary>
    Friend Function Save_Product_Sales_Import(ByVal xis_record As Boolean, ByVal xSalesNo As String, ByVal xItemCode As String) As Boolean
        Try
            With Me
                .cmdText = " INSERT INTO SalesProduct(SalesNo,ItemCode) VALUES( " _
                & CSQ(xSalesNo) _
                & "," & CSQ(xItemCode) _
                & ")"
                recordAffect = .Execute_NonQuery_NoMSG
                If recordAffect > 0 Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Empties the whole SalesProduct table for every salesman, so an import can rebuild all links.
    ''' Returns False when the table was already empty, and logs as a delete only when rows were
    ''' removed.
    ''' </summary>
    Friend Function Delete_Product_Sales_Import() As Boolean
        Try
            cmdText = " DELETE FROM SalesProduct"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
                Return True
            Else : Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function


End Class
