' Stores and reads the lines of a payment, one row per PaymentNo, InvNo and PaymentType. Each
' method builds SQL text into the inherited cmdText and then runs it with Execute_NonQuery or
' Fill_DataTable, so cmdText must be complete before that call. String fields pass through CSQ,
' while the Double amount is concatenated directly as text. Every method catches its own
' exception, shows it in a message box and returns normally instead of rethrowing.
Option Compare Text

Imports GalsaRia.LANRERO


Public Class PaymentDetail
   Inherits Database

#Region "Structure"

   ''' <summary>
   ''' One payment line. PaymentNo, InvNo and PaymentType together select the row that
   ''' EditPaymentDetail changes.
   ''' </summary>
   Public Structure PaymentDetailType
      Public PaymentNo As String
      Public InvNo As String
      Public PaymentType As String
      Public PaymentAmt As Double
      Public CheqNo As String
      Public CheqDate As String
      Public BankCode As String
   End Structure

#End Region

#Region "Public Sub & Function"

   Public Function AddPaymentDetail(ByVal record As PaymentDetailType) As Short
      Try
         cmdText = "INSERT INTO PaymentDetail(PaymentNo, InvNo, PaymentType, PaymentAmt, CheqNo, CheqDate, BankCode) VALUES(" _
                   & CSQ(record.PaymentNo) + ", " _
                   & CSQ(record.InvNo) + ", " _
                   & CSQ(record.PaymentType) + ", " _
                   & record.PaymentAmt & ", " _
                   & CSQ(record.CheqNo) + ", " _
                   & CSQ(record.CheqDate) + ", " _
                   & CSQ(record.BankCode) + ")"

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not add new record to PaymentDetail!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      ' recordAffect is not reset before the Try, so a failed statement returns whatever count the
      ' inherited field last held.
      Return recordAffect
   End Function

   Public Function EditPaymentDetail(ByVal record As PaymentDetailType) As Short
      Try
         ' Only the amount and cheque fields change. The three key fields go into the WHERE
         ' clause, so a record whose InvNo or PaymentType differs from the stored row matches
         ' nothing.
         cmdText = "UPDATE PaymentDetail SET " _
                 & "PaymentAmt = " & record.PaymentAmt _
                 & ", CheqNo = " & CSQ(record.CheqNo) _
                 & ", CheqDate = " & CSQ(record.CheqDate) _
                 & ", BankCode = " & CSQ(record.BankCode) _
                 & " WHERE PaymentNo = " & CSQ(record.PaymentNo) _
                 & " AND InvNo = " & CSQ(record.InvNo) _
                 & " AND PaymentType = " & CSQ(record.PaymentType)

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not edit record to PaymentDetail!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return recordAffect
   End Function

   Public Function DeletePaymentDetail(ByVal iPaymentNo As String) As Short
      Try
         ' Removes every line of the payment, whatever its InvNo or PaymentType.
         cmdText = "DELETE FROM PaymentDetail WHERE PaymentNo = " & CSQ(iPaymentNo)

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not delete record out of PaymentDetail!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return recordAffect
   End Function

   Public Function GetPaymentDetail(ByVal iPaymentNo As String) As DataTable

      Try
         ' Lines come back sorted by InvNo, then PaymentType. On failure the function returns
         ' Nothing, so callers must check before using the table.
         cmdText = "SELECT PaymentNo, InvNo, PaymentType, PaymentAmt, CheqNo, CheqDate " & _
                   " , BankCode" & _
                   " FROM PaymentDetail" & _
                   " WHERE PaymentNo = " & CSQ(iPaymentNo) & _
                   " ORDER BY InvNo, PaymentType"

         Dim tbl As New DataTable
         Fill_DataTable(tbl, "PaymentDetail")

         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentDetail data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing
      End Try

   End Function

#End Region

End Class
