' Reads and updates customer data for lookups, list views and printable addresses. Each method
' writes its SQL into the inherited cmdText and then runs it through an inherited Fill_DataTable,
' Fill_DataSet or Execute_* call, so the text must be complete before that call, and the next
' query overwrites it. Caller values are passed through CSQ as they are joined into the text. The
' two address builders first call IsAddressBangkok, then read two SystemConf flags through
' GetSettingPrintAddress, and only then build their own query, because each of those helpers
' replaces cmdText. Option Compare Text makes every = string test in this file, such as those on
' DB_DRIVER, the flags and the " #1ALL" sentinel, ignore case.
Option Compare Text

Imports System.Data.SqlClient

Partial Public Class Customer
    Inherits Database

#Region " Properties "

#End Region


#Region " Methods "

    ''' <summary>
    ''' Returns customers of one group in CustNo order, with PriceListNo taken from their 'PRL'
    ''' promotion row and set to an empty string when there is none. The scalar subquery needs at
    ''' most one 'PRL' row per customer. On any error a message box is shown and the table is still
    ''' returned, possibly empty.
    ''' </summary>
    Public Function GetCustomerLookup(ByVal iGroupCode As String) As DataTable
        Dim myTable As New DataTable("Customer")
        Try
            cmdText = " SELECT C.CustNo, C.CustName"
            cmdText += " ,ISNULL((SELECT CP2.DiscSeq FROM CustomerPromotion CP2 WHERE CP2.DiscPromByItem1 = 'PRL' AND CP2.CustNo = C.CustNo),'') AS PriceListNo"
            cmdText += " FROM Customer C"
            cmdText += " WHERE C.GroupCode = " & CSQ(iGroupCode)
            cmdText += " ORDER BY C.CustNo"

            ' Fill_DataTable reads the cmdText built above, so nothing may change cmdText between
            ' building it and this call.
            Me.Fill_DataTable(myTable, "Customer")

            Return myTable

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & ControlChars.NewLine & ex.Message, "GetCustomerLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return myTable

    End Function

    ''' <summary>
    ''' Same columns as the single-group overload, but the group filter is an inclusive range. The
    ''' codes are compared as strings, so 'A1' to 'A3' also takes in 'A10'.
    ''' </summary>
    Public Function GetCustomerLookup(ByVal iGroupCode As String, ByVal iGroupCode2 As String) As DataTable
        Dim myTable As New DataTable("Customer")
        Try
            cmdText = " SELECT C.CustNo, C.CustName"
            cmdText += " ,ISNULL((SELECT CP2.DiscSeq FROM CustomerPromotion CP2 WHERE CP2.DiscPromByItem1 = 'PRL' AND CP2.CustNo = C.CustNo),'') AS PriceListNo"
            cmdText += " FROM Customer C"
            cmdText += " WHERE GroupCode Between " & CSQ(iGroupCode) & " AND " & CSQ(iGroupCode2)
            cmdText += " ORDER BY C.CustNo"

            Me.Fill_DataTable(myTable, "Customer")

            Return myTable
        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & ControlChars.NewLine & ex.Message, "GetCustomerLookup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return myTable

    End Function

    ''' <summary>
    ''' Lists each customer with at least one CustomerPurchase row for the period. IN returns a
    ''' customer once even when it has several purchase rows.
    ''' </summary>
    Public Function GetCustomerLookup_HaveAccPur(ByVal iPeriodID As String) As DataTable
        Dim myTable As New DataTable("Customer")
        Try
            cmdText = "SELECT CustNo, CustName FROM Customer WHERE CustNo in (SELECT CustNo FROM CustomerPurchase WHERE PeriodID = " & CSQ(iPeriodID) & ") ORDER BY CustNo"

            Me.Fill_DataTable(myTable, "Customer")

            Return myTable
        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & ControlChars.NewLine & ex.Message, "GetCustomerLookup_HaveAccPur", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return myTable

    End Function

    ''' <summary>
    ''' Sets DiscSeq on every CustomerPromotion row of the customer, whatever its DiscPromByItem1,
    ''' and returns the row count that Execute_NonQuery reports.
    ''' </summary>
    Public Function UpdateDiscSeq(ByVal iCustNo As String, ByVal iDiscSeq As String) As Int16
        Try
            cmdText = " UPDATE CustomerPromotion SET"
            cmdText += " DiscSeq = " & CSQ(iDiscSeq.Trim)
            ' RTRIM on the column together with Trim on the argument lets a stored 'C001  ' match
            ' an input of ' C001'.
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to customer!" & ControlChars.NewLine & ex.Message, "UpdateDiscSeq", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' True when a customer with this exact CustNo has OneTime = 1. The argument is not trimmed
    ''' here, unlike most lookups in this file. A read error also returns False, after a message
    ''' box, so the caller cannot tell an error from a regular customer.
    ''' </summary>
    Public Function Exist_OneTime(ByVal iCustNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer"
            cmdText += " WHERE CustNo = " & CSQ(iCustNo)
            cmdText += " AND OneTime = 1"
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & ControlChars.NewLine & ex.Message, "Exist_OneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts customers whose ProvCode is '10' or whose province description contains either of two
    ''' Thai text fragments. Any error is swallowed and treated as False, which sends the address
    ''' builders down the non-Bangkok prefix branch.
    ''' </summary>
    Private Function IsAddressBangkok(ByVal iCustNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(C.CustNo)"
            cmdText += " FROM Customer C"
            cmdText += " INNER JOIN Province P ON C.ProvCode = P.ProvCode"
            cmdText += " WHERE RTRIM(C.CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND (P.ProvCode ='10' OR P.ProvDesc LIKE '%กรุงเทพ%' OR P.ProvDesc LIKE '%กทม%')"

            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Value1 of the SystemConf row with this PropertyName. On an exception it shows the
    ''' message and returns an empty string. Callers test only for "1", so any other value,
    ''' including the empty string, counts as off.
    ''' </summary>
    Private Function GetSettingPrintAddress(ByVal byPntName As String) As String
        Dim rtnAddress As String = ""
        Try
            cmdText = "SELECT  Value1   FROM SystemConf  WHERE PropertyName = " & CSQ(byPntName)
            rtnAddress = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Read " & byPntName)
        End Try

        Return rtnAddress
    End Function


    ''' <summary>
    ''' Builds a branch list with a placeholder row (BranchNo '-2') for a drop-down. The placeholder
    ''' select has no WHERE, so it yields one copy per CustomerAddress row, and UNION cuts those
    ''' copies down to one. If CustomerAddress has no rows at all, the placeholder does not appear.
    ''' UNION also merges duplicate branches and sets no order.
    ''' </summary>
    Public Function GetCustomerBranch_All(ByVal iCustNo As String) As DataTable
        Dim dt As New DataTable

        Try
            cmdText = "  select '-2' as BranchNo,'== Select==' as BranchName from CustomerAddress"
            cmdText += " union "
            cmdText += " select BranchNo, BranchName from CustomerAddress Where CustNo =" & CSQ(iCustNo)
            Fill_DataTable(dt, "CustomerAddress")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get CustomerBranch got error")
        End Try

        Return dt
    End Function
    ''' <summary>
    ''' Returns the coordinates through the two ByRef arguments, taken from the first matching
    ''' address row. Both arguments are set to empty strings when no row matches or the read fails,
    ''' so the caller always gets a defined value.
    ''' </summary>
    Public Sub GetCoordinate(ByVal iCustNo As String, ByVal iShippingNo As String, ByRef ilat As String, ByRef iLong As String)
        Dim dtt As New DataTable

        Try
            ' The column name 'longtitude' is spelled as in the database. Changing it here alone
            ' would break both the query and the Item lookup below.
            cmdText = "select latitude,longtitude from customeraddress "
            cmdText += " where custno =" & CSQ(iCustNo)
            cmdText += " and branchno =" & CSQ(iShippingNo)
            Fill_DataTable(dtt, "CustomerAddress")

            If dtt.Rows.Count > 0 Then
                ilat = CV.[String](dtt.Rows(0).Item("latitude"))
                iLong = CV.[String](dtt.Rows(0).Item("longtitude"))
            Else
                ilat = ""
                iLong = ""
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetCoordinate")
            ilat = ""
            iLong = ""
        End Try
    End Sub
    ''' <summary>
    ''' The prefix-style address for the MySQL ODBC driver, where + adds numbers: the same parts
    ''' joined with CONCAT, which is NULL when a part is NULL, as + is. iMatch ties the subqueries'
    ''' row C1 to the address row C.
    ''' </summary>
    Private Function PrefixAddress_MySQL(ByVal iTable As String, ByVal iBangkok As Boolean, ByVal iMatch As String) As String
        ' For Bangkok the third prefix is a bare space, so the province name follows with no
        ' abbreviation. Other provinces use the three short forms.
        Dim prefix() As String = If(iBangkok, {" แขวง", " เขต", " "}, {" ต.", " อ.", " จ."})
        ' Each prefix begins with a space, so CONCAT adds no separator between Addr2 and the
        ' tumbol part. The text ends at 'from <table> C ' so that the caller can append its WHERE
        ' clause. For example, iTable "Customer" with iMatch "C1.CustNO=C.CustNO" ties each
        ' subquery to the outer customer.
        Return "select CONCAT(Addr1, ' ', Addr2, (select CONCAT('" & prefix(0) & "', tumbol) from " & iTable & " C1 WHERE " & iMatch & " AND C1.tumbol <> '')" & _
            ", (select CONCAT('" & prefix(1) & "', A.amphurDesc) from " & iTable & " C1 LEFT OUTER JOIN Amphur A ON C1.AmphurCode = A.AmphurCode WHERE " & iMatch & " AND C1.AmphurCode <> '')" & _
            ", (select CONCAT('" & prefix(2) & "', P.ProvDesc) from " & iTable & " C1 LEFT OUTER JOIN Province P ON C1.ProvCode = P.ProvCode WHERE " & iMatch & " AND C1.ProvCode <> '')" & _
            ", ' ', C.PostCode) AS Address1 from " & iTable & " C "
    End Function

    ''' <summary>
    ''' Returns one printable shipping address for a customer's branch, or an empty string on any
    ''' error, with no message. The Bangkok choice comes from the customer's ProvCode in Customer,
    ''' not from the CustomerAddress row.
    ''' </summary>
    Public Function GetCustomerAddress_by_Customer_Shipping(ByVal iCustNo As String, ByVal iShippingNo As String) As String
        Dim rtnAddress As String = ""
        ' Called before the flags are read and before the query is built, because it uses cmdText
        ' itself.
        Dim xIsBangkok As Boolean = Me.IsAddressBangkok(iCustNo)

        Try
            ' Three shapes, chosen by flags. Both flags "1" gives the prefixed form. Only
            ' Use_Print_Amphur_Province "1" gives Addr1 Addr2 AmphurDesc ProvDesc PostCode joined
            ' by spaces. Otherwise only Addr1 and Addr2.
            If GetSettingPrintAddress("Use_Print_Amphur_Province") = "1" Then
                If GetSettingPrintAddress("Use_PrintPrefixAddress") = "1" Then
                    If DB_DRIVER = "MySQL ODBC" Then
                        cmdText = PrefixAddress_MySQL("CustomerAddress", xIsBangkok, "C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo")
                    ElseIf xIsBangkok Then
                        ' Correlated subqueries add each part only when its code or tumbol is
                        ' non-empty, each with its own prefix. The C1/C match on CustNO and
                        ' BranchNo keeps every part on the same address row as the outer C.
                        cmdText = "select (Addr1 + ' ' + Addr2 + (select ' แขวง' + tumbol from CustomerAddress C1 WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo AND C1.tumbol <> '')" & _
                        " + (select ' เขต' + A.amphurDesc from CustomerAddress C1 LEFT OUTER JOIN Amphur A " & _
                        "ON C1.AmphurCode = A.AmphurCode WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo AND C1.AmphurCode <> '')" & _
                        " + (select ' ' + P.ProvDesc from CustomerAddress C1 LEFT OUTER JOIN Province P ON " & _
                        "C1.ProvCode = P.ProvCode WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo AND  C1.ProvCode <> '') + ' ' + " & _
                        "C.PostCode) AS Address1 from CustomerAddress C "
                    Else
                        cmdText = "select (Addr1 + ' ' + Addr2 + (select ' ต.' + tumbol from CustomerAddress C1" & _
                        " WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo AND C1.tumbol <> '') + (select ' อ.' + A.amphurDesc from CustomerAddress C1" & _
                        " LEFT OUTER JOIN Amphur A ON C1.AmphurCode = A.AmphurCode WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo " & _
                        "AND C1.AmphurCode <> '') + (select ' จ.' + P.ProvDesc from CustomerAddress C1 LEFT OUTER JOIN " & _
                        "Province P ON C1.ProvCode = P.ProvCode WHERE C1.CustNO=C.CustNO AND C1.BranchNo=C.BranchNo AND  C1.ProvCode <> '')" & _
                        " + ' ' + C.PostCode) AS Address1 from CustomerAddress C "
                    End If

                Else
                    If DB_DRIVER = "MySQL ODBC" Then
                        ' Amphur and Province are joined directly on the address row's own codes,
                        ' unlike GetAddress, which reaches Province through Amphur.
                        cmdText = " SELECT CONCAT(C.Addr1,' ',C.Addr2,' ',A.AmphurDesc,' ',P.ProvDesc,' ',C.Postcode) "
                    Else
                        cmdText = " SELECT (C.Addr1+' '+C.Addr2+' '+A.AmphurDesc+' '+P.ProvDesc+' '+C.Postcode) "
                    End If
                    cmdText += " FROM CustomerAddress C "
                    cmdText += " LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode "
                    cmdText += " LEFT OUTER JOIN Province P ON C.ProvCode = P.ProvCode "
                End If
            ElseIf DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CONCAT(C.Addr1,' ',C.Addr2) FROM CustomerAddress C "
            Else
                cmdText = " SELECT (C.Addr1+' '+C.Addr2) FROM CustomerAddress C "
            End If

            ' Every branch above leaves cmdText ending at a FROM clause with alias C, so this one
            ' WHERE serves all shapes.
            cmdText += " WHERE RTRIM(C.CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND C.BranchNo = " & CSQ(iShippingNo.Trim)

            rtnAddress = Execute_Scalar_String()
        Catch ex As Exception
            rtnAddress = ""
        End Try

        Return rtnAddress
    End Function

    ''' <summary>
    ''' Same three shapes and driver choice as the shipping version, but built from the Customer row
    ''' itself. It is filtered only by CustNo, and Execute_Scalar_String gives back a single value.
    ''' </summary>
    Public Function GetCustomerAddress_by_Customer(ByVal iCustNo As String) As String
        Dim rtnAddress As String = ""
        ' Runs before the flag reads, for the same cmdText reason as in the shipping version.
        Dim xIsBangkok As Boolean = Me.IsAddressBangkok(iCustNo)

        Try
            If GetSettingPrintAddress("Use_Print_Amphur_Province") = "1" Then
                If GetSettingPrintAddress("Use_PrintPrefixAddress") = "1" Then
                    If DB_DRIVER = "MySQL ODBC" Then
                        cmdText = PrefixAddress_MySQL("Customer", xIsBangkok, "C1.CustNO=C.CustNO")
                    ElseIf xIsBangkok Then
                        cmdText = "select (Addr1 + ' ' + Addr2 + (select ' แขวง' + tumbol from Customer C1 WHERE C1.CustNO=C.CustNO AND C1.tumbol <> '')" & _
                        " + (select ' เขต' + A.amphurDesc from Customer C1 LEFT OUTER JOIN Amphur A " & _
                        "ON C1.AmphurCode = A.AmphurCode WHERE C1.CustNO=C.CustNO AND C1.AmphurCode <> '')" & _
                        " + (select ' ' + P.ProvDesc from Customer C1 LEFT OUTER JOIN Province P ON " & _
                        "C1.ProvCode = P.ProvCode WHERE C1.CustNO=C.CustNO AND  C1.ProvCode <> '') + ' ' + " & _
                        "C.PostCode) AS Address1 from Customer C "
                    Else
                        cmdText = "select (Addr1 + ' ' + Addr2 + (select ' ต.' + tumbol from Customer C1" & _
                        " WHERE C1.CustNO=C.CustNO AND C1.tumbol <> '') + (select ' อ.' + A.amphurDesc from Customer C1" & _
                        " LEFT OUTER JOIN Amphur A ON C1.AmphurCode = A.AmphurCode WHERE C1.CustNO=C.CustNO " & _
                        "AND C1.AmphurCode <> '') + (select ' จ.' + P.ProvDesc from Customer C1 LEFT OUTER JOIN " & _
                        "Province P ON C1.ProvCode = P.ProvCode WHERE C1.CustNO=C.CustNO AND  C1.ProvCode <> '')" & _
                        " + ' ' + C.PostCode) AS Address1 from Customer C "
                    End If
                Else
                    If DB_DRIVER = "MySQL ODBC" Then
                        cmdText = " SELECT CONCAT(C.Addr1,' ',C.Addr2,' ',A.AmphurDesc,' ',P.ProvDesc,' ',C.Postcode) "
                    Else
                        cmdText = " SELECT (C.Addr1+' '+C.Addr2+' '+A.AmphurDesc+' '+P.ProvDesc+' '+C.Postcode) "
                    End If
                    cmdText += " FROM Customer C "
                    cmdText += " LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode "
                    cmdText += " LEFT OUTER JOIN Province P ON C.ProvCode = P.ProvCode "
                End If
            ElseIf DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CONCAT(C.Addr1,' ',C.Addr2) FROM Customer C "
            Else
                cmdText = " SELECT (C.Addr1+' '+C.Addr2) FROM Customer C "
            End If

            ' The trimmed argument meets an RTRIM'd column, so trailing spaces stored in CustNo do
            ' not stop a match.
            cmdText += " WHERE RTRIM(C.CustNo) = " & CSQ(iCustNo.Trim)

            rtnAddress = Execute_Scalar_String()
        Catch ex As Exception
            rtnAddress = ""
        End Try

        Return rtnAddress
    End Function

    ''' <summary>
    ''' Builds a plain address that includes Tumbol, with no prefixes and no SystemConf flags.
    ''' Unlike the two address builders, it shows a message box on error, and it returns an empty
    ''' string when the read fails.
    ''' </summary>
    Public Function GetAddress(ByVal iCustNo As String) As String
        Dim rtnAddress As String = ""

        Try
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = " SELECT CONCAT(C.Addr1, ' ', C.Addr2, ' ', C.Tumbol, ' ', A.AmphurDesc, ' ', P.ProvDesc, ' ', C.Postcode) AS Address"
            Else
                cmdText = " SELECT (C.Addr1 + ' ' + C.Addr2 + ' ' + C.Tumbol + ' ' + A.AmphurDesc + ' ' + P.ProvDesc + ' ' + C.Postcode) AS Address"
            End If
            cmdText += " FROM Customer C"
            cmdText += " LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode"
            ' Amphur must match on both AmphurCode and ProvCode, and Province is reached through
            ' A. So ProvDesc is filled only when the amphur row matches as well.
            cmdText += " AND C.ProvCode = A.ProvCode"
            cmdText += " LEFT OUTER JOIN Province P ON A.ProvCode = P.ProvCode"
            cmdText += " WHERE RTRIM(C.CustNo) = " & CSQ(iCustNo.Trim)

            rtnAddress = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetAddress", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return rtnAddress
    End Function
    ''' <summary>
    ''' Fills the "Customer" table of the passed DataSet with one group's customers and returns the
    ''' same DataSet. SeqNo is a constant 0 column for the caller's use, so ORDER BY SeqNo ties
    ''' every row and the list is in CustNo order.
    ''' </summary>
    Friend Function Select_CustomerByGroup(ByRef dsData As DataSet, ByVal iGroupCode As String) As DataSet
        Try
            cmdText = " SELECT 0 AS SeqNo, CustNo, CustName, GroupCode FROM Customer WHERE GroupCode = " & CSQ(iGroupCode) & " ORDER BY SeqNo,CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & ControlChars.NewLine & ex.Message, "Select_CustomerByGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Returns the Value3 column of the customer, or an empty string when the read fails.
    ''' </summary>
    Friend Function Get_VanNo(ByVal iCustNo As String) As String
        Try
            cmdText = " SELECT Value3 FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)

            Return Me.Execute_Scalar_String()
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Fills the list view data for all branches. With _IsDisplayHolding False only status 1 or 2
    ''' is kept; with True every status is kept. The 'PRL' promotion join adds one row per matching
    ''' promotion row, so a customer with two such rows is listed twice.
    ''' </summary>
    Friend Function Select_Customer_ListView(ByRef dsData As DataSet, ByVal _IsDisplayHolding As Boolean) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " , c.Addr1"
            cmdText += " , c.TemporaryBill"
            cmdText += " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText += " , c.TaxID, c.TaxBranchID"
            cmdText += " , c.RegionCode, r.RegionDesc"
            cmdText += " , (select AreaDesc from area where areacode = c.areacode) as areaDesc"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            ' Province is reached through Amphur, so ProvDesc stays empty when the customer's
            ' AmphurCode and ProvCode pair has no Amphur row.
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText += " LEFT OUTER JOIN Province p ON a.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText += " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            If _IsDisplayHolding = False Then
                cmdText += " WHERE c.status IN (1,2) "
            End If
            cmdText += " ORDER BY c.CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    ''' <summary>
    ''' Same columns and status rule as the overload above, limited to one BranchCode. The status
    ''' test is appended with AND because the branch filter already opened the WHERE.
    ''' </summary>
    Friend Function Select_Customer_ListView(ByRef dsData As DataSet, ByVal xBranchCode As String, ByVal _IsDisplayHolding As Boolean) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " , c.Addr1"
            cmdText += " , c.TemporaryBill"
            cmdText += " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText += " , c.TaxID, c.TaxBranchID"
            cmdText += " , c.RegionCode, r.RegionDesc"
            cmdText += " , (select AreaDesc from area where areacode = c.areacode) as areaDesc"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL' "
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText += " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText += " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            cmdText += " WHERE c.BranchCode = " & CSQ(xBranchCode)
            If _IsDisplayHolding = False Then
                cmdText += " AND c.status  IN (1,2) "
            End If
            cmdText += " ORDER BY c.CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Lists customers of every status. Unlike Select_Customer_ListView, it returns no TaxID,
    ''' TaxBranchID or areaDesc, so a grid bound to those columns will not find them here.
    ''' </summary>
    Friend Function Select_Customer_ListView_Holding(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " , c.Addr1"
            cmdText += " , c.TemporaryBill"
            cmdText += " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText += " , c.RegionCode, r.RegionDesc"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL' "
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText += " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText += " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            cmdText += " ORDER BY c.CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Same column set as the other holding list, limited to one BranchCode, with no status filter.
    ''' </summary>
    Friend Function Select_Customer_ListView_Holding(ByRef dsData As DataSet, ByVal xBranchCode As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " , c.Addr1"
            cmdText += " , c.TemporaryBill"
            cmdText += " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText += " , c.RegionCode, r.RegionDesc"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL' "
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText += " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText += " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"
            cmdText += " WHERE c.BranchCode = " & CSQ(xBranchCode)
            cmdText += " ORDER BY c.CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Lists active customers (status = 1) by shop type and trip group, where " #1ALL" in either
    ''' argument takes every code listed in ShopType or TripGroup. The ShopType join adds no
    ''' columns. The IN subqueries drop customers whose code is missing from those tables.
    ''' </summary>
    Friend Function Select_Customer_ListView_ByShopTypeByTripGroup(ByRef dsData As DataSet, ByVal iShopType As String, ByVal iTripGroupCode As String) As DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance "
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " , c.Addr1"
            cmdText += " , c.TemporaryBill"
            cmdText += " , c.CompanyID, c.BranchCode, b.BranchName"
            cmdText += " , c.RegionCode, r.RegionDesc"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo AND cp.DiscPromByItem1 = 'PRL'"
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            cmdText += " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN ShopType st On c.ShopTypeCode = st.ShopTypeCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            cmdText += " LEFT OUTER JOIN Region r ON c.RegionCode = r.RegionCode"

            ' The sentinel " #1ALL" includes the leading space. Option Compare Text makes this
            ' match case-insensitive. If both arguments are the sentinel, only this branch runs,
            ' and it takes every listed trip group as well.
            If iShopType = " #1ALL" Then
                cmdText += " WHERE c.ShopTypeCode IN  (SELECT  ShopTypeCode  FROM  ShopType )"
                If iTripGroupCode = " #1ALL" Then
                    cmdText += " AND c.GroupCode IN  (SELECT  GroupCode  FROM  TripGroup )"
                Else
                    ' Only this path trims the trip group code. The other paths pass iShopType and
                    ' iTripGroupCode untrimmed, so a trailing space there must match the stored
                    ' value.
                    cmdText += "  AND  c.GroupCode = " & CSQ(iTripGroupCode.Trim)
                End If
                cmdText += " AND c.status  = 1 "
            ElseIf iTripGroupCode = " #1ALL" Then
                cmdText += "  WHERE c.ShopTypeCode = " & CSQ(iShopType)
                cmdText += " AND c.GroupCode IN  (SELECT  GroupCode  FROM  TripGroup )"
                cmdText += " AND c.status  = 1 "
            Else
                cmdText += "  WHERE c.ShopTypeCode = " & CSQ(iShopType)
                cmdText += " AND c.GroupCode = " & CSQ(iTripGroupCode)
                cmdText += " AND c.status  = 1 "
            End If

            cmdText += " ORDER BY c.CustNo"

            Me.Fill_DataSet(dsData, "Customer")

            Return dsData
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_Customer_ListView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
#End Region

End Class
