' Stores and reads customer branch addresses in the CustomerAddress table and one-time customer
' addresses in CustOneTime, and checks or looks up codes in the Province and Amphur tables. Every
' method writes its SQL into the inherited cmdText and then calls Execute_NonQuery, Fill_DataSet,
' Execute_Reader or an Execute_Scalar helper, so the text and its call must stay paired and calls
' on one instance must not interleave. The _Import methods and EditCustAddr_CustomerNo report
' failure silently through ERR; most other methods show a message box or just return False. Option
' Compare Text makes string comparisons in this file's own code, such as the DB_DRIVER test,
' ignore letter case.
Option Compare Text

Public Class CustomerAddress
    Inherits Database

    ''' <summary>
    ''' Holds only the latest failure text. Nothing in this class resets it, so a stale message
    ''' survives a later success.
    ''' </summary>
    Private _ERR As String
    ''' <summary>
    ''' Filled by the import methods when they fail. Callers clear it by assigning "" before each
    ''' row.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            _ERR = value
        End Set
    End Property

#Region " CustomerAddress_record type structure "

    Public Structure AddrType
        Public IsRecord As Boolean
        Public CustNo As String
        Public BranchNo As String
        Public BranchName As String
        Public Addr1 As String
        Public Addr2 As String
        Public Tumbol As String
        Public AmphurCode As String
        Public ProvCode As String
        Public Postcode As String
        Public Phone As String

        Friend CompanyID As String
        Friend SalesNo As String
        Friend DocNo As String
        Friend CustName As String
        Friend TaxID As String
        Friend TaxBranchID As String
    End Structure

#End Region

#Region " CustomerAddress methods "

    ''' <summary>
    ''' Inserts one address row and returns True whenever Execute_NonQuery throws nothing, without
    ''' checking the row count. Only CustNo is trimmed; BranchNo and the other values are stored as
    ''' given. A Nothing CustNo makes Trim throw, which lands in the Catch and shows the error box.
    ''' </summary>
    Public Function SaveCustomerAddress(ByVal record As AddrType) As Boolean
        Try
            cmdText = " INSERT INTO CustomerAddress(CustNo, BranchNo, BranchName, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode, Phone)"
            cmdText += " VALUES("
            cmdText += CSQ(record.CustNo.Trim)
            cmdText += ", " & CSQ(record.BranchNo)
            cmdText += ", " & CSQ(record.BranchName)
            cmdText += ", " & CSQ(record.Addr1)
            cmdText += ", " & CSQ(record.Addr2)
            cmdText += ", " & CSQ(record.Tumbol)
            cmdText += ", " & CSQ(record.AmphurCode)
            cmdText += ", " & CSQ(record.ProvCode)
            cmdText += ", " & CSQ(record.Postcode)
            cmdText += ", " & CSQ(record.Phone)
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show("Could not add new record to CustomerAddress!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the same INSERT as SaveCustomerAddress but shows no dialog. True needs at least one
    ''' affected row. Zero rows puts _ERR_MSG into ERR, and an exception puts its message there.
    ''' </summary>
    Public Function SaveCustomerAddress_Import(ByVal record As AddrType) As Boolean
        Try
            cmdText = " INSERT INTO CustomerAddress(CustNo, BranchNo, BranchName, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode, Phone)"
            cmdText += " VALUES("
            cmdText += CSQ(record.CustNo.Trim)
            cmdText += ", " & CSQ(record.BranchNo)
            cmdText += ", " & CSQ(record.BranchName)
            cmdText += ", " & CSQ(record.Addr1)
            cmdText += ", " & CSQ(record.Addr2)
            cmdText += ", " & CSQ(record.Tumbol)
            cmdText += ", " & CSQ(record.AmphurCode)
            cmdText += ", " & CSQ(record.ProvCode)
            cmdText += ", " & CSQ(record.Postcode)
            cmdText += ", " & CSQ(record.Phone)
            cmdText += ")"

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
    ''' Rewrites every column except the key pair CustNo and BranchNo. The stored value is trimmed
    ''' by RTRIM and the argument by Trim, so a stored 'C001  ' matches an argument ' C001 ', but a
    ''' stored value with leading spaces would not match. False covers both "no matching row" and an
    ''' exception, with no dialog and no ERR, so callers cannot tell the two apart.
    ''' </summary>
    Public Function UpdateCustomerAddress(ByVal record As AddrType) As Boolean
        Try
            cmdText = " UPDATE CustomerAddress SET"
            cmdText += " BranchName = " & CSQ(record.BranchName)
            cmdText += ", Addr1 = " & CSQ(record.Addr1)
            cmdText += ", Addr2 = " & CSQ(record.Addr2)
            cmdText += ", Tumbol = " & CSQ(record.Tumbol)
            cmdText += ", AmphurCode = " & CSQ(record.AmphurCode)
            cmdText += ", ProvCode = " & CSQ(record.ProvCode)
            cmdText += ", Postcode = " & CSQ(record.Postcode)
            cmdText += ", Phone = " & CSQ(record.Phone)
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(record.CustNo.Trim)
            cmdText += " AND RTRIM(BranchNo) = " & CSQ(record.BranchNo.Trim)

            recordAffect = Execute_NonQuery()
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
    ''' Updates the one-time customer row keyed by SalesNo and DocNo rather than a customer branch.
    ''' The arguments are trimmed here, but the columns are compared as stored, with no RTRIM. Phone
    ''' goes to the Tel column, and BranchName is not written. CustName, TaxID and TaxBranchID,
    ''' which CustomerAddress lacks, are written. Returns True only when a row changed.
    ''' </summary>
    Public Function UpdateCustomerAddress_OneTime(ByVal record As AddrType) As Boolean
        Try
            cmdText = " UPDATE CustOneTime SET"
            cmdText += "  Addr1 = " & CSQ(record.Addr1)
            cmdText += ", Addr2 = " & CSQ(record.Addr2)
            cmdText += ", Tumbol = " & CSQ(record.Tumbol)
            cmdText += ", AmphurCode = " & CSQ(record.AmphurCode)
            cmdText += ", ProvCode = " & CSQ(record.ProvCode)
            cmdText += ", Postcode = " & CSQ(record.Postcode)
            cmdText += ", Tel = " & CSQ(record.Phone)
            cmdText += ", CustName = " & CSQ(record.CustName)
            cmdText += ", TaxID = " & CSQ(record.TaxID)
            cmdText += ", TaxBranchID = " & CSQ(record.TaxBranchID)
            cmdText += " WHERE SalesNo = " & CSQ(record.SalesNo.Trim)
            cmdText += " AND DocNo = " & CSQ(record.DocNo.Trim)

            recordAffect = Execute_NonQuery()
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
    ''' Runs the same UPDATE as UpdateCustomerAddress, but on zero rows ERR gets _ERR_MSG and on an
    ''' exception it gets the exception text.
    ''' </summary>
    Public Function UpdateCustomerAddress_Import(ByVal record As AddrType) As Boolean
        Try
            cmdText = " UPDATE CustomerAddress SET"
            cmdText += " BranchName = " & CSQ(record.BranchName)
            cmdText += ", Addr1 = " & CSQ(record.Addr1)
            cmdText += ", Addr2 = " & CSQ(record.Addr2)
            cmdText += ", Tumbol = " & CSQ(record.Tumbol)
            cmdText += ", AmphurCode = " & CSQ(record.AmphurCode)
            cmdText += ", ProvCode = " & CSQ(record.ProvCode)
            cmdText += ", Postcode = " & CSQ(record.Postcode)
            cmdText += ", Phone = " & CSQ(record.Phone)
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(record.CustNo.Trim)
            cmdText += " AND RTRIM(BranchNo) = " & CSQ(record.BranchNo.Trim)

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
    ''' Deletes one branch of a customer without a dialog. True is returned even when no row
    ''' matched; only an exception gives False, with its text in ERR.
    ''' </summary>
    Public Function DeleteCustomerAddress_Import(ByVal iCustNo As String, ByVal iBranchNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerAddress"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND RTRIM(BranchNo) = " & CSQ(iBranchNo.Trim)

            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            _ERR = ex.Message
            DeleteCustomerAddress_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Removes every branch address of the customer at once. True means only that no exception
    ''' occurred, not that any rows existed.
    ''' </summary>
    Public Function DeleteCustomerAddress(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerAddress"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)

            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of CustomerAddress!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteCustomerAddress = False
        End Try
    End Function

    ''' <summary>
    ''' Returns a Short. On success, the Return True inside the Try converts to -1. On an exception,
    ''' the function value is set to 0, and the Return after the Try hands back -CBool(0), which is
    ''' 0. So callers should test for nonzero, not for 1.
    ''' </summary>
    Public Function DeleteCustomerAddress(ByVal iCustNo As String, ByVal iBranchNo As String) As Short
        Try
            cmdText = "DELETE FROM CustomerAddress"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND RTRIM(BranchNo) = " & CSQ(iBranchNo.Trim)

            recordAffect = Execute_NonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of CustomerAddress!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteCustomerAddress = False
        End Try
        Return -CBool(DeleteCustomerAddress)
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet under the table name CustomerAddress and returns that same
    ''' object, so the argument and the result are one DataSet. On an error the dialog is shown and
    ''' the DataSet is returned with no further change.
    ''' </summary>
    Public Function SelectCustomerAddress(ByVal dsDetail As DataSet, ByVal iCustNo As String) As DataSet
        Try
            cmdText = " SELECT CustNo, BranchNo, BranchName, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode ,Phone"
            cmdText += " FROM CustomerAddress"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " ORDER BY CustNo, BranchNo"

            Fill_DataSet(dsDetail, "CustomerAddress")
        Catch ex As Exception
            MessageBox.Show("Could not read CustomerAddress data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsDetail
    End Function

    ''' <summary>
    ''' Works like SelectCustomerAddress, but replaces the separate address parts with one Address
    ''' column that also carries the district and province names.
    ''' </summary>
    Public Function SelectCustomerAddress_Show(ByVal dsDetail As DataSet, ByVal iCustNo As String) As DataSet
        Try
            cmdText = " SELECT C.CustNo, C.BranchNo, C.BranchName, C.AmphurCode, C.ProvCode"
            ' The MySQL form uses CONCAT and the other form uses the + operator. Under Option
            ' Compare Text the driver name matches in any letter case. In both forms a NULL part
            ' makes the whole Address NULL.
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText += " ,CONCAT(C.Addr1, ' ', C.Addr2, ' ', C.Tumbol, ' ', A.AmphurDesc, ' ', P.ProvDesc, ' ', C.Postcode) AS Address"
            Else
                cmdText += " ,(C.Addr1 + ' ' + C.Addr2 + ' ' + C.Tumbol + ' ' + A.AmphurDesc + ' ' + P.ProvDesc + ' ' + C.Postcode) AS Address"
            End If
            cmdText += " ,C.Phone"
            cmdText += " FROM CustomerAddress C"
            cmdText += " LEFT OUTER JOIN Amphur A ON C.AmphurCode = A.AmphurCode"
            cmdText += " AND C.ProvCode = A.ProvCode"
            ' The province is joined through A.ProvCode, not C.ProvCode. So when the amphur row is
            ' not found, ProvDesc is NULL as well, and the Address becomes NULL with it.
            cmdText += " LEFT OUTER JOIN Province P ON A.ProvCode = P.ProvCode"
            cmdText += " WHERE RTRIM(C.CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " ORDER BY C.CustNo, C.BranchNo"

            Fill_DataSet(dsDetail, "CustomerAddress")
        Catch ex As Exception
            MessageBox.Show("Could not read CustomerAddress data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsDetail
    End Function

    ''' <summary>
    ''' Reads one branch address by trimmed key, using only the first matching row. The row is read
    ''' only when LANRERO.Use_Connection_Type is ODBC. For any other type the result keeps its
    ''' defaults: IsRecord False, and CustNo and BranchNo Nothing.
    ''' </summary>
    Public Function GetCustomerAddress(ByVal iCustNo As String, ByVal iBranchNo As String) As AddrType
        Dim oReturn As New AddrType

        Try
            cmdText = " SELECT CustNo, BranchNo, BranchName, Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode ,Phone"
            cmdText += " FROM CustomerAddress"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND RTRIM(BranchNo) = " & CSQ(iBranchNo.Trim)

            Execute_Reader()

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read = True Then
                        oReturn.IsRecord = True
                        ' CustNo and BranchNo come back exactly as passed, neither trimmed nor as
                        ' stored. Convert.ToString turns a DBNull column into an empty string.
                        oReturn.CustNo = iCustNo
                        oReturn.BranchNo = iBranchNo
                        oReturn.BranchName = Convert.ToString(Odbc_Dr("BranchName"))
                        oReturn.Addr1 = Convert.ToString(Odbc_Dr("Addr1"))
                        oReturn.Addr2 = Convert.ToString(Odbc_Dr("Addr2"))
                        oReturn.Tumbol = Convert.ToString(Odbc_Dr("Tumbol"))
                        oReturn.AmphurCode = Convert.ToString(Odbc_Dr("AmphurCode"))
                        oReturn.ProvCode = Convert.ToString(Odbc_Dr("ProvCode"))
                        oReturn.Postcode = Convert.ToString(Odbc_Dr("Postcode"))
                        oReturn.Phone = Convert.ToString(Odbc_Dr("Phone"))
                    Else
                        oReturn.IsRecord = False
                        oReturn.CustNo = iCustNo
                        oReturn.BranchNo = iBranchNo
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            ' After an exception the dialog is shown and the partly filled oReturn is still
            ' returned. IsRecord is False or True depending on whether the failure came before or
            ' after it was set.
            MessageBox.Show(ex.Message, "GetCustomerAddress", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

        Return oReturn
    End Function

    ''' <summary>
    ''' Reads the one-time customer address for a sales document. Unlike
    ''' UpdateCustomerAddress_OneTime, this method does not trim SalesNo and DocNo, so padded
    ''' arguments can miss a row that the update would reach. The Tel column fills Phone.
    ''' </summary>
    Public Function GetCustomerAddress_OneTime(ByVal iSalesNo As String, ByVal iDocNo As String) As AddrType
        Dim oReturn As New AddrType

        Try
            cmdText = " SELECT CustName,Addr1, Addr2, Tumbol, AmphurCode, ProvCode, Postcode ,Tel, TaxID, TaxBranchID"
            cmdText += " FROM CustOneTime"
            cmdText += " WHERE SalesNo = " & CSQ(iSalesNo)
            cmdText += " AND DocNo = " & CSQ(iDocNo)

            Execute_Reader()

            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read = True Then
                        oReturn.IsRecord = True
                        oReturn.CustName = CV.String(Odbc_Dr("CustName"))
                        oReturn.Addr1 = Convert.ToString(Odbc_Dr("Addr1"))
                        oReturn.Addr2 = Convert.ToString(Odbc_Dr("Addr2"))
                        oReturn.Tumbol = Convert.ToString(Odbc_Dr("Tumbol"))
                        oReturn.AmphurCode = Convert.ToString(Odbc_Dr("AmphurCode"))
                        oReturn.ProvCode = Convert.ToString(Odbc_Dr("ProvCode"))
                        oReturn.Postcode = Convert.ToString(Odbc_Dr("Postcode"))
                        oReturn.Phone = Convert.ToString(Odbc_Dr("Tel"))
                        oReturn.TaxID = Convert.ToString(Odbc_Dr("TaxID"))
                        oReturn.TaxBranchID = Convert.ToString(Odbc_Dr("TaxBranchID"))
                    Else
                        oReturn.IsRecord = False
                    End If
                    Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetCustomerAddress", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try

        Return oReturn
    End Function

    ''' <summary>
    ''' Returns a new DataSet whose CustAddr table lists every branch of the customer, ordered by
    ''' BranchNo. It compares CustNo exactly, without trimming, and selects Addr3, which the insert
    ''' and update methods here never write. On an error the dialog is shown and the DataSet is
    ''' still returned.
    ''' </summary>
    Public Function GetAddr(ByVal iCustNo As String) As DataSet
        Dim dsDetail As New DataSet

        Try
            cmdText = "SELECT CustNo, BranchNo, BranchName, Addr1, Addr2, Addr3, Postcode"
            cmdText += " FROM CustomerAddress"
            cmdText += " WHERE CustNo = " & CSQ(iCustNo)
            cmdText += " ORDER BY BranchNo"

            Fill_DataSet(dsDetail, "CustAddr")

        Catch ex As Exception
            MessageBox.Show("Could not read CustomerAddress data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsDetail
    End Function

    ''' <summary>
    ''' Runs the same query narrowed to one branch, with both keys compared exactly.
    ''' </summary>
    Public Function GetAddr(ByVal iCustNo As String, ByVal iBranchNo As String) As DataSet
        Dim dsDetail As New DataSet

        Try
            cmdText = "SELECT CustNo, BranchNo, BranchName, Addr1, Addr2, Addr3, Postcode"
            cmdText += " FROM CustomerAddress"
            cmdText += " WHERE CustNo = " & CSQ(iCustNo)
            cmdText += " AND BranchNo = " & CSQ(iBranchNo)

            Fill_DataSet(dsDetail, "CustAddr")

        Catch ex As Exception
            MessageBox.Show("Could not read CustomerAddress data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return dsDetail
    End Function

    ''' <summary>
    ''' Joins Addr1, Addr2, Addr3 and Postcode with spaces into one string, using CONCAT for MySQL
    ''' and + otherwise. Result starts empty, so after an exception the caller gets empty text once
    ''' the dialog closes.
    ''' </summary>
    Public Function GetAddrByCustByBranch(ByVal iCustNo As String, ByVal iBranchNo As String) As String
        Dim Result As String = ""

        Try
            If DB_DRIVER = "MySQL ODBC" Then
                cmdText = "SELECT CONCAT(Addr1, ' ', Addr2, ' ', Addr3, ' ', Postcode) as Addr"
            Else
                cmdText = "SELECT (Addr1 + ' ' + Addr2  + ' ' + Addr3 + ' ' + Postcode)as Addr"
            End If
            cmdText += " FROM CustomerAddress"
            cmdText += " WHERE CustNo = " & CSQ(iCustNo)
            cmdText += " AND BranchNo = " & CSQ(iBranchNo)
            Result = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read CustomerAddress data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Moves every address row from one customer number to another. It returns the number of rows
    ''' that Execute_NonQuery reported, or 0 when the update fails.
    ''' </summary>
    Public Function EditCustAddr_CustomerNo(ByVal OldCustNo As String, ByVal NewCustNo As String) As Short
        Try
            cmdText = "UPDATE CustomerAddress SET "
            cmdText += " CustNo  = " & CSQ(NewCustNo)
            cmdText += " WHERE CustNo = " & CSQ(OldCustNo)
            recordAffect = Execute_NonQuery()

        Catch ex As Exception
            _ERR = ex.Message
            ' Forcing 0 makes the return value show the failure, while the text is kept in ERR.
            recordAffect = 0
        End Try

        ' CShort sits outside the Try, so a count above 32767 raises OverflowException to the
        ' caller.
        Return CShort(recordAffect)
    End Function

#End Region

    ''' <summary>
    ''' The code is compared exactly, so "1" does not match "10" or "21".
    ''' </summary>
    Friend Function Exist_ProvCode(ByVal xProvCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ProvCode) FROM Province WHERE ProvCode = " & CSQ(xProvCode)
            ' Any count above zero means found. An exception also returns False, so a database
            ' error reads the same as an unknown code.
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

    Friend Function Exist_AmphurCode(ByVal xAmphurCode As String) As Boolean
        Try
            ' LIKE is used with no wildcards added, so it acts as equality unless xAmphurCode
            ' itself holds % or _, which then match as patterns. The province is not checked, so a
            ' code present in any province counts.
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
    ''' Both codes are compared exactly, so a short code does not match longer ones.
    ''' </summary>
    Friend Function Exist_AmphurCode(ByVal xAmphurCode As String, ByVal xProvCode As String) As Boolean
        Try
            ' Unlike the one-argument form, a code counts only when it is paired with the given
            ' province.
            cmdText = " SELECT COUNT(AmphurCode) FROM Amphur WHERE AmphurCode = " & CSQ(xAmphurCode) & " AND ProvCode = " & CSQ(xProvCode)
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

    Friend Function Get_ProvCode_by_ProvDesc(ByVal xProvDesc As String) As String
        Try
            ' Matches any province whose name contains xProvDesc, so a name that is part of
            ' another name can match several rows, and no ORDER BY decides which code comes back.
            ' An exception yields an empty string.
            cmdText = " SELECT ProvCode FROM Province WHERE ProvDesc LIKE " & CSQ("%" & xProvDesc & "%")
            Get_ProvCode_by_ProvDesc = Execute_Scalar_String()
        Catch ex As Exception
            Get_ProvCode_by_ProvDesc = ""
        End Try
    End Function

    Friend Function Get_AmphurCode_by_AmphurDesc(ByVal xAmphurDesc As String) As String
        Try
            ' Matches names as substrings across all provinces, so a district name used in more
            ' than one province can return any of their codes. The overload below narrows the
            ' search by ProvCode.
            cmdText = " SELECT AmphurCode FROM Amphur WHERE AmphurDesc LIKE " & CSQ("%" & xAmphurDesc & "%")
            Get_AmphurCode_by_AmphurDesc = Execute_Scalar_String()
        Catch ex As Exception
            Get_AmphurCode_by_AmphurDesc = ""
        End Try
    End Function

    ''' <summary>
    ''' Narrows the name search, a substring match, to the province whose code is xProvCode.
    ''' </summary>
    Friend Function Get_AmphurCode_by_AmphurDesc(ByVal xAmphurDesc As String, ByVal xProvCode As String) As String
        Try
            cmdText = " SELECT AmphurCode FROM Amphur WHERE AmphurDesc LIKE " & CSQ("%" & xAmphurDesc & "%") & " AND ProvCode = " & CSQ(xProvCode)
            Get_AmphurCode_by_AmphurDesc = Execute_Scalar_String()
        Catch ex As Exception
            ' An exception gives an empty string, the same failure result as the other lookups.
            Get_AmphurCode_by_AmphurDesc = ""
        End Try
    End Function
End Class
