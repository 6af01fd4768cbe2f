Option Compare Text

Partial Public Class Transac
    Inherits Database

    ''' <summary>
    ''' Holds the message of the most recent failure in AddTransacHeader_Import or
    ''' Update_NetTotal_Import. Nothing in this class clears it on success, so it keeps that text
    ''' until another failure overwrites it.
    ''' </summary>
    Private _ERR As String

    ''' <summary>
    ''' Gives callers of the import methods the error text, because those methods report failure
    ''' only through their return value and show no dialog.
    ''' </summary>
    Friend ReadOnly Property ERR() As String
        Get
            Return _ERR
        End Get
    End Property

    ''' <summary>
    ''' Returns one row per distinct four-character prefix of Transac_Header.DocDate, in ascending
    ''' order, in a table named dtYear. Rows whose DocDate starts with the same four characters
    ''' collapse into a single DocYear row.
    ''' </summary>
    Public Function GetYear() As DataTable
        Dim dt As New DataTable

        Try
            ' The expression Left(DocDate,4) appears in the SELECT, GROUP BY and ORDER BY clauses.
            ' The grouping and sorting therefore act on the four-character prefix and not on the
            ' full DocDate value.
            cmdText = "SELECT Left(Transac_Header.DocDate,4) AS DocYear"
            cmdText += " FROM Transac_Header"
            cmdText += " GROUP BY Left(Transac_Header.DocDate,4)"
            cmdText += " ORDER BY Left(Transac_Header.DocDate,4)"
            Call Fill_DataTable(dt, "dtYear")
        Catch ex As Exception
            ' On failure the error is only shown in a message box. The method still returns dt as
            ' it stands, so callers must handle an empty table.
            MessageBox.Show(ex.Message, "GroupByYear")
        End Try

        ' Assigning to the function name sets the return value. Control then falls off the end of
        ' the function.
        GetYear = dt
    End Function

    ''' <summary>
    ''' Builds one INSERT that covers every stored header column except the import-only ones. It
    ''' returns the row count reported by Execute_NonQuery, so 1 means the row was written.
    ''' </summary>
    Public Function AddTransacHeader(ByVal record As TransacHeaderType) As Short
        Try
            cmdText = "INSERT INTO Transac_Header(DocNo, TransacType, DocDate, DocTime, ShipDate, SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate, TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht, TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note, OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt, Latitude, Longtitude, SatelliteTime, ShipAddr, UpdateStk, Date1, Date2, OneDay, TotalRequisVolume, TotalCurrentStockVolume, TotalVolume, TotalRequisWeight, TotalCurrentStockWeight, GrandTotalWeight, CompanyID,BranchCode, Approved) VALUES("
            ' Text and date fields go through CSQ, while numeric and flag fields are added
            ' directly with CStr. Values are appended in exactly the column order listed above, so
            ' adding a column means changing both lists in the same position.
            cmdText = cmdText + CSQ(record.DocNo)
            cmdText = cmdText + ", " & CSQ(record.TransacType)
            cmdText = cmdText + ", " & CSQ(record.DocDate)
            cmdText = cmdText + ", " & CSQ(record.DocTime)
            cmdText = cmdText + ", " & CSQ(record.ShipDate)
            cmdText = cmdText + ", " & CSQ(record.SalesNo)
            cmdText = cmdText + ", " & CSQ(record.VanNo)
            cmdText = cmdText + ", " & CSQ(record.CustNo)
            cmdText = cmdText + ", " & CSQ(record.RefNo)
            cmdText = cmdText + ", " & CSQ(record.RefDate)
            cmdText = cmdText + ", " & CSQ(record.PriceListNo)
            cmdText = cmdText + ", " & CSQ(record.VatType)
            cmdText = cmdText + ", " & CSQ(record.VisitDate)
            cmdText = cmdText + ", " + CStr(record.TotalBeforeDisc)
            cmdText = cmdText + ", " + CStr(record.CustDisc)
            cmdText = cmdText + ", " + CStr(record.ShopTypeDisc)
            cmdText = cmdText + ", " + CStr(record.DiscPer)
            cmdText = cmdText + ", " + CStr(record.DiscPerAmt)
            cmdText = cmdText + ", " + CStr(record.DiscBaht)
            cmdText = cmdText + ", " + CStr(record.TotalAfterDisc)
            cmdText = cmdText + ", " + CStr(record.VatTotal)
            cmdText = cmdText + ", " + CStr(record.NetTotal)
            cmdText = cmdText + ", " & CSQ(record.DocStatus)
            cmdText = cmdText + ", " & CSQ(record.Note)
            cmdText = cmdText + ", " + CStr(record.OverCredit)
            cmdText = cmdText + ", " + CStr(record.CreditLimit)
            cmdText = cmdText + ", " + CStr(record.CreditBalance)
            cmdText = cmdText + ", " + CStr(record.SumNetTotal)
            cmdText = cmdText + ", " + CStr(record.OverCreditAmt)
            cmdText = cmdText + ", " & CSQ(record.Latitude)
            cmdText = cmdText + ", " & CSQ(record.Longtitude)
            cmdText = cmdText + ", " & CSQ(record.SatelliteTime)
            cmdText = cmdText + ", " & CSQ(record.ShipAddr)
            cmdText = cmdText + ", " & CStr(record.UpdateStk)
            cmdText = cmdText + ", " & CSQ(record.Date1)
            cmdText = cmdText + ", " & CSQ(record.Date2)
            cmdText = cmdText + ", " & CStr(record.OneDay)
            cmdText = cmdText + ", " & CStr(record.TotalRequisVolume)
            cmdText = cmdText + ", " & CStr(record.TotalCurrentStockVolume)
            cmdText = cmdText + ", " & CStr(record.TotalVolume)
            cmdText = cmdText + ", " & CStr(record.TotalRequisWeight)
            cmdText = cmdText + ", " & CStr(record.TotalCurrentStockWeight)
            cmdText = cmdText + ", " & CStr(record.GrandTotalWeight)
            cmdText = cmdText + ", " & CSQ(record.CompanyID)
            cmdText = cmdText + ", " & CSQ(record.BranchCode)
            cmdText = cmdText + ", " & CStr(record.Approved)
            cmdText = cmdText + ")"

            ' Execute_NonQuery runs whatever SQL is currently in cmdText. That is why cmdText must
            ' be fully built before this call.
            recordAffect = Execute_NonQuery()

            ' A log entry is written only when at least one row was inserted. It records the exact
            ' SQL text that was executed.
            If recordAffect > 0 Then
                ' Of the five trailing numeric arguments, the second is set to 1 for an insert.
                ' EditTransacHeader sets the third and DeleteTransacHeader sets the fourth.
                Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            ' Errors are reported with a modal dialog rather than through ERR. Code that calls
            ' this method from an unattended loop will therefore stop at each failure.
            MessageBox.Show("Could not add new record to Transac_Header!" + vbNewLine + ex.Message, "AddTransacHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Returns recordAffect as a Short. After a failure it holds whatever value it had before,
        ' because the catch block does not reset it.
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Rewrites every non-key column of the header that matches both DocNo and TransacType. The
    ''' return value is the number of rows updated, and 0 means no header had that key pair.
    ''' </summary>
    Public Function EditTransacHeader(ByVal record As TransacHeaderType) As Short
        Try
            ' DocNo and TransacType are left out of the SET list. They act only as the key in the
            ' WHERE clause, so this method cannot change a document's number or type.
            cmdText = "UPDATE Transac_Header SET  DocDate = " & CSQ(record.DocDate)
            cmdText = cmdText + ", DocTime = " & CSQ(record.DocTime)
            cmdText = cmdText + ", ShipDate = " & CSQ(record.ShipDate)
            cmdText = cmdText + ", SalesNo = " & CSQ(record.SalesNo)
            cmdText = cmdText + ", VanNo = " & CSQ(record.VanNo)
            cmdText = cmdText + ", CustNo = " & CSQ(record.CustNo)
            cmdText = cmdText + ", RefNo = " & CSQ(record.RefNo)
            cmdText = cmdText + ", RefDate = " & CSQ(record.RefDate)
            cmdText = cmdText + ", PriceListNo = " & CSQ(record.PriceListNo)
            cmdText = cmdText + ", VatType = " & CSQ(record.VatType)
            cmdText = cmdText + ", VisitDate = " & CSQ(record.VisitDate)
            cmdText = cmdText + ", TotalBeforeDisc = " + CStr(record.TotalBeforeDisc)
            cmdText = cmdText + ", CustDisc = " + CStr(record.CustDisc)
            cmdText = cmdText + ", ShopTypeDisc = " + CStr(record.ShopTypeDisc)
            cmdText = cmdText + ", DiscPer = " + CStr(record.DiscPer)
            cmdText = cmdText + ", DiscPerAmt = " + CStr(record.DiscPerAmt)
            cmdText = cmdText + ", DiscBaht = " + CStr(record.DiscBaht)
            cmdText = cmdText + ", TotalAfterDisc = " + CStr(record.TotalAfterDisc)
            cmdText = cmdText + ", VatTotal = " + CStr(record.VatTotal)
            cmdText = cmdText + ", NetTotal = " + CStr(record.NetTotal)
            cmdText = cmdText + ", DocStatus = " & CSQ(record.DocStatus)
            cmdText = cmdText + ", Note = " & CSQ(record.Note)
            cmdText = cmdText + ", OverCredit = " + CStr(record.OverCredit)
            cmdText = cmdText + ", CreditLimit = " + CStr(record.CreditLimit)
            cmdText = cmdText + ", CreditBalance = " + CStr(record.CreditBalance)
            cmdText = cmdText + ", SumNetTotal = " + CStr(record.SumNetTotal)
            cmdText = cmdText + ", OverCreditAmt = " + CStr(record.OverCreditAmt)
            cmdText = cmdText + ", Latitude = " & CSQ(record.Latitude)
            cmdText = cmdText + ", Longtitude = " & CSQ(record.Longtitude)
            cmdText = cmdText + ", SatelliteTime = " & CSQ(record.SatelliteTime)
            cmdText = cmdText + ", ShipAddr = " & CSQ(record.ShipAddr)
            cmdText = cmdText + ", UpdateStk = " + CStr(record.UpdateStk)
            cmdText = cmdText + ", Date1 = " & CSQ(record.Date1)
            cmdText = cmdText + ", Date2 = " & CSQ(record.Date2)
            ' OneDay, TotalVolume and GrandTotalWeight are first converted with CStr and then
            ' passed through CSQ here. The insert methods append the same fields with CStr alone.
            cmdText = cmdText + ", OneDay = " & CSQ(CStr(record.OneDay))
            cmdText = cmdText + ", TotalRequisVolume = " & CStr(record.TotalRequisVolume)
            cmdText = cmdText + ", TotalCurrentStockVolume = " & CStr(record.TotalCurrentStockVolume)
            cmdText = cmdText + ", TotalVolume = " & CSQ(CStr(record.TotalVolume))
            cmdText = cmdText + ", TotalRequisWeight = " & CStr(record.TotalRequisWeight)
            cmdText = cmdText + ", TotalCurrentStockWeight = " & CStr(record.TotalCurrentStockWeight)
            cmdText = cmdText + ", GrandTotalWeight = " & CSQ(CStr(record.GrandTotalWeight))
            cmdText = cmdText + ", CompanyID = " & CSQ(record.CompanyID)
            cmdText = cmdText + ", BranchCode = " & CSQ(record.BranchCode)
            cmdText = cmdText + ", Approved = " & CStr(record.Approved)
            ' Both key parts are required. Matching on DocNo alone could touch headers of another
            ' transaction type that share the number.
            cmdText = cmdText + " WHERE DocNo = " & CSQ(record.DocNo)
            cmdText = cmdText + " AND TransacType = " & CSQ(record.TransacType)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The third flag is set to 1 to mark this log entry as an edit.
                Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Transac_Header!" + vbNewLine + ex.Message, "EditTransacHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Insert variant used for imported documents. It adds FromVanNo and five timestamp columns. It
    ''' does not use record.DocTime, writes no log, and reports failures through ERR and a return
    ''' value of 0 instead of a dialog.
    ''' </summary>
    Public Function AddTransacHeader_Import(ByVal record As TransacHeaderType) As Short
        Try
            cmdText = "INSERT INTO Transac_Header(DocNo, TransacType, DocDate, DocTime, ShipDate, SalesNo, VanNo, CustNo, RefNo, RefDate, PriceListNo, VatType, VisitDate, TotalBeforeDisc, CustDisc, ShopTypeDisc, DiscPer, DiscPerAmt, DiscBaht, TotalAfterDisc, VatTotal, NetTotal, DocStatus, Note, OverCredit, CreditLimit, CreditBalance, SumNetTotal, OverCreditAmt, Latitude, Longtitude, SatelliteTime, ShipAddr, UpdateStk, Date1, Date2, OneDay, TotalRequisVolume, TotalCurrentStockVolume, TotalVolume, TotalRequisWeight, TotalCurrentStockWeight, GrandTotalWeight, CompanyID, BranchCode, FromVanNo, Approved, CreatedDate,ApprovedDate,UpdateStkDate,Document_Modified, ImportedDate) VALUES("
            cmdText = cmdText + CSQ(record.DocNo)
            cmdText = cmdText + ", " & CSQ(record.TransacType)
            cmdText = cmdText + ", " & CSQ(record.DocDate)
            ' Because the file uses Option Compare Text, this string comparison ignores case, so
            ' "mysql odbc" also selects the MySQL branch. On both branches DocTime becomes the
            ' database server's current time as five characters.
            If DB_DRIVER = "MySQL ODBC" Then
                ' MySQL's format '%H:%i' yields hours and minutes, for example 14:05.
                cmdText = cmdText + ", DATE_FORMAT(now(),'%H:%i')"
            Else
                ' On the other branch, CONVERT style 114 gives hh:mi:ss:mmm, for example
                ' 14:05:33:120. LEFT(...,5) then trims that to 14:05, which matches the MySQL
                ' branch.
                cmdText = cmdText + ", LEFT(CONVERT( VARCHAR(15), GETDATE() , 114 ), 5)"
            End If
            cmdText = cmdText + ", " & CSQ(record.ShipDate)
            cmdText = cmdText + ", " & CSQ(record.SalesNo)
            cmdText = cmdText + ", " & CSQ(record.VanNo)
            cmdText = cmdText + ", " & CSQ(record.CustNo)
            cmdText = cmdText + ", " & CSQ(record.RefNo)
            cmdText = cmdText + ", " & CSQ(record.RefDate)
            cmdText = cmdText + ", " & CSQ(record.PriceListNo)
            cmdText = cmdText + ", " & CSQ(record.VatType)
            cmdText = cmdText + ", " & CSQ(record.VisitDate)
            cmdText = cmdText + ", " + CStr(record.TotalBeforeDisc)
            cmdText = cmdText + ", " + CStr(record.CustDisc)
            cmdText = cmdText + ", " + CStr(record.ShopTypeDisc)
            cmdText = cmdText + ", " + CStr(record.DiscPer)
            cmdText = cmdText + ", " + CStr(record.DiscPerAmt)
            cmdText = cmdText + ", " + CStr(record.DiscBaht)
            cmdText = cmdText + ", " + CStr(record.TotalAfterDisc)
            cmdText = cmdText + ", " + CStr(record.VatTotal)
            cmdText = cmdText + ", " + CStr(record.NetTotal)
            cmdText = cmdText + ", " & CSQ(record.DocStatus)
            cmdText = cmdText + ", " & CSQ(record.Note)
            cmdText = cmdText + ", " + CStr(record.OverCredit)
            cmdText = cmdText + ", " + CStr(record.CreditLimit)
            cmdText = cmdText + ", " + CStr(record.CreditBalance)
            cmdText = cmdText + ", " + CStr(record.SumNetTotal)
            cmdText = cmdText + ", " + CStr(record.OverCreditAmt)
            cmdText = cmdText + ", " & CSQ(record.Latitude)
            cmdText = cmdText + ", " & CSQ(record.Longtitude)
            cmdText = cmdText + ", " & CSQ(record.SatelliteTime)
            cmdText = cmdText + ", " & CSQ(record.ShipAddr)
            cmdText = cmdText + ", " & CStr(record.UpdateStk)
            cmdText = cmdText + ", " & CSQ(record.Date1)
            cmdText = cmdText + ", " & CSQ(record.Date2)
            cmdText = cmdText + ", " & CStr(record.OneDay)
            cmdText = cmdText + ", " & CStr(record.TotalRequisVolume)
            cmdText = cmdText + ", " & CStr(record.TotalCurrentStockVolume)
            cmdText = cmdText + ", " & CStr(record.TotalVolume)
            cmdText = cmdText + ", " & CStr(record.TotalRequisWeight)
            cmdText = cmdText + ", " & CStr(record.TotalCurrentStockWeight)
            cmdText = cmdText + ", " & CStr(record.GrandTotalWeight)
            cmdText = cmdText + ", " & CSQ(record.CompanyID)
            cmdText = cmdText + ", " & CSQ(record.BranchCode)
            cmdText = cmdText + ", " & CSQ(record.FromVanNo)
            cmdText = cmdText + ", " & CStr(record.Approved)
            ' CreatedDate, ApprovedDate, UpdateStkDate, Document_Modified and ImportedDate all
            ' receive GETDATE(). They are stamped with server time, and the record supplies none
            ' of them.
            cmdText = cmdText + ", GETDATE(), GETDATE(), GETDATE(), GETDATE(), GETDATE())"

            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            ' Only the message is kept, in the field exposed by ERR. Setting recordAffect to 0
            ' makes sure the caller sees failure even if an earlier call left a positive count.
            _ERR = ex.Message
            recordAffect = 0
        End Try

        Return CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Overwrites only NetTotal on the header identified by document number and type. It returns
    ''' True when at least one row matched, False when none did, and False with ERR set when an
    ''' exception occurs.
    ''' </summary>
    Friend Function Update_NetTotal_Import(ByVal idocno As String _
                   , ByVal idoctype As String _
       , ByVal inettotal As Double) As Boolean
        Try
            ' The Double is joined into the SQL by the & operator, which applies VB's default
            ' string conversion. CSQ is not applied here.
            cmdText = " UPDATE Transac_Header SET NetTotal = " & inettotal
            cmdText += " WHERE DocNo = " & CSQ(idocno)
            cmdText += " AND TransacType = " & CSQ(idoctype)

            recordAffect = Execute_NonQuery()

            ' The result is a Boolean built from the row count, so a missing header and a failed
            ' statement both look like False. Only the second case sets ERR.
            If (recordAffect) > 0 Then
                Update_NetTotal_Import = True
            Else
                Update_NetTotal_Import = False
            End If
        Catch ex As Exception
            Me._ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the four total columns from rHeader: TotalBeforeDisc, TotalAfterDisc, VatTotal and
    ''' NetTotal. Discount, credit and weight columns are left as stored, so the caller must already
    ''' have recomputed the totals consistently.
    ''' </summary>
    Friend Function Update_Summary(ByVal rHeader As TransacHeaderType) As Boolean
        Try
            ' The numeric totals are joined with &, like NetTotal in Update_NetTotal_Import, and
            ' not through CStr or CSQ. The key still comes from rHeader.DocNo and
            ' rHeader.TransacType.
            cmdText = " UPDATE Transac_Header SET TotalBeforeDisc = " & rHeader.TotalBeforeDisc & ",TotalAfterDisc = " & rHeader.TotalAfterDisc & ",VatTotal = " & rHeader.VatTotal & ",NetTotal = " & rHeader.NetTotal
            cmdText += " WHERE DocNo = " & CSQ(rHeader.DocNo)
            cmdText += " AND TransacType = " & CSQ(rHeader.TransacType)

            recordAffect = Execute_NonQuery()

            If (recordAffect) > 0 Then
                Update_Summary = True
            Else
                Update_Summary = False
            End If
        Catch ex As Exception
            ' Failure shows a dialog and returns False. ERR is not updated, unlike the import
            ' methods.
            Update_Summary = False
            MessageBox.Show(ex.Message, "Update_Summary", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Removes the header with the given document number and type and returns the number of rows
    ''' deleted. This method touches only Transac_Header and no other table.
    ''' </summary>
    Public Function DeleteTransacHeader(ByVal iDocNo As String, ByVal iTransacType As String) As Short
        Try
            cmdText = "DELETE FROM Transac_Header"
            cmdText = cmdText + " WHERE DocNo = " & CSQ(iDocNo)
            cmdText = cmdText + " AND TransacType = " & CSQ(iTransacType)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The fourth flag is set to 1 for a delete. The log is written only when a row was
                ' actually removed.
                Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of Transac_Header!" + vbNewLine + ex.Message, "DeleteTransacHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Writes a reduced copy of a header into ARHeader. It carries dates, parties, totals,
    ''' DocStatus and OrderType, which Transac_Header does not store here, but no discount
    ''' percentages, credit, location or weight fields.
    ''' </summary>
    Public Function AddARHeader(ByVal record As TransacHeaderType) As Short

        Try
            ' The statement is built as one continued expression rather than step by step. The
            ' column list and value list must still line up position for position: 18 columns and
            ' 18 values.
            cmdText = "INSERT INTO ARHeader(DocNo, TransacType, DocDate, DocTime, ShipDate" _
            + " , SalesNo, CustNo, RefNo, RefDate, VatType  " _
            + " , TotalBeforeDisc, CustDisc, ShopTypeDisc,TotalAfterDisc, VatTotal, NetTotal, DocStatus, OrderType" _
            + " ) VALUES(" _
            + CSQ(record.DocNo) _
            + ", " & CSQ(record.TransacType) _
            + ", " & CSQ(record.DocDate) _
            + ", " & CSQ(record.DocTime) _
            + ", " & CSQ(record.ShipDate) _
            + ", " & CSQ(record.SalesNo) _
            + ", " & CSQ(record.CustNo) _
            + ", " & CSQ(record.RefNo) _
            + ", " & CSQ(record.RefDate) _
            + ", " & CSQ(record.VatType) _
            + ", " + CStr(record.TotalBeforeDisc) _
            + ", " + CStr(record.CustDisc) _
            + ", " + CStr(record.ShopTypeDisc) _
            + ", " + CStr(record.TotalAfterDisc) _
            + ", " + CStr(record.VatTotal) _
            + ", " + CStr(record.NetTotal) _
            + ", " & CSQ(record.DocStatus) _
            + ", " & CSQ(record.OrderType) _
        + ")"

            ' No log entry is written for this insert, unlike AddTransacHeader.
            recordAffect = Execute_NonQuery()
        Catch ex As Exception

            ' The dialog caption names this method, while the message text refers to
            ' Transac_Header.
            MessageBox.Show("Could not add new record to Transac_Header!" + vbNewLine + ex.Message, "AddARHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' As in the other Short-returning methods, the count is read from recordAffect, which this
        ' call's Execute_NonQuery sets on success.
        Return CShort(recordAffect)
    End Function

End Class
