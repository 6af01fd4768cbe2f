' Writes accounts-receivable document headers and detail lines, and changes stock, cancel and
' customer fields on Transac_Header, by building SQL text and running it. Every method first
' assigns the statement to the shared cmdText field and then calls Execute_NonQuery or
' Execute_Scalar_String, which take no arguments, so the statement must be in place before the
' call. Row counts land in the shared recordAffect field, so calls on one instance must not
' overlap. The _Import variants report failure by returning False and leaving the message in _ERR,
' while the other methods show a MessageBox and return the affected-row count or a read value.
Partial Public Class Transac
    Inherits Database

#Region "Methods"

#Region "Add & Edit"
#Region "Transac_Header"
    ''' <summary>
    ''' Inserts one ARHeader row with 18 columns in the order of the column list, and the VALUES
    ''' list must keep that same order, so adding a column means editing both lists in step. Returns
    ''' True only when the insert reports at least one affected row. A duplicate key or any other
    ''' database error is caught, its text is stored in _ERR, and False is returned without a
    ''' dialog.
    ''' </summary>
    Public Function AddARHeader_Import(ByVal record As TransacHeaderType) As Boolean
        Try
            cmdText = "INSERT INTO ARHeader(DocNo, TransacType, DocDate, DocTime, ShipDate " & _
            ", SalesNo, CustNo, RefNo, RefDate, VatType" & _
            "   , TotalBeforeDisc, CustDisc, ShopTypeDisc" & _
            ",TotalAfterDisc, VatTotal, NetTotal, DocStatus, OrderType " & _
            ") VALUES(" & _
            CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & _
            CSQ(record.DocDate) & ", " & _
            CSQ(record.DocTime) & ", " & _
            CSQ(record.ShipDate) & ", " & CSQ(record.SalesNo) & ", " & _
            CSQ(record.CustNo) & ", " & _
            CSQ(record.RefNo) & ", " & CSQ(record.RefDate) & ", " & _
            CSQ(record.VatType) & _
            ", " & CStr(record.TotalBeforeDisc) & ", " & CStr(record.CustDisc) & ", " & _
            CStr(record.ShopTypeDisc) & _
            ", " & _
            CStr(record.TotalAfterDisc) & ", " & CStr(record.VatTotal) & ", " & _
            CStr(record.NetTotal) & ", " & _
            CSQ(record.DocStatus) & ", " & _
            CSQ(record.OrderType) & _
            ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddARHeader_Import = True
            Else
                AddARHeader_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddARHeader_Import = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Updates every ARHeader column except DocNo and TransacType, which select the row, so neither
    ''' can be changed through this method. Returns the affected-row count, which is 0 when no row
    ''' matches. recordAffect is not reset here, so after an exception the value returned is
    ''' whatever the last command left in it.
    ''' </summary>
    Public Function EditARHeader(ByVal record As TransacHeaderType) As Short
        Try
            cmdText = "UPDATE ARHeader SET " & _
            " DocDate = " & CSQ(record.DocDate) & _
            ", DocTime = " & CSQ(record.DocTime) & _
            ", ShipDate = " & CSQ(record.ShipDate) & _
            ", SalesNo = " & CSQ(record.SalesNo) & _
            ", CustNo = " & CSQ(record.CustNo) & _
            ", RefNo = " & CSQ(record.RefNo) & _
            ", RefDate = " & CSQ(record.RefDate) & _
            ", VatType = " & CSQ(record.VatType) & _
            ", TotalBeforeDisc = " & CStr(record.TotalBeforeDisc) & _
            ", CustDisc = " & CStr(record.CustDisc) & _
            ", ShopTypeDisc = " & CStr(record.ShopTypeDisc) & _
            ", TotalAfterDisc = " & CStr(record.TotalAfterDisc) & _
            ", VatTotal = " & CStr(record.VatTotal) & _
            ", NetTotal = " & CStr(record.NetTotal) & _
            ", DocStatus = " & CSQ(record.DocStatus) & _
            ", OrderType = " & CSQ(record.OrderType) & _
            " WHERE DocNo = " & CSQ(record.DocNo) & _
            " AND TransacType = " & CSQ(record.TransacType)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Transac_Header!" + vbNewLine + ex.Message, "EditARHeader", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' CShort runs outside the Try, so a count above 32767 would raise OverflowException to the
        ' caller.
        EditARHeader = CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Runs the same UPDATE as EditARHeader, but returns True when at least one row changed. On
    ''' error it stores the message in _ERR instead of showing a dialog, and the caller reads _ERR
    ''' to learn why.
    ''' </summary>
    Public Function EditARHeader_Import(ByVal record As TransacHeaderType) As Boolean
        Try
            cmdText = "UPDATE ARHeader SET " & _
            " DocDate = " & CSQ(record.DocDate) & _
            ", DocTime = " & CSQ(record.DocTime) & _
            ", ShipDate = " & CSQ(record.ShipDate) & _
            ", SalesNo = " & CSQ(record.SalesNo) & _
            ", CustNo = " & CSQ(record.CustNo) & _
            ", RefNo = " & CSQ(record.RefNo) & _
            ", RefDate = " & CSQ(record.RefDate) & _
            ", VatType = " & CSQ(record.VatType) & _
            ", TotalBeforeDisc = " & CStr(record.TotalBeforeDisc) & _
            ", CustDisc = " & CStr(record.CustDisc) & _
            ", ShopTypeDisc = " & CStr(record.ShopTypeDisc) & _
            ", TotalAfterDisc = " & CStr(record.TotalAfterDisc) & _
            ", VatTotal = " & CStr(record.VatTotal) & _
            ", NetTotal = " & CStr(record.NetTotal) & _
            ", DocStatus = " & CSQ(record.DocStatus) & _
            ", OrderType = " & CSQ(record.OrderType) & _
            " WHERE DocNo = " & CSQ(record.DocNo) & _
            " AND TransacType = " & CSQ(record.TransacType)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                EditARHeader_Import = True
            Else
                EditARHeader_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            EditARHeader_Import = False
            Exit Function
        End Try
    End Function
#End Region

#Region "Transac_Detail"
    ''' <summary>
    ''' Inserts one ARDetail line, with Seq, IsFree and PackSize written through CInt and the
    ''' amounts through CStr. Returns the affected-row count, which is 1 on success. On error a
    ''' dialog is shown and the leftover recordAffect is returned, as in EditARHeader.
    ''' </summary>
    Public Function AddARDetail(ByVal record As TransacDetailType) As Short
        Try
            cmdText = "INSERT INTO ARDetail(DocNo, TransacType, Seq, ItemCode, IsFree, PackSize, Qty, UnitCode, UnitFactor, Price, Amount, ItemDisc, AvgGroupDisc, AvgCustDisc, AvgShopTypeDisc, NetAmount, VatAmount " & _
                      ") VALUES(" & _
                      CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & _
                      CInt(record.Seq) & ", " & _
                      CSQ(record.ItemCode) & ", " & CInt(record.IsFree) & ", " & _
                      CInt(record.PackSize) & ", " & _
                      CStr(record.Qty) & ", " & CSQ(record.UnitCode) & ", " & _
                      CStr(record.UnitFactor) & _
                      ", " & CStr(record.Price) & ", " & CStr(record.Amount) & ", " & _
                      CStr(record.ItemDisc) & ", " & _
                      CStr(record.AvgGroupDisc) & ", " & CStr(record.AvgCustDisc) & ", " & _
                      CStr(record.AvgShopTypeDisc) & ", " & _
                      CStr(record.NetAmount) & ", " & _
                      CStr(record.VatAmount) & _
                      ")"
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not add new record to Transac_Detail!" + vbNewLine + ex.Message, "AddARDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        AddARDetail = CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Uses the same column and value lists as AddARDetail, so keep the two in step when changing
    ''' either. Failure is reported as False with the message in _ERR.
    ''' </summary>
    Public Function AddARDetail_Import(ByVal record As TransacDetailType) As Boolean
        Try
            cmdText = "INSERT INTO ARDetail(DocNo, TransacType, Seq, ItemCode, IsFree, PackSize, Qty, UnitCode, UnitFactor, Price, Amount, ItemDisc, AvgGroupDisc, AvgCustDisc, AvgShopTypeDisc, NetAmount, VatAmount " & _
                      ") VALUES(" & _
                      CSQ(record.DocNo) & ", " & CSQ(record.TransacType) & ", " & _
                      CInt(record.Seq) & ", " & _
                      CSQ(record.ItemCode) & ", " & CInt(record.IsFree) & ", " & _
                      CInt(record.PackSize) & ", " & _
                      CStr(record.Qty) & ", " & CSQ(record.UnitCode) & ", " & _
                      CStr(record.UnitFactor) & _
                      ", " & CStr(record.Price) & ", " & CStr(record.Amount) & ", " & _
                      CStr(record.ItemDisc) & ", " & _
                      CStr(record.AvgGroupDisc) & ", " & CStr(record.AvgCustDisc) & ", " & _
                      CStr(record.AvgShopTypeDisc) & ", " & _
                      CStr(record.NetAmount) & ", " & _
                      CStr(record.VatAmount) & _
                      ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddARDetail_Import = True
            Else
                AddARDetail_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddARDetail_Import = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Updates the quantity, price, discount and amount columns of one detail line. The row is
    ''' matched on five columns (DocNo, TransacType, Seq, ItemCode and IsFree), so a record whose
    ''' ItemCode or IsFree differs from the stored line touches nothing and 0 is returned. ItemCode,
    ''' UnitCode and UnitFactor are never changed here.
    ''' </summary>
    Public Function EditARDetail(ByVal record As TransacDetailType) As Short
        Try
            cmdText = "UPDATE ARDetail SET " & _
            "PackSize = " & CStr(record.PackSize) & _
            ", Qty = " & CStr(record.Qty) & _
            ", Price = " & CStr(record.Price) & _
            ", Amount = " & CStr(record.Amount) & _
            ", ItemDisc = " & CStr(record.ItemDisc) & _
            ", AvgGroupDisc = " & CStr(record.AvgGroupDisc) & _
            ", AvgCustDisc = " & CStr(record.AvgCustDisc) & _
            ", AvgShopTypeDisc = " & CStr(record.AvgShopTypeDisc) & _
            ", NetAmount = " & CStr(record.NetAmount) & _
            ", VatAmount = " & CStr(record.VatAmount) & _
            " WHERE DocNo = " & CSQ(record.DocNo) & _
            " AND TransacType = " & CSQ(record.TransacType) & _
            " AND Seq = " & CStr(record.Seq) & _
            " AND ItemCode = " & CSQ(record.ItemCode) & _
            " AND IsFree = " & CStr(record.IsFree)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Transac_Detail!" + vbNewLine + ex.Message, "EditARDetail", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        EditARDetail = CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Uses the same SET and WHERE clauses as EditARDetail. Returns True when a row matched and
    ''' False otherwise, with any exception text left in _ERR.
    ''' </summary>
    Public Function EditARDetail_Import(ByVal record As TransacDetailType) As Boolean
        Try
            cmdText = "UPDATE ARDetail SET " & _
            "PackSize = " & CStr(record.PackSize) & _
            ", Qty = " & CStr(record.Qty) & _
            ", Price = " & CStr(record.Price) & _
            ", Amount = " & CStr(record.Amount) & _
            ", ItemDisc = " & CStr(record.ItemDisc) & _
            ", AvgGroupDisc = " & CStr(record.AvgGroupDisc) & _
            ", AvgCustDisc = " & CStr(record.AvgCustDisc) & _
            ", AvgShopTypeDisc = " & CStr(record.AvgShopTypeDisc) & _
            ", NetAmount = " & CStr(record.NetAmount) & _
            ", VatAmount = " & CStr(record.VatAmount) & _
            " WHERE DocNo = " & CSQ(record.DocNo) & _
            " AND TransacType = " & CSQ(record.TransacType) & _
            " AND Seq = " & CStr(record.Seq) & _
            " AND ItemCode = " & CSQ(record.ItemCode) & _
            " AND IsFree = " & CStr(record.IsFree)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                EditARDetail_Import = True
            Else
                EditARDetail_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            EditARDetail_Import = False
            Exit Function
        End Try
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Marks a Transac_Header document as posted to stock by setting UpdateStk to 1 and stamping
    ''' UpdateStkDate and Document_Modified with the server time from GETDATE(). The guard on
    ''' UpdateStk being 0 or NULL makes the change happen once per document. A second call matches
    ''' no row and returns False, as does an unknown DocNo.
    ''' </summary>
    Friend Function UpdateStock_Document(ByVal iDocno As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = "UPDATE Transac_Header " & _
                "SET UpdateStk = 1 ,UpdateStkDate = GETDATE() ,Document_Modified = GETDATE() " & _
                "WHERE DocNo = " & CSQ(iDocno) & _
                " AND TransacType = " & CSQ(iTransacType) & _
                " AND (UpdateStk = 0 OR UpdateStk IS NULL)"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                UpdateStock_Document = True
                ' Only a successful change is logged, and the SQL text still held in cmdText is
                ' what gets recorded, so cmdText must not be reassigned before this call.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                UpdateStock_Document = False
            End If
        Catch ex As Exception
            UpdateStock_Document = False
            MessageBox.Show(ex.Message, "UpdateStock_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Cancels a document by setting DocStatus to 'C' and stamping CanceledDate and
    ''' Document_Modified, but only when its status is currently 'N'. For example, a document
    ''' already at 'C' matches no row, so the call returns False and writes no log entry.
    ''' </summary>
    Friend Function Cancel_Document(ByVal iDocno As String, ByVal iTransacType As String) As Boolean
        Try
            cmdText = "UPDATE Transac_Header " & _
                "SET DocStatus = 'C' ,CanceledDate = GETDATE() ,Document_Modified = GETDATE() " & _
                "WHERE DocNo = " & CSQ(iDocno) & _
                " AND TransacType = " & CSQ(iTransacType) & _
                " AND DocStatus = 'N'"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Cancel_Document = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Cancel_Document = False
            End If
        Catch ex As Exception
            Cancel_Document = False
            MessageBox.Show(ex.Message, "Cancel_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Lets the caller choose which current status may be cancelled. Passing 'N' behaves like the
    ''' two-argument form. Passing 'C' matches an already cancelled document and refreshes its
    ''' CanceledDate and Document_Modified.
    ''' </summary>
    Friend Function Cancel_Document(ByVal iDocno As String, ByVal iTransacType As String, ByVal xCurrentStatus As String) As Boolean
        Try
            cmdText = "UPDATE Transac_Header " & _
                "SET DocStatus = 'C' ,CanceledDate = GETDATE() ,Document_Modified = GETDATE() " & _
                "WHERE DocNo = " & CSQ(iDocno) & _
                " AND TransacType = " & CSQ(iTransacType) & _
                " AND DocStatus = " & CSQ(xCurrentStatus)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Cancel_Document = True
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Cancel_Document = False
            End If
        Catch ex As Exception
            Cancel_Document = False
            MessageBox.Show(ex.Message, "Cancel_Document", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites CustNo on the Transac_Header row whose DocNo matches, with TransacType fixed at
    ''' '3'. Returns the affected-row count, which is 0 when no type-3 document has that number.
    ''' Unlike the stock and cancel updates, this leaves Document_Modified unchanged and logs
    ''' nothing.
    ''' </summary>
    Public Function EditCustNoOfOrder(ByVal iInvNo As String, ByVal iNewCustNo As String) As Short
        Try
            cmdText = "UPDATE Transac_Header SET "
            cmdText += " CustNo = " & CSQ(iNewCustNo)
            cmdText += " WHERE DocNo = " & CSQ(iInvNo)
            cmdText += " AND TransacType = '3'"
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to Transac_Header!" + vbNewLine + ex.Message, "EditCustNoOfOrder", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        EditCustNoOfOrder = CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Reads CustNo of the type-3 Transac_Header document with the given DocNo, which is the value
    ''' EditCustNoOfOrder would replace.
    ''' </summary>
    Public Function GetOldCustNoOfOrder(ByVal iInvNo As String) As String
        ' The result is preset to an empty string, so when an exception is caught and shown in a
        ' dialog, the caller receives "".
        GetOldCustNoOfOrder = ""
        Try
            cmdText = "SELECT CustNo"
            cmdText += " FROM Transac_Header th"
            cmdText += " WHERE DocNo = " & CSQ(iInvNo)
            cmdText += " AND th.TransacType = '3'"
            GetOldCustNoOfOrder = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read RefundHeader data!" + vbNewLine + ex.Message, "GetOldCustNoOfOrder", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#End Region

End Class
