' Maintains payment header rows, one per PaymentNo, each holding the date, the sales and customer
' codes and a total for each payment method, and serves the lists that reports and exports read.
' Every method builds SQL text into the inherited cmdText and then runs it with Execute_NonQuery,
' Fill_DataTable or Fill_DataSet, so the text must be complete before that call. The time-range
' queries join Customer and pick MySQL or other SQL syntax from DB_DRIVER. GetPaymentHeaderByDate
' and UpdateExportFlag work over the same kind of date range, and errors are shown in a message
' box rather than thrown.
Option Compare Text

Imports GalsaRia.LANRERO


Public Class PaymentHeader
   Inherits Database

#Region "Structure"

   ''' <summary>
   ''' Field order matches the column lists that AddPaymentHeader and EditPaymentHeader write. The
   ''' Double totals are concatenated into the SQL as text.
   ''' </summary>
   Public Structure PaymentHeaderType
      Public PaymentNo As String
      Public PaymentDate As String
      Public SalesNo As String
      Public CustNo As String
      Public TotalCash As Double
      Public TotalCheq As Double
      Public TotalDraff As Double
      Public TotalTransfer As Double
      Public TotalCoupon As Double
      Public TotalDiscNote As Double
      Public TotalOther As Double
      Public TotalDisc As Double
   End Structure

#End Region

#Region "Public Sub & Function"

   Public Function AddPaymentHeader(ByVal record As PaymentHeaderType) As Short
      Try
         cmdText = "INSERT INTO PaymentHeader(PaymentNo, PaymentDate, SalesNo, CustNo, TotalCash, " & _
                   "TotalCheq, TotalDraff, TotalTransfer, TotalCoupon, TotalDiscNote, TotalOther, " & _
                   "TotalDisc) VALUES(" & CSQ(record.PaymentNo) & ", " & CSQ(record.PaymentDate) & ", " & _
                   CSQ(record.SalesNo) & ", " & CSQ(record.CustNo) & ", " & record.TotalCash & ", " & _
                   record.TotalCheq & ", " & record.TotalDraff & ", " & record.TotalTransfer & ", " & _
                   record.TotalCoupon & ", " & record.TotalDiscNote & ", " & record.TotalOther & ", " & _
                   record.TotalDisc & ")"

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not add new record to PaymentHeader!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      ' CShort sits outside the Try, so a count beyond the Short range would raise an
      ' OverflowException to the caller. After a failed statement the value is whatever
      ' recordAffect last held.
      Return CShort(recordAffect)
   End Function

   Public Function EditPaymentHeader(ByVal record As PaymentHeaderType) As Short
      Try
         ' Rewrites every column except the key, so callers must fill the whole structure. Totals
         ' left unset are written as 0.
         cmdText = "UPDATE PaymentHeader SET PaymentDate = " & CSQ(record.PaymentDate) & _
                   ", SalesNo = " & CSQ(record.SalesNo) & ", CustNo = " & CSQ(record.CustNo) & _
                   ", TotalCash = " & record.TotalCash & ", TotalCheq = " & record.TotalCheq & _
                   ", TotalDraff = " & record.TotalDraff & ", TotalTransfer = " & record.TotalTransfer & _
                   ", TotalCoupon = " & record.TotalCoupon & ", TotalDiscNote = " & record.TotalDiscNote & _
                   ", TotalOther = " & record.TotalOther & ", TotalDisc = " & record.TotalDisc & _
                   " WHERE PaymentNo = " & CSQ(record.PaymentNo)

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not edit record to PaymentHeader!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return CShort(recordAffect)
   End Function

   Public Function DeletePaymentHeader(ByVal iPaymentNo As String) As Short
      Try
         ' Deletes only the header. PaymentDetail rows with the same PaymentNo stay until
         ' DeletePaymentDetail removes them.
         cmdText = "DELETE FROM PaymentHeader WHERE PaymentNo = " & CSQ(iPaymentNo)

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not delete record out of PaymentHeader!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return CShort(recordAffect)
   End Function

   Public Function GetPaymentHeader() As DataTable

      Try
         ' Returns all headers sorted by PaymentNo, or Nothing when the query fails.
         cmdText = "SELECT PaymentNo, PaymentDate, SalesNo, CustNo, TotalCash, " & _
                   "TotalCheq, TotalDraff, TotalTransfer, TotalCoupon, TotalDiscNote, TotalOther, " & _
                   "TotalDisc " & _
                   "FROM PaymentHeader " & _
                   "ORDER BY PaymentNo"

         Dim tbl As New DataTable
         Fill_DataTable(tbl, "PaymentHeader")

         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentHeader data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing
      End Try

   End Function

   Public Function GetPaymentHeader(ByVal iPaymentNo As String) As DataTable

      Try
         ' An unknown PaymentNo leaves the new table empty, while Nothing means the query itself
         ' failed.
         cmdText = "SELECT PaymentNo, PaymentDate, SalesNo, CustNo, TotalCash, TotalCheq, TotalDraff, TotalTransfer, TotalCoupon, TotalDiscNote, TotalOther, TotalDisc FROM PaymentHeader WHERE PaymentNo = " + CSQ(iPaymentNo)

         Dim tbl As New DataTable
         Fill_DataTable(tbl, "PaymentHeader")

         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentHeader data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing

      End Try

   End Function

   ''' <summary>
   ''' xByDocument picks the date column. True compares the stored PaymentDate text, and False
   ''' compares Document_Modified formatted as year/month/day. BETWEEN makes both ends inclusive,
   ''' and the values compare as strings, so iFromDate and iToDate must use the same year/month/day
   ''' form.
   ''' </summary>
   Public Function GetPaymentByTime(ByVal xByDocument As Boolean, ByVal iFromDate As String, ByVal iToDate As String) As DataTable
      Try
         cmdText = "SELECT ph.PaymentNo, ph.PaymentDate, ph.SalesNo, ph.CustNo, c.CustName" & _
                   ", ph.TotalCash, ph.TotalCheq, ph.TotalDraff, ph.TotalTransfer, ph.TotalCoupon" & _
                   ", ph.TotalDiscNote, ph.TotalOther, ph.TotalDisc"
         ' Option Compare Text makes this Select Case ignore letter case in DB_DRIVER. Any other
         ' driver gets SQL Server style CONVERT syntax.
         Select Case DB_DRIVER
            Case "MySQL ODBC"
               ' Parses the stored year/month/day text and reformats it as day/month/year, so
               ' PaymentDateDisplay is for showing while PaymentDate stays sortable.
               cmdText &= " , date_format(STR_TO_DATE(PaymentDate,'%Y/%m/%d'),'%d/%m/%Y') AS PaymentDateDisplay"
            Case Else
               ' Style 103 gives dd/mm/yyyy, the same display form as the MySQL branch.
               cmdText &= ", CONVERT(VARCHAR(10), CAST(PaymentDate AS DATETIME), 103) AS PaymentDateDisplay"
         End Select
         cmdText &= ", ph.Latitude,ph.Longitude"
         cmdText &= " FROM PaymentHeader ph INNER JOIN Customer c ON (ph.CustNo = c.CustNo)"

         If xByDocument Then
            cmdText &= " WHERE ph.PaymentDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
         Else
            Select Case DB_DRIVER
               Case "MySQL ODBC"
                  cmdText &= " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
               Case Else
                  ' Style 111 gives yyyy/mm/dd, matching the MySQL date_format pattern, so both
                  ' drivers compare the modified time in the form the parameters use.
                  cmdText &= " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            End Select
         End If

         ' These calls append further conditions to cmdText. They must stay after the date filter
         ' and before ORDER BY, which has to come last.
         Filter_Security_Branch(cmdText, False, "ph.")
         Filter_Security_Sales(cmdText, False)
         cmdText &= " ORDER BY ph.SalesNo, ph.PaymentNo"

         Dim tbl As New DataTable
         Fill_DataTable(tbl, "PaymentHeader")
         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentHeader data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Uses the same columns and date choice as GetPaymentByTime, limited to one SalesNo. No branch
   ''' or sales security filter is appended here, and rows are ordered by PaymentNo only.
   ''' </summary>
   Public Function GetPaymentBySalesByTime(ByVal xByDocument As Boolean, ByVal iSalesNo As String, ByVal iFromDate As String, ByVal iToDate As String) As DataTable
      Try
         cmdText = "SELECT ph.PaymentNo, ph.PaymentDate, ph.SalesNo, ph.CustNo, c.CustName" & _
                   ", ph.TotalCash, ph.TotalCheq, ph.TotalDraff, ph.TotalTransfer, ph.TotalCoupon" & _
                   ", ph.TotalDiscNote, ph.TotalOther, ph.TotalDisc"
         Select Case DB_DRIVER
            Case "MySQL ODBC"
               cmdText &= " , date_format(STR_TO_DATE(PaymentDate,'%Y/%m/%d'),'%d/%m/%Y') AS PaymentDateDisplay"
            Case Else
               cmdText &= ", CONVERT(VARCHAR(10), CAST(PaymentDate AS DATETIME), 103) AS PaymentDateDisplay"
         End Select
         cmdText &= ", ph.Latitude,ph.Longitude"
         cmdText &= " FROM PaymentHeader ph INNER JOIN Customer c ON (ph.CustNo = c.CustNo)" & " WHERE SalesNo = " & CSQ(iSalesNo)
         If xByDocument Then
            cmdText &= " AND ph.PaymentDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
         Else
            Select Case DB_DRIVER
               Case "MySQL ODBC"
                  cmdText &= " AND date_format(Document_Modified,'%Y/%m/%d') Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
               Case Else
                  cmdText &= " AND CONVERT(VARCHAR(10), document_modified, 111) Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
            End Select
         End If
         cmdText &= " ORDER BY ph.PaymentNo"

         Dim tbl As New DataTable
         Fill_DataTable(tbl, "PaymentHeader")
         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentHeader data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Lists headers with one PaymentStatus in an inclusive PaymentDate range, returned as a
   ''' DataSet. With iModifiedOnly, only rows whose Export is 0 or NULL are kept, that is, rows not
   ''' yet given a non-zero mark by UpdateExportFlag.
   ''' </summary>
   Public Function GetPaymentHeaderByDate(ByVal iFromDate As String, ByVal iToDate As String, ByVal iDocStatus As String, ByVal iModifiedOnly As Boolean) As DataSet
      Try
         cmdText = "SELECT PaymentNo, PaymentDate, SalesNo, CustNo, TotalCash, TotalCheq, TotalDraff, TotalTransfer, TotalCoupon, TotalDiscNote, TotalOther, TotalDisc, PaymentStatus"
         cmdText &= " FROM PaymentHeader"
         cmdText &= " WHERE PaymentDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)
         cmdText &= " AND PaymentStatus = " & CSQ(iDocStatus)
         If iModifiedOnly Then
            cmdText &= " AND (Export = 0 Or Export IS NULL)"
         End If
         cmdText &= " ORDER BY PaymentNo"

         Dim tbl As New DataSet
         Fill_DataSet(tbl, "PaymentHeader")
         Return tbl

      Catch ex As Exception
         MessageBox.Show("Could not read PaymentHeader data!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return Nothing
      End Try
   End Function

   Public Function UpdateExportFlag(ByVal iFromDate As String, ByVal iToDate As String, ByVal iExport As Short) As Short
      Try
         ' Marks every header in the date range, whatever its PaymentStatus, so it can touch more
         ' rows than GetPaymentHeaderByDate read. Passing 0 clears the mark and brings the rows
         ' back under iModifiedOnly.
         cmdText = "UPDATE PaymentHeader SET Export = " & CStr(iExport)
         ' Assigns last_modified its own value so the column is named explicitly. On MySQL this
         ' stops an auto-updating timestamp column from taking the current time.
         cmdText &= ", last_modified = last_modified"
         cmdText &= " WHERE PaymentDate Between " & CSQ(iFromDate) & " And " & CSQ(iToDate)

         recordAffect = Execute_NonQuery()

      Catch ex As Exception
         MessageBox.Show("Could not update Export Flag!" & vbCrLf & ex.Message, _
                         "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
      Return recordAffect
   End Function

   ''' <summary>
   ''' Adds a branch restriction to the caller's SQL, changing icmdtext in place through ByRef and
   ''' also returning it. WHERE_Condition True starts a new WHERE clause, and False joins an
   ''' existing one with AND.
   ''' </summary>
   Friend Function Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
      Try
         ' Group names are trimmed and lower-cased, so " Admin " matches. These groups get no
         ' restriction at all.
         Select Case Login_Account.GroupID.ToLower.Trim
            Case "rbsadmin", "admin", "administrator", "administrators"
            Case Else

               ' A blank UserID or EmpCode also leaves the text unchanged, so the filter applies
               ' only to an account linked to an employee.
               If Login_Account.UserID.Trim <> "" AndAlso Login_Account.EmpCode.Trim <> "" Then
                  If WHERE_Condition Then
                     icmdtext &= " WHERE"
                  Else
                     icmdtext &= " AND"
                  End If
                  ' Allowed branches are those listed for the employee in EmpOfBranch. BranchCode
                  ' is unqualified, so it must be unambiguous in the caller's query.
                  icmdtext &= " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & _
                              CSQ(Login_Account.EmpCode) & ")"
               End If
         End Select
      Catch ex As Exception
         MessageBox.Show(ex.Message, "Filter_Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return icmdtext
   End Function

   ''' <summary>
   ''' Works the same way as Filter_Security_Branch1, but restricts SalesNo instead of BranchCode.
   ''' </summary>
   Friend Function Filter_Security_Sales1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
      Try
         Select Case Login_Account.GroupID.ToLower.Trim
            Case "rbsadmin", "admin", "administrator", "administrators"
            Case Else

               If Login_Account.UserID.Trim <> "" AndAlso Login_Account.EmpCode.Trim <> "" Then
                  If WHERE_Condition Then
                     icmdtext &= " WHERE"
                  Else
                     icmdtext &= " AND"
                  End If
                  ' Keeps rows whose SalesNo is the logged-in employee or one whose ManagerNo is
                  ' that employee. For employee E with reports R1 and R2, SalesNo must be E, R1 or
                  ' R2, and reports of R1 are excluded.
                  icmdtext &= " SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & _
                              CSQ(Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & ")"
               End If
         End Select
      Catch ex As Exception
         MessageBox.Show(ex.Message, "Filter_Security", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try

      Return icmdtext
   End Function

#End Region

End Class
