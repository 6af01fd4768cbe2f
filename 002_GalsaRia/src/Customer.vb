' Reads and writes customer rows and a few lookup values by building SQL text in the shared
' cmdText and then calling one of the parameterless Execute helpers, so every method must set
' cmdText before it executes anything. Interactive add and edit report failures in a message box
' and write a log entry only when a row changed. The *_Import methods show nothing and leave the
' failure text in ERR for the caller to read. Lookup and Exist_* methods turn any exception into
' an empty string, zero or False, so a database error looks the same as no match. Option Compare
' Text makes string comparisons here ignore case, including the DB_DRIVER Select Case and the
' blank-coordinate checks.
Option Compare Text

Partial Public Class Customer
    Inherits Database

#Region "Public  params"
    ''' <summary>
    ''' Filled by the import and GPS methods when they fail; read it right after a call that
    ''' returned False. Callers clear it by assigning "" before each row.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property
#End Region
#Region "Private params"
    ''' <summary>
    ''' Backing store for ERR; the import and GPS methods assign it directly, and nothing in this
    ''' file but the ERR setter resets it, so an old message stays until the caller clears it.
    ''' </summary>
    Private _ERR As String
#End Region

    ''' <summary>
    ''' Returns one CompanyID from the Company table; if the scalar read takes the first row, the
    ''' ascending ORDER BY makes that the smallest code. An empty string means either an empty table
    ''' or an error.
    ''' </summary>
    Friend Function Get_CompanyID() As String
        Dim result As String = ""
        Try
            cmdText = " SELECT CompanyID FROM Company ORDER BY CompanyID"
            result = Execute_Scalar_String()

        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same pattern as Get_CompanyID, narrowed to one company: for CompanyID "01" with branches
    ''' "B02" and "B01", the sorted first row is "B01". An empty string means no match or an error.
    ''' </summary>
    Friend Function Get_BranchCode(ByVal xCompanyID As String) As String
        Dim result As String = ""
        Try
            cmdText = " SELECT BranchCode FROM Branch WHERE CompanyID = " & CSQ(xCompanyID) & " ORDER BY BranchCode"
            result = Execute_Scalar_String()

        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function
    'Trip
    Friend Function Get_SalesNo_byGroupCode(ByVal xGroupCode As String) As String
        ' Only one SalesNo comes back even when a group's trips carry several, and ordering by
        ' GroupCode does not choose among them because every matching row shares the same
        ' GroupCode.
        Dim nResult As String = ""
        Try
            cmdText = " SELECT DISTINCT SalesNo FROM TripSchedule WHERE GroupCode = " & CSQ(xGroupCode) & " ORDER BY GroupCode"
            nResult = Execute_Scalar_String()
        Catch ex As Exception
            nResult = ""
        End Try
        Return nResult
    End Function

    ''' <summary>
    ''' Gives the character length of a SalesNo from the trip rows sorted by GroupCode descending,
    ''' so it comes from a row with the highest group code; a SalesNo of "S0012" gives 5, and an
    ''' error gives 0.
    ''' </summary>
    Friend Function Get_SalesNo_Length() As Integer
        Dim nResult As Integer = 0
        Try
            cmdText = " SELECT length(SalesNo) FROM TripSchedule ORDER BY GroupCode DESC"
            nResult = Execute_Scalar_Integer()
        Catch ex As Exception
            nResult = 0
        End Try
        Return nResult
    End Function

    ''' <summary>
    ''' Inserts a full customer row and returns the affected count as Int16, normally 1. CustNo is
    ''' trimmed first, so " C001 " is stored as "C001"; a Nothing CustNo makes Trim throw, which
    ''' lands in the Catch and shows a message box.
    ''' </summary>
    Public Function AddCustomer(ByVal record As CustomerType) As Int16
        Try
            cmdText = "INSERT INTO Customer(CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2, Postcode, Tumbol, AmphurCode, ProvCode, Phone"
            ' Under the MySQL ODBC driver the Status and Limit column names are wrapped in
            ' backticks because LIMIT is a reserved word in MySQL; other drivers get the bare
            ' names.
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText += ", `Status`, `Limit`"
                Case Else
                    cmdText += ", Status, Limit"
            End Select
            ' The value order must match the column list built above, with Status and Limit placed
            ' right after Phone. Numeric fields are appended without quoting, and the last two
            ' literals set Exported to 0 and ExportedDate to NULL.
            cmdText += ", PayType, Term, Balance, AvgSale, AvgItem, OneTime, Email, Latitude, Longtitude, OnhandPoint, TotalSalesAmt, BusinessType, Value1, Value2, Value3, AreaCode,RegionCode, TemporaryBill, CompanyID,BranchCode,TaxID,TaxBranchID, Exported,ExportedDate )" _
                     & "VALUES(" _
                     & CSQ(record.CustNo.Trim) & ", " _
                     & CSQ(record.CustName) & ", " _
                     & CSQ(record.GroupCode) & ", " _
                     & CSQ(record.ShopTypeCode) & ", " _
                     & CSQ(record.Contact1) & ", " _
                     & CSQ(record.Contact2) & ", " _
                     & CSQ(record.Addr1) & ", " _
                     & CSQ(record.Addr2) & ", " _
                     & CSQ(record.Postcode) & ", " _
                     & CSQ(record.Tumbol) & ", " _
                     & CSQ(record.AmphurCode) & ", " _
                     & CSQ(record.ProvCode) & ", " _
                     & CSQ(record.Phone) & ", " _
                     & CSQ(record.Status) & ", " _
                     & record.Limit & ", " _
                     & CSQ(record.PayType) & ", " _
                     & CInt(record.Term) & ", " _
                     & record.Balance & ", " _
                     & record.AvgSale & ", " _
                     & CInt(record.AvgItem) & ", " _
                     & CInt(record.OneTime) & ", " _
                     & CSQ(record.Email) & ", " _
                     & CSQ(record.Latitude) & ", " _
                     & CSQ(record.Longtitude) & ", " _
                     & record.OnhandPoint & ", " _
                     & record.TotalSalesAmt & ", " _
                     & CSQ(record.BusinessType) & ", " _
                     & CSQ(record.Value1) & ", " _
                     & CSQ(record.Value2) & ", " _
                     & CSQ(record.Value3) & "," _
                     & CSQ(record.AreaCode) & "," _
                     & CSQ(record.RegionCode) & "," _
                     & CInt(record.TemporaryBill) & "," _
                     & CSQ(record.CompanyID) & "," _
                     & CSQ(record.BranchCode) & "," _
                     & CSQ(record.TaxID) & "," _
                     & CSQ(record.TaxBranchID) & "," _
                     & "0,NULL)"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' The log receives the exact SQL text that ran, and only when at least one row was
                ' inserted; this call differs from EditCustomer's only in which trailing argument
                ' is 1.
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to customer!" & vbNewLine & ex.Message, "AddCustomer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Overwrites every editable column of the customer whose trimmed CustNo matches and returns
    ''' the row count, or 0 after an error. Exported is reset to 0 and ExportedDate to NULL on each
    ''' edit.
    ''' </summary>
    Public Function EditCustomer(ByVal record As CustomerType) As Int16
        Try
            cmdText = " UPDATE Customer SET " _
                     & "CustName = " & CSQ(record.CustName) & ", " _
                     & "GroupCode = " & CSQ(record.GroupCode) & ", " _
                     & "ShopTypeCode = " & CSQ(record.ShopTypeCode) & ", " _
                     & "Contact1 = " & CSQ(record.Contact1) & ", " _
                     & "Contact2 = " & CSQ(record.Contact2) & ", " _
                     & "Addr1 = " & CSQ(record.Addr1) & ", " _
                     & "Addr2 = " & CSQ(record.Addr2) & ", " _
                     & "Postcode = " & CSQ(record.Postcode) & ", " _
                     & "Tumbol = " & CSQ(record.Tumbol) & ", " _
                     & "AmphurCode = " & CSQ(record.AmphurCode) & ", " _
                     & "ProvCode = " & CSQ(record.ProvCode) & ", " _
                     & "Phone = " & CSQ(record.Phone) & ", " _
                     & "PayType = " & CSQ(record.PayType) & ", " _
                     & "Term = " & CInt(record.Term) & ", " _
                     & "Balance = " & record.Balance & ", " _
                     & "AvgSale = " & record.AvgSale & ", " _
                     & "AvgItem = " & CInt(record.AvgItem) & ", " _
                     & "OneTime = " & CInt(record.OneTime) & ", " _
                     & "Email = " & CSQ(record.Email) & ", " _
                     & "Latitude = " & CSQ(record.Latitude) & ", " _
                     & "Longtitude = " & CSQ(record.Longtitude) & ", " _
                     & "BusinessType = " & CSQ(record.BusinessType) & ", " _
                     & "Value1 = " & CSQ(record.Value1) & ", " _
                     & "Value2 = " & CSQ(record.Value2) & ", " _
                     & "Value3 = " & CSQ(record.Value3) & ", " _
                     & "AreaCode = " & CSQ(record.AreaCode) & ", " _
                     & "RegionCode = " & CSQ(record.RegionCode) & ", " _
                     & "TemporaryBill = " & CInt(record.TemporaryBill) & ", " _
                     & "CompanyID = " & CSQ(record.CompanyID) & ", " _
                     & "BranchCode = " & CSQ(record.BranchCode) & "," _
                     & "TaxID = " & CSQ(record.TaxID) & "," _
                     & "TaxBranchID = " & CSQ(record.TaxBranchID) & "," _
                     & "Exported = 0, " _
                     & "ExportedDate = NULL"
            ' Status and Limit go after the main SET list with the same driver-dependent quoting
            ' as AddCustomer, so the WHERE clause may only be appended after this block.
            Select Case DB_DRIVER
                Case "MySQL ODBC"
                    cmdText += ", `Status` = " & CSQ(record.Status) & ", `Limit` = " & CStr(record.Limit)
                Case Else
                    cmdText += ", Status = " & CSQ(record.Status) & ", Limit = " & CStr(record.Limit)
            End Select
            ' RTRIM on the stored value lets a key saved with trailing blanks still match: stored
            ' "C001  " and record " C001" both compare as "C001". Leading blanks in the stored key
            ' are not removed.
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(record.CustNo.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            ' Reset so the caller gets 0 rather than a count left over from an earlier statement.
            recordAffect = 0
            MessageBox.Show("Could not edit record to customer!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function
    ''' <summary>
    ''' Inserts an imported row without any UI: it returns True when a row was added, otherwise
    ''' False with ERR holding _ERR_MSG when no row was affected or the exception text when one was
    ''' thrown. The Exported columns are not set here.
    ''' </summary>
    Public Function AddCustomer_Import(ByVal record As CustomerType) As Boolean
        Try
            ' Unlike AddCustomer, Status and Limit use their bare names whatever the driver, and
            ' Limit comes after Term; the values below follow this column order.
            cmdText = " INSERT INTO Customer(CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2, Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, Term, Limit, Balance, AvgSale, AvgItem, OneTime, Email, OnhandPoint, TotalSalesAmt, BusinessType, Value1, Value2, Value3, AreaCode,RegionCode, CompanyID, BranchCode, Latitude,Longtitude,TaxID,TaxBranchID,TemporaryBill) VALUES(" _
                     & CSQ(record.CustNo.Trim) & ", " _
                     & CSQ(record.CustName) & ", " _
                     & CSQ(record.GroupCode) & ", " _
                     & CSQ(record.ShopTypeCode) & ", " _
                     & CSQ(record.Contact1) & ", " _
                     & CSQ(record.Contact2) & ", " _
                     & CSQ(record.Addr1) & ", " _
                     & CSQ(record.Addr2) & ", " _
                     & CSQ(record.Postcode) & ", " _
                     & CSQ(record.Tumbol) & ", " _
                     & CSQ(record.AmphurCode) & ", " _
                     & CSQ(record.ProvCode) & ", " _
                     & CSQ(record.Phone) & ", " _
                     & CSQ(record.Status) & ", " _
                     & CSQ(record.PayType) & ", " _
                     & CInt(record.Term) & ", " _
                     & record.Limit & ", " _
                     & record.Balance & ", " _
                     & record.AvgSale & ", " _
                     & CInt(record.AvgItem) & ", " _
                     & CInt(record.OneTime) & ", " _
                     & CSQ(record.Email) & ", " _
                     & record.OnhandPoint & ", " _
                     & record.TotalSalesAmt & ", " _
                     & CSQ(record.BusinessType) & ", " _
                     & CSQ(record.Value1) & ", " _
                     & CSQ(record.Value2) & ", " _
                     & CSQ(record.Value3) & "," _
                     & CSQ(record.AreaCode) & "," _
                     & CSQ(record.RegionCode) & "," _
                     & CSQ(record.CompanyID) & "," _
                     & CSQ(record.BranchCode) & "," _
                     & CSQ(record.Latitude) & "," _
                     & CSQ(record.Longtitude) & "," _
                     & CSQ(record.TaxID) & "," _
                     & CSQ(record.TaxBranchID) & "," _
                     & CInt(record.TemporaryBill) & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                ' No exception occurred, so _ERR_MSG is copied instead of an exception message,
                ' and zero affected rows counts as failure.
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Updates the listed columns only; Balance, AvgSale, AvgItem, Email, OnhandPoint,
    ''' TotalSalesAmt, Value1 to Value3, TemporaryBill and the export columns keep their stored
    ''' values. The return value and ERR follow the same rules as AddCustomer_Import.
    ''' </summary>
    Public Function EditCustomer_Import(ByVal record As CustomerType) As Boolean
        Try
            cmdText = " UPDATE Customer SET " _
                     & "CustName = " & CSQ(record.CustName) & ", " _
                     & "GroupCode = " & CSQ(record.GroupCode) & ", " _
                     & "ShopTypeCode = " & CSQ(record.ShopTypeCode) & ", " _
                     & "Contact1 = " & CSQ(record.Contact1) & ", " _
                     & "Contact2 = " & CSQ(record.Contact2) & ", " _
                     & "Addr1 = " & CSQ(record.Addr1) & ", " _
                     & "Addr2 = " & CSQ(record.Addr2) & ", " _
                     & "Postcode = " & CSQ(record.Postcode) & ", " _
                     & "Tumbol = " & CSQ(record.Tumbol) & ", " _
                     & "AmphurCode = " & CSQ(record.AmphurCode) & ", " _
                     & "ProvCode = " & CSQ(record.ProvCode) & ", " _
                     & "Phone = " & CSQ(record.Phone) & ", " _
                     & "Status = " & CSQ(record.Status) & ", " _
                     & "PayType = " & CSQ(record.PayType) & ", " _
                     & "Term = " & CInt(record.Term) & ", " _
                     & "Limit = " & record.Limit & ", " _
                     & "BusinessType = " & CSQ(record.BusinessType) & ", " _
                     & "OneTime = " & CInt(record.OneTime) & ", " _
                     & "AreaCode = " & CSQ(record.AreaCode) & ", " _
                     & "RegionCode = " & CSQ(record.RegionCode) & ", " _
                     & "CompanyID = " & CSQ(record.CompanyID) & ", " _
                     & "BranchCode = " & CSQ(record.BranchCode) & ", " _
                     & "TaxID = " & CSQ(record.TaxID) & ", " _
                     & "TaxBranchID = " & CSQ(record.TaxBranchID)
            ' Coordinates are written only when not blank, so an import row whose Latitude is "  "
            ' keeps the stored value; AndAlso stops Trim from running on Nothing.
            If record.Latitude IsNot Nothing AndAlso record.Latitude.Trim <> "" Then
                cmdText += ", Latitude = " & CSQ(record.Latitude)
            End If
            If record.Longtitude IsNot Nothing AndAlso record.Longtitude.Trim <> "" Then
                cmdText += ", Longtitude = " & CSQ(record.Longtitude)
            End If
            ' Uses the same RTRIM matching rule as EditCustomer.
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(record.CustNo.Trim)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates a customer row holding only CustNo and the two coordinates; every other column gets
    ''' whatever the table supplies. If no row is inserted it returns False without touching ERR, so
    ''' ERR stays as the caller last set it.
    ''' </summary>
    Public Function SaveCustomerGPS_Import(ByVal record As CustomerType) As Boolean
        Try
            cmdText = " INSERT INTO Customer(CustNo,Latitude,Longtitude) VALUES( " & CSQ(record.CustNo.Trim) & "," & CSQ(record.Latitude) & "," & CSQ(record.Longtitude) & ")"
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
    ''' Overwrites both coordinates even when they are blank, unlike EditCustomer_Import. The stored
    ''' CustNo is compared without RTRIM, so whether a key with trailing blanks matches depends on
    ''' the database's comparison rules. Zero rows gives False with ERR unchanged.
    ''' </summary>
    Public Function UpdateCustomerGPS_Import(ByVal record As CustomerType) As Boolean
        Try
            cmdText = " UPDATE Customer SET Latitude = " & CSQ(record.Latitude) & ",Longtitude = " & CSQ(record.Longtitude) & " WHERE CustNo = " & CSQ(record.CustNo.Trim)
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
    ''' True when at least one row has this CustNo. The argument is not trimmed, so callers must
    ''' pass the key as stored.
    ''' </summary>
    Friend Function Exist_Customer(ByVal xCustNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer WHERE CustNo = " & CSQ(xCustNo)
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
    ''' Narrower than Exist_Customer: the row must also have OneTime = 1, so a regular customer with
    ''' the same number returns False.
    ''' </summary>
    Friend Function Exist_Customer_OneTime(ByVal xCustNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer WHERE OneTime = 1 AND CustNo = " & CSQ(xCustNo)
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
    ''' IsRecord chooses between updating the existing customer (matched by trimmed CustNo, with
    ''' RTRIM on the stored key) and inserting a new one. Neither branch writes Term, Limit,
    ''' Balance, AvgSale, AvgItem or the export columns, so an insert leaves them to table defaults
    ''' and an update keeps their stored values.
    ''' </summary>
    Friend Function Save_Customer_OneTime(ByVal record As CustomerType) As Boolean
        Try
            If record.IsRecord Then
                cmdText = " UPDATE Customer SET " _
                         & "CustName = " & CSQ(record.CustName) & ", " _
                         & "GroupCode = " & CSQ(record.GroupCode) & ", " _
                         & "ShopTypeCode = " & CSQ(record.ShopTypeCode) & ", " _
                         & "Contact1 = " & CSQ(record.Contact1) & ", " _
                         & "Contact2 = " & CSQ(record.Contact2) & ", " _
                         & "Addr1 = " & CSQ(record.Addr1) & ", " _
                         & "Addr2 = " & CSQ(record.Addr2) & ", " _
                         & "Postcode = " & CSQ(record.Postcode) & ", " _
                         & "Tumbol = " & CSQ(record.Tumbol) & ", " _
                         & "AmphurCode = " & CSQ(record.AmphurCode) & ", " _
                         & "ProvCode = " & CSQ(record.ProvCode) & ", " _
                         & "Phone = " & CSQ(record.Phone) & ", " _
                         & "Status = " & CSQ(record.Status) & ", " _
                         & "PayType = " & CSQ(record.PayType) & ", " _
                         & "OneTime = " & CInt(record.OneTime) & ", " _
                         & "BusinessType = " & CSQ(record.BusinessType) & ", " _
                         & "Value1 = " & CSQ(record.Value1) & ", " _
                         & "Value2 = " & CSQ(record.Value2) & ", " _
                         & "Value3 = " & CSQ(record.Value3) & ", " _
                         & "AreaCode = " & CSQ(record.AreaCode) & ", " _
                         & "RegionCode = " & CSQ(record.RegionCode) & ", " _
                         & "CompanyID = " & CSQ(record.CompanyID) & ", " _
                         & "BranchCode = " & CSQ(record.BranchCode) & ", " _
                         & "Latitude = " & CSQ(record.Latitude) & ", " _
                         & "Longtitude = " & CSQ(record.Longtitude) & ", " _
                         & "TaxID = " & CSQ(record.TaxID) & ", " _
                         & "TaxBranchID = " & CSQ(record.TaxBranchID) _
                         & " WHERE RTRIM(CustNo) = " & CSQ(record.CustNo.Trim)
            Else
                cmdText = " INSERT INTO Customer(CustNo, CustName, GroupCode, ShopTypeCode, Contact1, Contact2, Addr1, Addr2, Postcode, Tumbol, AmphurCode, ProvCode, Phone, Status, PayType, OneTime, BusinessType, Value1, Value2, Value3, AreaCode,RegionCode, CompanyID, BranchCode, Latitude,Longtitude,TaxID,TaxBranchID) VALUES(" _
                         & CSQ(record.CustNo.Trim) & ", " _
                         & CSQ(record.CustName) & ", " _
                         & CSQ(record.GroupCode) & ", " _
                         & CSQ(record.ShopTypeCode) & ", " _
                         & CSQ(record.Contact1) & ", " _
                         & CSQ(record.Contact2) & ", " _
                         & CSQ(record.Addr1) & ", " _
                         & CSQ(record.Addr2) & ", " _
                         & CSQ(record.Postcode) & ", " _
                         & CSQ(record.Tumbol) & ", " _
                         & CSQ(record.AmphurCode) & ", " _
                         & CSQ(record.ProvCode) & ", " _
                         & CSQ(record.Phone) & ", " _
                         & CSQ(record.Status) & ", " _
                         & CSQ(record.PayType) & ", " _
                         & CInt(record.OneTime) & ", " _
                         & CSQ(record.BusinessType) & ", " _
                         & CSQ(record.Value1) & ", " _
                         & CSQ(record.Value2) & ", " _
                         & CSQ(record.Value3) & "," _
                         & CSQ(record.AreaCode) & "," _
                         & CSQ(record.RegionCode) & "," _
                         & CSQ(record.CompanyID) & "," _
                         & CSQ(record.BranchCode) & "," _
                         & CSQ(record.Latitude) & "," _
                         & CSQ(record.Longtitude) & "," _
                         & CSQ(record.TaxID) & "," _
                         & CSQ(record.TaxBranchID) & ")"
            End If
            ' The branch above only builds cmdText, and both statements run through this single
            ' call. Zero affected rows, for example an update whose CustNo no longer exists,
            ' returns False without a message.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Unlike the import methods, errors here go to a message box and ERR is not set.
            MessageBox.Show(ex.Message, "Save_Customer_OneTime", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns one ShopTypeCode, the first in ascending order if the scalar read takes the first
    ''' row, or an empty string on error; the result of Execute_Scalar_String is passed through
    ''' unchanged.
    ''' </summary>
    Friend Function Get_ShopTypeCode_1() As String
        Try
            cmdText = " SELECT ShopTypeCode FROM ShopType ORDER BY ShopTypeCode"
            Return Execute_Scalar_String()
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Checks whether another customer already uses this first address line; excluding xCustNo
    ''' stops a customer being edited from matching its own row. Example: C002 holds the same Addr1
    ''' and xCustNo is C001, so the count is 1 and the result is True. The address goes into LIKE,
    ''' so a % or _ inside it acts as a wildcard.
    ''' </summary>
    Friend Function Exist_Address1(ByVal xCustNo As String, ByVal xAddr1 As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo) FROM Customer WHERE Addr1 LIKE " & CSQ(xAddr1) & " AND CustNo <> " & CSQ(xCustNo)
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
    ''' Returns True when the Province table holds this code, and False when it does not or the
    ''' query throws.
    ''' </summary>
    Friend Function Exist_ProvCode(ByVal xProvCode As String) As Boolean
        Try
            ' The code is compared exactly, so a part of a code does not count as existing.
            cmdText = " SELECT COUNT(ProvCode) FROM Province WHERE ProvCode = " & CSQ(xProvCode)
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
End Class
