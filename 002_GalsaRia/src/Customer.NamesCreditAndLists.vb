' Reads and writes customer rows and looks up province and district codes, building each SQL
' statement as text in the shared cmdText field. Each method sets cmdText and then calls one of
' the Execute_ or Fill_ helpers, which take no query argument, so the assignment must come first;
' Save_Log and _ERR are the other shared state used here. Results come back as a scalar, a DataSet
' or a DataTable. On failure some methods quietly return False or "", the import methods keep the
' message in _ERR, and the rest show a MessageBox and return an empty or default result.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Customer
    Inherits Database

    ''' <summary>
    ''' Counts districts whose AmphurCode matches the given code using LIKE. No % is added, so for
    ''' plain codes it acts as an equality test, unless the value itself holds LIKE wildcard
    ''' characters such as % or _. Any exception also reads as "not found".
    ''' </summary>
    Friend Function Exist_AmphurCode(ByVal xAmphurCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(AmphurCode) FROM Amphur WHERE AmphurCode LIKE " & CSQ(xAmphurCode)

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
    ''' Narrows the check to one province: True only when a single district row carries both codes.
    ''' An exception also gives False.
    ''' </summary>
    Friend Function Exist_AmphurCode(ByVal xAmphurCode As String, ByVal xProvCode As String) As Boolean
        Try
            ' Both values are compared exactly, so "01" does not match "1001".
            cmdText = " SELECT COUNT(AmphurCode) FROM Amphur WHERE AmphurCode = " & CSQ(xAmphurCode)
            cmdText += " AND ProvCode = " & CSQ(xProvCode)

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
    ''' Substring search: the description is wrapped in %, so "Rat" becomes the pattern %Rat% and
    ''' matches any province description containing it. There is no ORDER BY, so when several rows
    ''' match, which code comes back is not fixed. Errors give "".
    ''' </summary>
    Friend Function Get_ProvCode_by_ProvDesc(ByVal xProvDesc As String) As String
        Try
            cmdText = " SELECT ProvCode FROM Province WHERE ProvDesc LIKE " & CSQ("%" & xProvDesc & "%")

            Return Execute_Scalar_String()

        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Same substring search over district names, across all provinces. A name found in several
    ''' provinces can return any of their codes; the two-argument overload pins the province.
    ''' </summary>
    Friend Function Get_AmphurCode_by_AmphurDesc(ByVal xAmphurDesc As String) As String
        Try
            cmdText = " SELECT AmphurCode FROM Amphur WHERE AmphurDesc LIKE " & CSQ("%" & xAmphurDesc & "%")

            Return Execute_Scalar_String()

        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' The province condition matches ProvCode exactly, so it narrows the search to districts
    ''' whose ProvCode equals xProvCode.
    ''' </summary>
    Friend Function Get_AmphurCode_by_AmphurDesc(ByVal xAmphurDesc As String, ByVal xProvCode As String) As String
        Try
            cmdText = " SELECT AmphurCode FROM Amphur WHERE AmphurDesc LIKE " & CSQ("%" & xAmphurDesc & "%")
            cmdText += " AND ProvCode = " & CSQ(xProvCode)

            Return Execute_Scalar_String()

        Catch ex As Exception
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Inserts a row carrying only CustNo and Balance, so every other column takes its database
    ''' default. Returns True when at least one row was written. On an exception the message is kept
    ''' in _ERR and False is returned.
    ''' </summary>
    Public Function AddCustomerCredit_Import(ByVal record As Customer.CustomerType) As Boolean
        Try
            cmdText = "INSERT INTO Customer(CustNo, Balance)"
            cmdText += " VALUES("
            cmdText += CSQ(record.CustNo)
            ' Balance is appended as text by VB concatenation rather than through CSQ, so it
            ' enters the statement as a bare number.
            cmdText += ", " & record.Balance
            cmdText += ")"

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
    ''' Overwrites only Balance for the matching CustNo. False has two causes: no row matched, in
    ''' which case nothing is written and this method does not touch _ERR, or an exception, whose
    ''' message goes into _ERR.
    ''' </summary>
    Public Function EditCustomerCredit_Import(ByVal record As Customer.CustomerType) As Boolean
        Try
            cmdText = "UPDATE Customer SET"
            cmdText += " Balance = " & record.Balance
            cmdText += " WHERE CustNo = " & CSQ(record.CustNo)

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
    Public Function DeleteCustomer_Import(ByVal iCustNo As String) As Boolean
        Try
            ' RTRIM on the stored CustNo lets a value saved with trailing spaces still match the
            ' key passed in.
            cmdText = "DELETE FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
            Return True 'ลบได้จริง หรือ ไม่มี data ให้ลบ return ค่า true 

        Catch ex As Exception
            _ERR = ex.Message
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Returns the number of deleted rows as a Short. The value is 0 both when nothing matched and
    ''' after an exception, because the Catch resets recordAffect, so callers cannot tell those
    ''' cases apart. A log entry is written only when at least one row was removed.
    ''' </summary>
    Public Function DeleteCustomer(ByVal iCustNo As String) As Short
        Try
            cmdText = "DELETE FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Delete record successful
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If

        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show("Could not delete record from customer!" & _
            vbNewLine & ex.Message, "DeleteCustomer", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return recordAffect

    End Function

    ''' <summary>
    ''' Returns the customer's name, or "" after the error has been shown.
    ''' </summary>
    Public Function GetCustomerName(ByVal iCustNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT CustName FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo)
            data = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerName", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Reads the name stored for a one-time customer, keyed by the SalesNo and DocNo pair rather
    ''' than by CustNo; both must match.
    ''' </summary>
    Public Function GetCustomerName_OneTime(ByVal iSalesNo As String, ByVal iDocNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT CustName FROM CustOneTime WHERE SalesNo = " & CSQ(iSalesNo) & " AND DocNo =" & CSQ(iDocNo)
            data = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerName", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Term is read through Execute_Scalar_Integer and narrowed to Short on return. After an
    ''' exception the message is shown and control reaches End Function, so the caller receives 0,
    ''' the Short default.
    ''' </summary>
    Public Function GetCreditTerm(ByVal iCustNo As String) As Short
        Try
            cmdText = "SELECT Term FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo)

            Return Execute_Scalar_Integer()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCreditTerm", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    ''' Returns PayType as text for the RTRIM-matched CustNo, or "" after an error message.
    ''' </summary>
    Public Function GetPayType(ByVal iCustNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT PayType FROM Customer WHERE RTRIM(CustNo) = " & CSQ(iCustNo)
            data = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetPayType", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' No return type is declared, so the function returns Object. It gives True when exactly one
    ''' row was updated and False for zero or several. It gives Nothing when an exception is
    ''' swallowed by the empty Catch. Only the single-row case writes a log entry.
    ''' </summary>
    Friend Function UpdateCustomer_CreditBalance(ByVal iCustNo As String, ByVal iBalanceCredit As Double)
        Try
            'Update ยอดเงินได้ค่าย้อนด้วย
            cmdText = "  update customer set Balance = " & Round(iBalanceCredit, 4)
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo)
            recordAffect = Execute_NonQuery()
            If recordAffect = 1 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns the stored Balance, or 0.0 when the read throws, so a zero does not prove the
    ''' balance is zero.
    ''' </summary>
    Friend Function GetBalanceCredit(ByVal iCustNo As String) As Double
        Dim data As Double = 0.0
        Try
            cmdText = "select Balance from customer where RTRIM(CustNO) = " & CSQ(iCustNo)
            data = Execute_Scalar_Double()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetBalanceCredit")
        End Try

        Return data

    End Function

    ''' <summary>
    ''' The inner query yields the CustNo only when that customer is linked to the route, so a
    ''' customer off the route gets no name. Because the subquery follows =, it must return at most
    ''' one row. Duplicate CustomerRoute rows for the same pair make the server raise an error,
    ''' which the Catch shows.
    ''' </summary>
    Public Function GetCustomerNameByCustNoByRoute(ByVal iCustNo As String, ByVal iRouteNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT CustName FROM Customer WHERE CustNo = "
            cmdText += "(SELECT CustNo FROM CustomerRoute WHERE CustNo = " & CSQ(iCustNo)
            cmdText += " AND RouteNo = " & CSQ(iRouteNo) & ")"
            data = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerNameByCustNoByRoute", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function
    ''' <summary>
    ''' Loads one customer with its district, province and branch names and its price list number
    ''' into a "Customer" table. The LEFT joins keep the customer when no related row exists,
    ''' leaving those columns null. Each extra CustomerPromotion row, or each Amphur row sharing the
    ''' code, repeats the customer in the result.
    ''' </summary>
    Public Function GetCustomerByCustNo(ByVal iCustNo As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = "SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.Contact1, c.Contact2, c.Addr1, c.Addr2"
            cmdText += ", c.Postcode, c.Tumbol, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc, c.Phone, c.Status, c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += ", c.AvgSale, c.AvgItem"
            cmdText += ", c.OneTime, c.Email, c.Latitude, c.Longtitude, c.OnhandPoint, c.TotalSalesAmt, c.BusinessType, c.Value1, c.Value2, c.Value3, c.AreaCode,c.RegionCode, c.TemporaryBill"
            cmdText += ", cp.PriceListNo"
            cmdText += ", c.CompanyID, c.BranchCode, b.BranchName "
            cmdText += ",c.TaxID,c.TaxBranchID"
            cmdText += " FROM Customer c LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo"
            ' Unlike GetCustomerListAll, this join tests only AmphurCode and not ProvCode, and the
            ' Province join uses the customer's own ProvCode.
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode"
            cmdText += " LEFT OUTER JOIN Province p ON c.ProvCode = p.ProvCode"
            cmdText += " LEFT OUTER JOIN Branch b ON c.BranchCode = b.BranchCode"
            ' The key is trimmed on both sides: Trim() on the argument and RTRIM on the stored
            ' value. Trim throws on a Nothing argument, which lands in the Catch.
            cmdText += " WHERE RTRIM(c.CustNo) = " & CSQ(iCustNo.Trim())

            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerByCustNo", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Substring name search that does not go through CSQ. It doubles each single quote itself so
    ''' the quote stays inside the literal; for example Ban's becomes '%Ban''s%'. It selects RouteNo
    ''' where other queries select GroupCode, and it joins nothing.
    ''' </summary>
    Public Function GetCustomerByCustName(ByVal iCustName As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = "SELECT CustNo, CustName, RouteNo, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, Email, Latitude, Longtitude"
            cmdText += ", BusinessType, Value1, Value2, Value3"
            cmdText += " FROM Customer"
            cmdText += " WHERE CustName Like '%" & Replace(iCustName, "'", "''") & "%'"

            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerByCustName", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Returns the customers of one GroupCode as a DataTable named "Customer", sorted by CustNo. On
    ''' error the message is shown and the table comes back empty.
    ''' </summary>
    Public Function GetCustomerByTripGroup(ByVal iGroupCode As String) As DataTable
        Dim data As New DataTable("Customer")
        Try
            cmdText = "SELECT CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, Email, Latitude, Longtitude"
            cmdText += ", BusinessType, Value1, Value2, Value3"
            cmdText += " FROM Customer"
            cmdText += " WHERE GroupCode = " & CSQ(iGroupCode)
            cmdText += " ORDER BY CustNo"

            Fill_DataTable(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerByTripGroup", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Lists every customer, with no WHERE clause, together with district and province names and
    ''' the price list number, ordered by CustNo.
    ''' </summary>
    Public Function GetCustomerListAll() As DataSet
        Dim data As New DataSet
        Try
            cmdText = " SELECT c.CustNo, c.CustName, c.GroupCode, c.ShopTypeCode, c.AmphurCode, a.AmphurDesc, c.ProvCode, p.ProvDesc"
            cmdText += " , c.PayType, c.Term, c.Limit, c.Balance"
            cmdText += " , c.OneTime, c.Status"
            cmdText += " , cp.PriceListNo"
            cmdText += " , c.BusinessType, c.Value1, c.Value2, c.Value3"
            cmdText += " FROM Customer c"
            cmdText += " LEFT OUTER JOIN CustomerPromotion cp ON c.CustNo = cp.CustNo"
            ' Matching on both AmphurCode and ProvCode picks the district from the customer's own
            ' province when district codes repeat across provinces.
            cmdText += " LEFT OUTER JOIN Amphur a ON c.AmphurCode = a.AmphurCode AND c.ProvCode = a.ProvCode"
            ' Province is reached through the Amphur alias, so ProvDesc is null whenever the
            ' district match failed, even if the customer has a ProvCode.
            cmdText += " LEFT OUTER JOIN Province p On a.ProvCode = p.ProvCode"

            cmdText += " ORDER BY c.CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerListAll", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' A lighter list for one GroupCode that reads PriceListNo and AreaCode straight from Customer
    ''' instead of through joins.
    ''' </summary>
    Public Function GetCustomerListByTripGroup_(ByVal iGroupCode As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = " SELECT CustNo, CustName, PayType, Term, Customer.Limit, Balance, PriceListNo, ShopTypeCode, ProvCode, AmphurCode, AreaCode, OneTime, Status FROM Customer WHERE GroupCode = " & CSQ(iGroupCode) & " ORDER BY CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerListByTripGroup_", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' IN with a subquery returns each customer at most once, even if the route lists the same
    ''' CustNo several times, where a join would repeat it. Only customers on the route with exactly
    ''' this shop type are kept.
    ''' </summary>
    Public Function GetCustomerListByRouteNoByShopType(ByVal iRouteNo As String, ByVal iShopType As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = " SELECT CustNo, CustName, PayType, Term, Customer.Limit, Balance, PriceListNo, ShopTypeCode, ProvCode, AmphurCode, AreaCode"
            cmdText += ", OneTime, Status"
            cmdText += " FROM Customer"
            cmdText += " WHERE CustNo in (SELECT CustNo FROM CustomerRoute WHERE RouteNo = " & CSQ(iRouteNo) & ")"
            cmdText += " AND ShopTypeCode = " & CSQ(iShopType)
            cmdText += " ORDER BY CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerListByRouteNoByShopType", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Uses the same route and shop-type filter as GetCustomerListByRouteNoByShopType, but returns
    ''' the address, contact and location columns.
    ''' </summary>
    Public Function GetCustomerByRouteNoByShopType(ByVal iRouteNo As String, ByVal iShopType As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = "SELECT CustNo, CustName, RouteNo, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, AreaCode, Email, Latitude, Longtitude"
            cmdText += " FROM Customer"
            cmdText += " WHERE CustNo in (SELECT CustNo FROM CustomerRoute WHERE RouteNo = " & CSQ(iRouteNo) & ")"
            cmdText += " AND ShopTypeCode = " & CSQ(iShopType)
            cmdText += " ORDER BY CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerByRouteNoByShopType", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' BETWEEN is inclusive at both ends and compares route numbers as text under the database
    ''' collation. So "R01" to "R05" also takes "R010", which sorts between them.
    ''' </summary>
    Public Function GetCustomerByBetweenRouteNo(ByVal iFromRouteNo As String, ByVal iToRouteNo As String) As DataSet
        Dim data As New DataSet
        Try
            cmdText = "SELECT CustNo, CustName, RouteNo, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, AreaCode, Email, Latitude, Longtitude"
            cmdText += " FROM Customer"
            cmdText += " WHERE CustNo in (SELECT CustNo FROM CustomerRoute WHERE RouteNo Between " & CSQ(iFromRouteNo) & " AND " & CSQ(iToRouteNo) & ")"
            cmdText += " ORDER BY CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerByBetweenRouteNo", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function
    ''' <summary>
    ''' Returns every customer with full details, ordered by CustNo.
    ''' </summary>
    Public Function GetCustomerAll() As DataSet
        Dim data As New DataSet
        Try
            cmdText = "SELECT CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, AreaCode, Email, Latitude, Longtitude"
            cmdText += " FROM Customer"
            cmdText += " ORDER BY CustNo"
            Fill_DataSet(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerAll", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

    ''' <summary>
    ''' Although many columns are selected, only one string comes back from Execute_Scalar_String;
    ''' CustNo is the first selected column. The RouteInfo subquery after = must give at most one
    ''' RouteNo for iSalesNo. After an exception the error is shown and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetOneTimeCode(ByVal iSalesNo As String) As String
        Try
            cmdText = "SELECT CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2"
            cmdText += ", Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Customer.Limit, Balance"
            cmdText += ", AvgSale, AvgItem"
            cmdText += ", OneTime, AreaCode, Email, Latitude, Longtitude"
            cmdText += " FROM Customer"
            cmdText += " WHERE OneTime = 1"
            cmdText += " AND RouteNo = (SELECT r.RouteNo FROM RouteInfo r WHERE r.SalesNo = " & CSQ(iSalesNo) & ")"

            Return Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetOneTimeCode", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function
    ''' <summary>
    ''' Under VB comparison rules Nothing equals "", so a null result from the helper also counts as
    ''' not found. After an exception the message is shown and the function returns False, the
    ''' Boolean default.
    ''' </summary>
    Public Function ExistCustomer(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "SELECT CustNo FROM Customer"
            cmdText += " WHERE CustNo = " & CSQ(iCustNo)

            Dim data As String
            data = Execute_Scalar_String()

            If data = "" Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "ExistCustomer", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    ''' Reads DiscSeq from CustomerPromotion. Any error is swallowed and yields "".
    ''' </summary>
    Public Function GetDiscSeq(ByVal iCustNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT DiscSeq FROM CustomerPromotion WHERE CustNo = " & CSQ(iCustNo)
            data = Execute_Scalar_String()

        Catch ex As Exception
            data = ""

        End Try
        Return data
    End Function

    ''' <summary>
    ''' Only a promotion row whose DiscPromByItem1 is 'PRL' is considered. Errors are swallowed and
    ''' give "".
    ''' </summary>
    Public Function GetPriceListNo(ByVal iCustNo As String) As String
        Dim data As String = ""
        Try
            cmdText = "SELECT PriceListNo FROM CustomerPromotion WHERE DiscPromByItem1 ='PRL' and CustNo = " & CSQ(iCustNo)
            data = Execute_Scalar_String()

        Catch ex As Exception
            data = ""

        End Try
        Return data
    End Function

    ''' <summary>
    ''' Returns CustNo, CustName and a PriceListNo column for every customer whose Status is not
    ''' null, ordered by CustNo.
    ''' </summary>
    Public Function GetCustomerLookup() As DataTable
        Dim data As New DataTable("Customer")
        Try
            cmdText = " SELECT C.CustNo, C.CustName"
            ' The column named PriceListNo is filled from CP2.DiscSeq of the 'PRL' promotion, not
            ' from the PriceListNo column that GetPriceListNo reads. ISNULL turns a missing
            ' promotion into ''. The subquery must return at most one row per customer, or the
            ' server raises an error.
            cmdText += " ,ISNULL((SELECT CP2.DiscSeq FROM CustomerPromotion CP2 WHERE CP2.DiscPromByItem1 = 'PRL' AND CP2.CustNo = C.CustNo),'') AS PriceListNo"
            ' Status = 0 or Status <> 0 is true for every non-null value and unknown for null, so
            ' this drops only rows whose Status is null.
            cmdText += " FROM Customer C WHERE (C.Status = 0 or C.Status <> 0) "
            cmdText += " ORDER BY C.CustNo"

            Fill_DataTable(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerLookup", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function
    ''' <summary>
    ''' Builds the same list as the parameterless lookup, adding optional filters before ORDER BY.
    ''' VB's And evaluates both sides, so a Nothing argument throws on .Length, and the Catch shows
    ''' the error and returns an empty table.
    ''' </summary>
    Public Function GetCustomerLookup(ByVal groupCode1 As String, ByVal groupCode2 As String _
                                      , ByVal shoptype1 As String, ByVal shoptype2 As String _
                                      , ByVal provCode As String, ByVal AmphurCode As String) As DataTable
        Dim data As New DataTable("Customer")
        Try
            cmdText = " SELECT C.CustNo, C.CustName"
            cmdText += " ,ISNULL((SELECT CP2.DiscSeq FROM CustomerPromotion CP2 WHERE CP2.DiscPromByItem1 = 'PRL' AND CP2.CustNo = C.CustNo),'') AS PriceListNo"
            cmdText += " FROM Customer C WHERE (C.Status = 0 or C.Status <> 0) "

            ' A range is applied only when both bounds are given, and both ends are inclusive.
            ' With "A" and "C", a GroupCode of "B" passes, while "A" with "" adds no group
            ' condition at all.
            If groupCode1.Length > 0 And groupCode2.Length > 0 Then
                cmdText += " AND (C.groupCode >= " & CSQ(groupCode1)
                cmdText += " AND C.groupCode <= " & CSQ(groupCode2) & ")"
            End If

            ' Shop types follow the same inclusive two-bound rule as group codes.
            If shoptype1.Length > 0 And shoptype2.Length > 0 Then
                cmdText += " AND (C.ShopTypeCode >= " & CSQ(shoptype1)
                cmdText += " AND C.ShopTypeCode <= " & CSQ(shoptype2) & ")"
            End If

            ' " #0Select" is treated like an empty value and adds no condition. Option Compare
            ' Text makes this comparison ignore case.
            If provCode.Length > 0 And Not provCode = " #0Select" Then
                cmdText += " AND C.ProvCode = " & CSQ(provCode)
                ' The district filter sits inside the province check, so a district given without
                ' a usable province is ignored. For example, provCode "" with AmphurCode "05"
                ' filters nothing.
                If AmphurCode.Length > 0 And Not AmphurCode = " #0Select" Then
                    cmdText += " AND C.AmphurCode = " & CSQ(AmphurCode)
                End If
            End If
            cmdText += " ORDER BY C.CustNo"

            Fill_DataTable(data, "Customer")

        Catch ex As Exception
            MessageBox.Show("Could not read customer data!" & _
            vbNewLine & ex.Message, "GetCustomerLookup", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return data

    End Function

End Class
