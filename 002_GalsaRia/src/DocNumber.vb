Option Compare Text
Imports System.Data
''' <summary>
''' Every query first assigns cmdText, and then Execute_NonQuery, Fill_DataSet or
''' Execute_Scalar_Integer runs whatever cmdText then holds. Counters and their formats sit as
''' columns of the first RunningNumber row.
''' </summary>
Public Class DocNumber
    Inherits Database

    ''' <summary>
    ''' Set only by UpdateDocNo_Import and Exist_DocNumber_NotSet, which report failures here
    ''' instead of in a message box. Success does not clear it, so it can hold an older message.
    ''' </summary>
    Private _ERR As String
    Friend ReadOnly Property ERR() As String
        Get
            Return _ERR
        End Get
    End Property

    ''' <summary>
    ''' The UPDATE has no WHERE, so every row of RunningNumber receives the value, while the read
    ''' methods look only at row 0. A DocType not listed, such as SalesType, leaves the statement
    ''' with no column after SET.
    ''' </summary>
    Public Function UpdateDocNo(ByVal iDocNo As String, ByVal DocType As TransactionType) As Short
        Try
            cmdText = " UPDATE RunningNumber SET"
            Select Case DocType
                Case TransactionType.ToVanType
                    cmdText = cmdText & " ToVanNo = " & CSQ(iDocNo)
                Case TransactionType.ReturnType
                    cmdText = cmdText & " ReturnNo = " & CSQ(iDocNo)
                Case TransactionType.TransferType
                    cmdText = cmdText & " TrnNo = " & CSQ(iDocNo)
                ' CreditNoteType and CreateCN both write CnNo, so they share one counter.
                Case TransactionType.CreditNoteType
                    cmdText = cmdText & " CnNo = " & CSQ(iDocNo)
                Case TransactionType.AdjustStockType
                    cmdText = cmdText & " AdjustNo = " & CSQ(iDocNo)
                Case TransactionType.AdjustByTake
                    cmdText = cmdText & " AdjTakeNo = " & CSQ(iDocNo)
                Case TransactionType.Received_Supplier
                    cmdText = cmdText & " ReceivedSuppNo = " & CSQ(iDocNo)
                Case TransactionType.Return_Supplier
                    cmdText = cmdText & " ReturnSuppNo = " & CSQ(iDocNo)
                Case TransactionType.CreateFromOrderBooking
                    cmdText = cmdText & " InvoiceNo = " & CSQ(iDocNo)
                Case TransactionType.CreateCN
                    cmdText = cmdText & " CnNo = " & CSQ(iDocNo)
                Case TransactionType.CreatePO
                    cmdText = cmdText & " PONo = " & CSQ(iDocNo)
            End Select
            ' The return value is this field. If an exception occurs before this assignment, the
            ' value left over from an earlier call on this object is returned.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' Every listed type except CreatePO is logged. The 1 sits in the third numeric
                ' argument here, whereas the insert in DocumentType puts it in the second.
                Select Case DocType
                    Case TransactionType.ToVanType
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.ReturnType
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.TransferType
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.CreditNoteType
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.AdjustStockType
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.AdjustByTake
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.Received_Supplier
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.Return_Supplier
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.CreateFromOrderBooking
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                    Case TransactionType.CreateCN
                        Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                End Select
            End If
        Catch x As Exception
            MessageBox.Show("Could not edit record to RunningNumber!" & Chr(13) & Chr(10) & x.Message, _
                            "UpdateDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Writes the same columns as UpdateDocNo but only for the first eight types, and never logs.
    ''' Errors go to _ERR silently.
    ''' </summary>
    Friend Function UpdateDocNo_Import(ByVal iDocNo As String, ByVal DocType As TransactionType) As Short
        Try
            cmdText = " UPDATE RunningNumber SET"
            Select Case DocType
                Case TransactionType.ToVanType
                    cmdText = cmdText & " ToVanNo = " & CSQ(iDocNo)
                Case TransactionType.ReturnType
                    cmdText = cmdText & " ReturnNo = " & CSQ(iDocNo)
                Case TransactionType.TransferType
                    cmdText = cmdText & " TrnNo = " & CSQ(iDocNo)
                Case TransactionType.CreditNoteType
                    cmdText = cmdText & " CnNo = " & CSQ(iDocNo)
                Case TransactionType.AdjustStockType
                    cmdText = cmdText & " AdjustNo = " & CSQ(iDocNo)
                Case TransactionType.AdjustByTake
                    cmdText = cmdText & " AdjTakeNo = " & CSQ(iDocNo)
                Case TransactionType.Received_Supplier
                    cmdText = cmdText & " ReceivedSuppNo = " & CSQ(iDocNo)
                Case TransactionType.Return_Supplier
                    cmdText = cmdText & " ReturnSuppNo = " & CSQ(iDocNo)
            End Select
            recordAffect = Execute_NonQuery()

        Catch x As Exception
            _ERR = x.Message
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Builds the next number from the stored one. The prefix is everything before the first "0" of
    ''' the format, and the digits after it are shifted by number and padded to 10 - (pos - 1)
    ''' digits. Example: format "TV0000000" gives pos 3, and the stored "TV00000041" with Increase
    ''' and number 1 becomes "TV" &amp; Format(42, "00000000") = "TV00000042". Nothing is written
    ''' back; the caller persists the result with UpdateDocNo.
    ''' </summary>
    Public Function GenDocNo(ByVal DocType As TransactionType, ByVal Increase As Boolean, ByVal number As Short) As String
        Dim myDs As New DataSet
        Dim myDr As DataRow
        Dim DocNo As String = ""
        Dim myFormat As String
        Dim myLRDS As String
        Dim myRight As String
        Dim originDocNo As String
        Dim pos As Integer = 0

        cmdText = "SELECT * FROM RunningNumber"
        Try
            ' Reads Tables(0) rather than the "DocNumber" name, and only the first row counts.
            Call Fill_DataSet(myDs, "DocNumber")
            If myDs.Tables(0).Rows.Count > 0 Then
                myDr = myDs.Tables(0).Rows(0)
                Select Case DocType
                    Case TransactionType.ToVanType
                        myFormat = CStr(myDr("ToVanFormat"))
                        ' If the format holds no "0", pos is 0 and the Left call with length -1
                        ' throws. The catch then shows the message and "" is returned. An unlisted
                        ' DocType ends the same way, because pos stays 0.
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("ToVanNo"))

                    Case TransactionType.ReturnType
                        myFormat = CStr(myDr("ReturnFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("ReturnNo"))

                    Case TransactionType.TransferType
                        myFormat = CStr(myDr("TrnFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("TrnNo"))

                    Case TransactionType.CreditNoteType
                        myFormat = CStr(myDr("CNFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("CNNo"))

                    Case TransactionType.AdjustStockType
                        myFormat = CStr(myDr("AdjustFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("AdjustNo"))

                    Case TransactionType.AdjustByTake
                        myFormat = CStr(myDr("AdjTakeFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("AdjTakeNo"))

                    Case TransactionType.Received_Supplier
                        myFormat = CStr(myDr("ReceivedSuppFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("ReceivedSuppNo"))

                    Case TransactionType.Return_Supplier
                        myFormat = CStr(myDr("ReturnSuppFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("ReturnSuppNo"))
                    Case TransactionType.CreateFromOrderBooking
                        myFormat = CStr(myDr("InvoiceFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("InvoiceNo"))
                    Case TransactionType.CreateCN
                        myFormat = CStr(myDr("CnFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("CnNo"))
                    Case TransactionType.CreatePO
                        myFormat = CStr(myDr("POFormat"))
                        pos = InStr(myFormat, "0", CompareMethod.Text)
                        originDocNo = CStr(myDr("PONo"))

                End Select
                ' The same pos taken from the format splits the stored number, so the stored
                ' number must keep the format's prefix length.
                myLRDS = Left(originDocNo, pos - 1)
                myRight = Mid(originDocNo, pos)
                If myRight.Length > 0 Then
                    If Increase = True Then
                        ' CDbl throws on non-numeric digits, and CStr throws on a DBNull column.
                        ' Both cases end in the catch with an empty result.
                        DocNo = myLRDS & Format((CDbl(myRight) + number), StrDup(10 - (pos - 1), "0"))
                    Else
                        DocNo = myLRDS & Format((CDbl(myRight) - number), StrDup(10 - (pos - 1), "0"))
                    End If
                Else
                    ' Used when nothing follows the prefix, for example an empty stored number.
                    ' Format "TV0000000" and number 1 give "TV" & "0000000" & "1" = "TV00000001".
                    ' Increase is ignored on this path.
                    DocNo = Left(myFormat, pos - 1) & StrDup(10 - pos, "0") & CStr(number)
                End If
            End If
        Catch x As Exception
            MessageBox.Show(x.Message, "GenDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return DocNo
    End Function

    ''' <summary>
    ''' Returns the raw stored counter. The result is "" when the table is empty, the type is
    ''' unlisted or the read throws.
    ''' </summary>
    Public Function GetLastDocNo(ByVal DocType As TransactionType) As String
        Dim myDs As New DataSet
        Dim myDr As DataRow
        Dim DocNo As String
        DocNo = ""
        cmdText = "SELECT * FROM RunningNumber"
        Try
            Call Fill_DataSet(myDs, "DocNumber")
            If myDs.Tables(0).Rows.Count > 0 Then
                myDr = myDs.Tables(0).Rows(0)
                Select Case DocType
                    Case TransactionType.ToVanType
                        DocNo = CStr(myDr("ToVanNo"))
                    Case TransactionType.ReturnType
                        DocNo = CStr(myDr("ReturnNo"))
                    Case TransactionType.TransferType
                        DocNo = CStr(myDr("TrnNo"))
                    Case TransactionType.CreditNoteType
                        DocNo = CStr(myDr("CNNo"))
                    Case TransactionType.AdjustStockType
                        DocNo = CStr(myDr("AdjustNo"))
                    Case TransactionType.AdjustByTake
                        DocNo = CStr(myDr("AdjTakeNo"))
                    Case TransactionType.Received_Supplier
                        DocNo = CStr(myDr("ReceivedSuppNo"))
                    Case TransactionType.Return_Supplier
                        DocNo = CStr(myDr("ReturnSuppNo"))
                    Case TransactionType.CreateFromOrderBooking
                        DocNo = CStr(myDr("InvoiceNo"))
                    Case TransactionType.CreateCN
                        DocNo = CStr(myDr("CnNo"))
                    Case TransactionType.CreatePO
                        DocNo = CStr(myDr("PONo"))
                End Select
            End If
        Catch x As Exception
            MessageBox.Show(x.Message, "GetLastDocNo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return DocNo
    End Function
    ''' <summary>
    ''' True means at least one of the seven tested counters is an empty string. InvoiceNo, CnNo and
    ''' PONo are not tested, and NULL columns never match = ''. Errors also return True, with the
    ''' message in _ERR.
    ''' </summary>
    Friend Function Exist_DocNumber_NotSet() As Boolean
        Try
            cmdText = " SELECT COUNT(*) FROM RunningNumber" _
                    & " WHERE ToVanNo = ''" _
                    & " OR ReturnNo = ''" _
                    & " OR AdjustNo = ''" _
                    & " OR TrnNo = ''" _
                    & " OR AdjTakeNo = ''" _
                    & " OR ReceivedSuppNo = ''" _
                    & " OR ReturnSuppNo = ''"

            recordAffect = Execute_Scalar_Integer()
            If recordAffect = 0 Then
                Return False
            Else
                Return True
            End If
        Catch x As Exception
            _ERR = x.Message
            Return True
        End Try

    End Function

    ''' <summary>
    ''' The values have gaps. SalesType matches no case in any method here, so it falls through
    ''' every Select.
    ''' </summary>
    Public Enum TransactionType
        ToVanType = 1
        ReturnType = 2
        SalesType = 3
        CreditNoteType = 4
        AdjustStockType = 5
        TransferType = 7
        AdjustByTake = 8
        Received_Supplier = 11
        Return_Supplier = 21
        CreateFromOrderBooking = 22
        CreateCN = 33
        CreatePO = 34
    End Enum
End Class
