Option Compare Text

Partial Public Class Customer
    Inherits Database

#Region "Save CustomerPromotion - PriceList"
    ''' <summary>
    ''' Inserts a fixed price-list row for one customer: DiscSeq is the literal 'PriceList',
    ''' DiscPromByItem1 is 'PRL', and DiscPromByItem2 and DiscPromByItem3 get 'PREMIUM' and
    ''' 'SP_PRODUCT'. Columns not listed take whatever the table gives them on insert. Returns True
    ''' only when the insert reports at least one affected row.
    ''' </summary>
    Public Function SaveCustomerPromotion_PriceList(ByVal iCustNo As String, ByVal iPriceListNo As String) As Boolean
        Try
            cmdText = "insert into CustomerPromotion (CustNo,DiscSeq,PriceListNo,DiscPromByItem1,DiscPromByItem2,DiscPromByItem3) values "
            cmdText += " (" & CSQ(iCustNo)
            cmdText += " ,'PriceList'"
            cmdText += " ," & CSQ(iPriceListNo)
            cmdText += " ,'PRL'"
            cmdText += " ,'PREMIUM'"
            cmdText += " ,'SP_PRODUCT')"

            ' recordAffect is shared by every method of this class, so the next statement run
            ' through this object overwrites this count.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            End If
            ' When no row is reported, the inherited _ERR_MSG is copied into _ERR for the caller
            ' to read; on an exception the exception text goes into _ERR instead.
            _ERR = _ERR_MSG
            Return False
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "GetCustomerPromotion"
    ''' <summary>
    ''' Looks up one customer's promotion row of a given type, e.g. ("C001 ", "PRL") finds that
    ''' customer's price-list row. The result is never Nothing: with no match, IsRecord is False and
    ''' only CustNo is set, and after an exception the message box is shown and the object is
    ''' returned with whatever was filled so far.
    ''' </summary>
    Public Function GetCustomerPromotion(ByVal iCustNo As String, ByVal PromotionType As String) As CustomerPromotion
        Dim rCustomerPromotion As New CustomerPromotion
        Try
            cmdText = " SELECT CustNo,DiscSeq,PriceListNo,DiscPromByItem1,DiscPromByItem2,DiscPromByItem3,DiscPromByGroup1,DiscPromByGroup2,DiscPromByGroup3"
            cmdText += " ,FreeItemPromByItem1,FreeItemPromByItem2,FreeItemPromByItem3,FreeItemPromByGroup1,FreeItemPromByGroup2,FreeItemPromByGroup3"
            cmdText += " ,DirectShipPromByItem1,DirectShipPromByItem2,DirectShipPromByItem3,DirectShipPromByGroup1,DirectShipPromByGroup2,DirectShipPromByGroup3"
            cmdText += " FROM CustomerPromotion"
            ' RTRIM on the column and Trim on the argument make trailing spaces irrelevant on both
            ' sides, so "C001" and "C001  " find the same row.
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND DiscPromByItem1 = " & CSQ(PromotionType)

            Execute_Reader()

            ' Fields are copied only when Use_Connection_Type is "ODBC" (any case); for any other
            ' value, nothing is read into the object before it is returned.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    ' Only the first matching row is used; any further rows with the same customer
                    ' and type are ignored.
                    If Odbc_Dr.Read = True Then
                        rCustomerPromotion.IsRecord = True
                        ' CustNo comes from the untrimmed argument, not from the column, so the
                        ' caller gets back exactly what it passed in.
                        rCustomerPromotion.CustNo = iCustNo
                        rCustomerPromotion.DiscSeq = CV.String(Odbc_Dr("DiscSeq"))
                        rCustomerPromotion.PriceListNo = CV.String(Odbc_Dr("PriceListNo"))
                        rCustomerPromotion.DiscItem1 = CV.String(Odbc_Dr("DiscPromByItem1"))
                        rCustomerPromotion.DiscItem2 = CV.String(Odbc_Dr("DiscPromByItem2"))
                        rCustomerPromotion.DiscItem3 = CV.String(Odbc_Dr("DiscPromByItem3"))
                        rCustomerPromotion.DiscGroup1 = CV.String(Odbc_Dr("DiscPromByGroup1"))
                        rCustomerPromotion.DiscGroup2 = CV.String(Odbc_Dr("DiscPromByGroup2"))
                        rCustomerPromotion.DiscGroup3 = CV.String(Odbc_Dr("DiscPromByGroup3"))
                        rCustomerPromotion.FreeItem1 = CV.String(Odbc_Dr("FreeItemPromByItem1"))
                        rCustomerPromotion.FreeItem2 = CV.String(Odbc_Dr("FreeItemPromByItem2"))
                        rCustomerPromotion.FreeItem3 = CV.String(Odbc_Dr("FreeItemPromByItem3"))
                        rCustomerPromotion.FreeGroup1 = CV.String(Odbc_Dr("FreeItemPromByGroup1"))
                        rCustomerPromotion.FreeGroup2 = CV.String(Odbc_Dr("FreeItemPromByGroup2"))
                        rCustomerPromotion.FreeGroup3 = CV.String(Odbc_Dr("FreeItemPromByGroup3"))
                        rCustomerPromotion.DirectShipItem1 = CV.String(Odbc_Dr("DirectShipPromByItem1"))
                        rCustomerPromotion.DirectShipItem2 = CV.String(Odbc_Dr("DirectShipPromByItem2"))
                        rCustomerPromotion.DirectShipItem3 = CV.String(Odbc_Dr("DirectShipPromByItem3"))
                        rCustomerPromotion.DirectShipGroup1 = CV.String(Odbc_Dr("DirectShipPromByGroup1"))
                        rCustomerPromotion.DirectShipGroup2 = CV.String(Odbc_Dr("DirectShipPromByGroup2"))
                        rCustomerPromotion.DirectShipGroup3 = CV.String(Odbc_Dr("DirectShipPromByGroup3"))
                    Else
                        rCustomerPromotion.IsRecord = False
                        rCustomerPromotion.CustNo = iCustNo
                    End If
                    ' The reader is closed in both the found and the not-found branch.
                    Odbc_Dr.Close()
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetCustomerPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return rCustomerPromotion
    End Function
#End Region

#Region "Save Customer Promotion"
    ''' <summary>
    ''' Inserts one row with all twenty-one columns taken from rCustProm; only CustNo is trimmed.
    ''' The method returns True whenever no exception occurs, even if zero rows were reported. The
    ''' SQL text is logged as an added record only when at least one row was inserted.
    ''' </summary>
    Public Function SaveCustomerPromotion(ByVal rCustProm As CustomerPromotion) As Boolean
        Try
            cmdText = " INSERT INTO CustomerPromotion(CustNo,DiscSeq,PriceListNo"
            cmdText += " ,DiscPromByItem1,DiscPromByItem2,DiscPromByItem3,DiscPromByGroup1,DiscPromByGroup2,DiscPromByGroup3"
            cmdText += " ,FreeItemPromByItem1,FreeItemPromByItem2,FreeItemPromByItem3,FreeItemPromByGroup1,FreeItemPromByGroup2,FreeItemPromByGroup3"
            cmdText += " ,DirectShipPromByItem1,DirectShipPromByItem2,DirectShipPromByItem3,DirectShipPromByGroup1,DirectShipPromByGroup2,DirectShipPromByGroup3"
            cmdText += ")"
            cmdText += " VALUES("
            ' If CustNo is Nothing, Trim throws, and the Catch shows the message box and returns
            ' False.
            cmdText += " " & CSQ(rCustProm.CustNo.Trim)
            cmdText += "," & CSQ(rCustProm.DiscSeq)
            cmdText += "," & CSQ(rCustProm.PriceListNo)
            cmdText += "," & CSQ(rCustProm.DiscItem1)
            cmdText += "," & CSQ(rCustProm.DiscItem2)
            cmdText += "," & CSQ(rCustProm.DiscItem3)
            cmdText += "," & CSQ(rCustProm.DiscGroup1)
            cmdText += "," & CSQ(rCustProm.DiscGroup2)
            cmdText += "," & CSQ(rCustProm.DiscGroup3)
            cmdText += "," & CSQ(rCustProm.FreeItem1)
            cmdText += "," & CSQ(rCustProm.FreeItem2)
            cmdText += "," & CSQ(rCustProm.FreeItem3)
            cmdText += "," & CSQ(rCustProm.FreeGroup1)
            cmdText += "," & CSQ(rCustProm.FreeGroup2)
            cmdText += "," & CSQ(rCustProm.FreeGroup3)
            cmdText += "," & CSQ(rCustProm.DirectShipItem1)
            cmdText += "," & CSQ(rCustProm.DirectShipItem2)
            cmdText += "," & CSQ(rCustProm.DirectShipItem3)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup1)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup2)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup3)
            cmdText += ")"

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                ' The logged text is the exact statement just executed, because cmdText still
                ' holds it at this point.
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, enuLogStatus.ExecuteSQL, enuLogAction.Add_New_Record, enuLogAction.None, enuLogAction.None, enuLogAction.None)

            End If

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SaveCustomerPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Builds the same insert as SaveCustomerPromotion, but writes no log and shows no message. It
    ''' returns True only when a row was reported inserted, so a zero count and an exception both
    ''' come back as a plain False.
    ''' </summary>
    Public Function SaveCustomerPromotion_Import(ByVal rCustProm As CustomerPromotion) As Boolean
        Try
            cmdText = " INSERT INTO CustomerPromotion(CustNo,DiscSeq,PriceListNo"
            cmdText += " ,DiscPromByItem1,DiscPromByItem2,DiscPromByItem3,DiscPromByGroup1,DiscPromByGroup2,DiscPromByGroup3"
            cmdText += " ,FreeItemPromByItem1,FreeItemPromByItem2,FreeItemPromByItem3,FreeItemPromByGroup1,FreeItemPromByGroup2,FreeItemPromByGroup3"
            cmdText += " ,DirectShipPromByItem1,DirectShipPromByItem2,DirectShipPromByItem3,DirectShipPromByGroup1,DirectShipPromByGroup2,DirectShipPromByGroup3"
            cmdText += ")"
            cmdText += " VALUES("
            cmdText += " " & CSQ(rCustProm.CustNo.Trim)
            cmdText += "," & CSQ(rCustProm.DiscSeq)
            cmdText += "," & CSQ(rCustProm.PriceListNo)
            cmdText += "," & CSQ(rCustProm.DiscItem1)
            cmdText += "," & CSQ(rCustProm.DiscItem2)
            cmdText += "," & CSQ(rCustProm.DiscItem3)
            cmdText += "," & CSQ(rCustProm.DiscGroup1)
            cmdText += "," & CSQ(rCustProm.DiscGroup2)
            cmdText += "," & CSQ(rCustProm.DiscGroup3)
            cmdText += "," & CSQ(rCustProm.FreeItem1)
            cmdText += "," & CSQ(rCustProm.FreeItem2)
            cmdText += "," & CSQ(rCustProm.FreeItem3)
            cmdText += "," & CSQ(rCustProm.FreeGroup1)
            cmdText += "," & CSQ(rCustProm.FreeGroup2)
            cmdText += "," & CSQ(rCustProm.FreeGroup3)
            cmdText += "," & CSQ(rCustProm.DirectShipItem1)
            cmdText += "," & CSQ(rCustProm.DirectShipItem2)
            cmdText += "," & CSQ(rCustProm.DirectShipItem3)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup1)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup2)
            cmdText += "," & CSQ(rCustProm.DirectShipGroup3)
            cmdText += ")"

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Return False

        End Try

    End Function
#End Region

#Region "Update Customer Promotion"
    ''' <summary>
    ''' Overwrites every promotion column of the rows matched by trimmed CustNo and DiscPromByItem1,
    ''' both taken from rCustProm. Because DiscItem1 is also in the WHERE clause, a row cannot be
    ''' changed to a different type this way. If the customer has no row of that type, nothing
    ''' changes, yet True is still returned; logging happens only when a row was updated.
    ''' </summary>
    Public Function UpdateCustomerPromotion(ByVal rCustProm As CustomerPromotion) As Boolean
        Try
            cmdText = " UPDATE CustomerPromotion SET"
            cmdText += " DiscSeq = " & CSQ(rCustProm.DiscSeq)
            cmdText += ",PriceListNo = " & CSQ(rCustProm.PriceListNo)
            cmdText += ",DiscPromByItem1 = " & CSQ(rCustProm.DiscItem1)
            cmdText += ",DiscPromByItem2 = " & CSQ(rCustProm.DiscItem2)
            cmdText += ",DiscPromByItem3 = " & CSQ(rCustProm.DiscItem3)
            cmdText += ",DiscPromByGroup1 = " & CSQ(rCustProm.DiscGroup1)
            cmdText += ",DiscPromByGroup2 = " & CSQ(rCustProm.DiscGroup2)
            cmdText += ",DiscPromByGroup3 = " & CSQ(rCustProm.DiscGroup3)
            cmdText += ",FreeItemPromByItem1 = " & CSQ(rCustProm.FreeItem1)
            cmdText += ",FreeItemPromByItem2 = " & CSQ(rCustProm.FreeItem2)
            cmdText += ",FreeItemPromByItem3 = " & CSQ(rCustProm.FreeItem3)
            cmdText += ",FreeItemPromByGroup1 = " & CSQ(rCustProm.FreeGroup1)
            cmdText += ",FreeItemPromByGroup2 = " & CSQ(rCustProm.FreeGroup2)
            cmdText += ",FreeItemPromByGroup3 = " & CSQ(rCustProm.FreeGroup3)
            cmdText += ",DirectShipPromByItem1 = " & CSQ(rCustProm.DirectShipItem1)
            cmdText += ",DirectShipPromByItem2 = " & CSQ(rCustProm.DirectShipItem2)
            cmdText += ",DirectShipPromByItem3 = " & CSQ(rCustProm.DirectShipItem3)
            cmdText += ",DirectShipPromByGroup1 = " & CSQ(rCustProm.DirectShipGroup1)
            cmdText += ",DirectShipPromByGroup2 = " & CSQ(rCustProm.DirectShipGroup2)
            cmdText += ",DirectShipPromByGroup3 = " & CSQ(rCustProm.DirectShipGroup3)
            ' If several rows share this customer and type, all of them receive the same values.
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(rCustProm.CustNo.Trim)
            cmdText += " AND DiscPromByItem1 = " & CSQ(rCustProm.DiscItem1)

            recordAffect = Execute_NonQuery()

            If recordAffect > 0 Then
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, enuLogStatus.ExecuteSQL, enuLogAction.None, enuLogAction.Update_A_Record, enuLogAction.None, enuLogAction.None)

            End If

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SaveCustomerPromotion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' As in UpdateCustomerPromotion, only the customer's row of this DiscItem1 type is updated,
    ''' but nothing is logged.
    ''' </summary>
    Public Function UpdateCustomerPromotion_Import(ByVal rCustProm As CustomerPromotion) As Boolean
        Try
            cmdText = " UPDATE CustomerPromotion SET"
            cmdText += " DiscSeq = " & CSQ(rCustProm.DiscSeq)
            cmdText += ",PriceListNo = " & CSQ(rCustProm.PriceListNo)
            cmdText += ",DiscPromByItem1 = " & CSQ(rCustProm.DiscItem1)
            cmdText += ",DiscPromByItem2 = " & CSQ(rCustProm.DiscItem2)
            cmdText += ",DiscPromByItem3 = " & CSQ(rCustProm.DiscItem3)
            cmdText += ",DiscPromByGroup1 = " & CSQ(rCustProm.DiscGroup1)
            cmdText += ",DiscPromByGroup2 = " & CSQ(rCustProm.DiscGroup2)
            cmdText += ",DiscPromByGroup3 = " & CSQ(rCustProm.DiscGroup3)
            cmdText += ",FreeItemPromByItem1 = " & CSQ(rCustProm.FreeItem1)
            cmdText += ",FreeItemPromByItem2 = " & CSQ(rCustProm.FreeItem2)
            cmdText += ",FreeItemPromByItem3 = " & CSQ(rCustProm.FreeItem3)
            cmdText += ",FreeItemPromByGroup1 = " & CSQ(rCustProm.FreeGroup1)
            cmdText += ",FreeItemPromByGroup2 = " & CSQ(rCustProm.FreeGroup2)
            cmdText += ",FreeItemPromByGroup3 = " & CSQ(rCustProm.FreeGroup3)
            cmdText += ",DirectShipPromByItem1 = " & CSQ(rCustProm.DirectShipItem1)
            cmdText += ",DirectShipPromByItem2 = " & CSQ(rCustProm.DirectShipItem2)
            cmdText += ",DirectShipPromByItem3 = " & CSQ(rCustProm.DirectShipItem3)
            cmdText += ",DirectShipPromByGroup1 = " & CSQ(rCustProm.DirectShipGroup1)
            cmdText += ",DirectShipPromByGroup2 = " & CSQ(rCustProm.DirectShipGroup2)
            cmdText += ",DirectShipPromByGroup3 = " & CSQ(rCustProm.DirectShipGroup3)
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(rCustProm.CustNo.Trim)
            cmdText += " AND DiscPromByItem1 = " & CSQ(rCustProm.DiscItem1)

            recordAffect = Execute_NonQuery()

            ' Unlike UpdateCustomerPromotion, a customer with no row of this type gives False
            ' here, as does any exception.
            If recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Adds a default price-list row ('PRL', DiscSeq 'PriceList', empty PriceListNo) for each
    ''' Customer whose Custno has no CustomerPromotion row of any type, and returns how many rows
    ''' were inserted. For example, with customers A, B and C where only B already has a row, two
    ''' rows are added and 2 is returned. If the statement throws, the count stays at the 0 set just
    ''' below.
    ''' </summary>
    Public Function UpdateCustomerPromotion_Import_All_Customer() As Integer
        Try
            recordAffect = 0
            cmdText = " insert into customerpromotion(CustNo,DiscPromByItem1,DiscSeq,PriceListNo)"
            ' Custno is compared as stored, without RTRIM, so here "C001" and "C001 " count as
            ' different customers.
            cmdText += " SELECT Custno,'PRL','PriceList','' FROM Customer WHERE Custno Not in (select Custno from customerpromotion)"

            recordAffect = Execute_NonQuery()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateCustomerPromotion_Import_All_Customer")

        End Try

        Return recordAffect
    End Function

#End Region

#Region "Delete Customer Promotion"
    ''' <summary>
    ''' Removes every row of CustomerPromotion, for all customers and all types.
    ''' </summary>
    Public Function DeleteCustomerPromtion() As Boolean
        Try
            cmdText = "DELETE FROM CustomerPromotion"

            recordAffect = Execute_NonQuery()

            ' Any non-negative count is success, so an already empty table still returns True;
            ' only a negative count from Execute_NonQuery gives False.
            If recordAffect >= 0 Then
                Return True
            End If

            Return False


        Catch ex As Exception
            MessageBox.Show(ex.Message, "DeleteCustomerPromtion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Deletes the bill-discount rows ('BLL') whose DiscSeq equals the argument, across all
    ''' customers. True means only that no exception occurred; the row count is not checked, so
    ''' deleting nothing also returns True.
    ''' </summary>
    Public Function DeleteCustomer_BillDiscount(ByVal DiscSeq As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerPromotion"
            cmdText += " WHERE DiscSeq = " & CSQ(DiscSeq)
            cmdText += " AND DiscPromByItem1 = 'BLL' "


            recordAffect = Execute_NonQuery()

            Return True


        Catch ex As Exception
            MessageBox.Show(ex.Message, "DeleteCustomerPromtion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes price-list rows ('PRL') for the given PriceListNo from every customer assigned to
    ''' it. PriceListNo is compared untrimmed here, while Select_CustomerPriceList trims it. As with
    ''' the other deletes, the result depends only on whether an exception occurred.
    ''' </summary>
    Public Function DeleteCustomer_PriceList_byNo(ByVal No As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerPromotion"
            cmdText += " WHERE PriceListNo = " & CSQ(No)
            cmdText += " AND DiscPromByItem1 = 'PRL' "


            recordAffect = Execute_NonQuery()

            Return True


        Catch ex As Exception
            MessageBox.Show(ex.Message, "DeleteCustomerPromtion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes only the given customer's price-list rows, ignoring trailing spaces on CustNo; that
    ''' customer's rows of other types remain. Returns True unless an exception occurs, including
    ''' when nothing matched.
    ''' </summary>
    Public Function DeleteCustomer_PriceList(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerPromotion"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)
            cmdText += " AND DiscPromByItem1 = 'PRL' "


            recordAffect = Execute_NonQuery()

            Return True


        Catch ex As Exception
            MessageBox.Show(ex.Message, "DeleteCustomerPromtion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' This overload removes all of one customer's rows, whatever their type. If the argument is
    ''' Nothing, Trim throws and the Catch returns False.
    ''' </summary>
    Public Function DeleteCustomerPromtion(ByVal iCustNo As String) As Boolean
        Try
            cmdText = "DELETE FROM CustomerPromotion"
            cmdText += " WHERE RTRIM(CustNo) = " & CSQ(iCustNo.Trim)

            recordAffect = Execute_NonQuery()

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "DeleteCustomerPromtion", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function
#End Region

#Region "Select Customer Promotion By PriceList"
    ''' <summary>
    ''' Fills the "Customer" table of the caller's DataSet with CustNo and CustName of the customers
    ''' whose promotion row points at the given price list, sorted by CustNo. Both the join and the
    ''' filter trim trailing spaces, so padded keys still match. A customer with two promotion rows
    ''' on the same list appears twice. The same DataSet instance is returned, even after an error.
    ''' </summary>
    Public Function Select_CustomerPriceList(ByVal dsCust As DataSet, ByVal iPriceListNo As String) As DataSet
        Try
            cmdText = " SELECT C.CustNo,C.CustName"
            cmdText += " FROM Customer C"
            cmdText += " INNER JOIN CustomerPromotion CP ON RTRIM(C.CustNo) = RTRIM(CP.CustNo)"
            cmdText += " WHERE RTRIM(CP.PriceListNo) = " & CSQ(iPriceListNo.Trim)
            cmdText += " ORDER BY C.CustNo"

            Fill_DataSet(dsCust, "Customer")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SA_Select_CustomerPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return dsCust

    End Function
#End Region

#Region "Exist Customer Promotion"
    ''' <summary>
    ''' Counts rows with this exact CustNo, compared without trimming, and reports True when the
    ''' customer has at least one row of any type. Exceptions are swallowed and returned as False,
    ''' so a failed query looks the same as a customer with no rows.
    ''' </summary>
    Friend Function Exist_CustomerPromotion(ByVal iCustNo As String) As Boolean
        Try
            cmdText = " SELECT COUNT(CustNo) FROM CustomerPromotion WHERE CustNo = " & CSQ(iCustNo)

            ' The count is stored in the shared recordAffect field, overwriting the value left by
            ' the previous statement.
            recordAffect = Execute_Scalar_Integer()

            If recordAffect > 0 Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Return False

        End Try

    End Function
#End Region

#Region "Filter Security - BranchCode"
    ''' <summary>
    ''' Adds a branch restriction to the caller's SQL text for users outside the four admin groups,
    ''' starting it with " WHERE" when WHERE_Condition is True and with " AND" otherwise. The text
    ''' is changed in place through ByRef and also returned. Admin groups, and users whose UserID or
    ''' EmpCode is blank, get the text back unchanged.
    ''' </summary>
    Friend Function Filter_Security_Branch1(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
        Try
            ' Trim lets " Admin " match the admin cases. The empty Case bodies are the path that
            ' leaves the text untouched.
            Select Case Login_Account.GroupID.ToLower.Trim

                Case "rbsadmin"
                Case "admin"
                Case "administrator"
                Case "administrators"
                Case Else
                    If Login_Account.UserID.Trim <> "" AndAlso Login_Account.EmpCode.Trim <> "" Then
                        If WHERE_Condition = True Then
                            icmdtext += " WHERE"
                        Else
                            icmdtext += " AND"
                        End If
                        ' Example: a user with EmpCode E01 in a non-admin group, with
                        ' WHERE_Condition False, turns "SELECT * FROM X WHERE A=1" into that text
                        ' followed by " AND BranchCode IN (SELECT DISTINCT BranchCode FROM
                        ' EmpOfBranch WHERE EmpCode = " plus CSQ("E01") and ")". The table being
                        ' queried therefore needs a BranchCode column.
                        icmdtext += " BranchCode IN (SELECT DISTINCT BranchCode FROM EmpOfBranch WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & ")"

                    End If

            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Filter_Security_Branch", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return icmdtext

    End Function
#End Region

#Region "Filter Security - OLD"
    ''' <summary>
    ''' Has the same structure as Filter_Security_Branch1, but limits SalesNo to the logged-in
    ''' employee and the employees whose ManagerNo is that employee, going one level down only. For
    ''' example, if E01 manages E05 and E05 manages E09, E01 sees the rows of E01 and E05 but not
    ''' those of E09.
    ''' </summary>
    Friend Function Filter_Security_Sales_OLD(ByRef icmdtext As String, ByVal WHERE_Condition As Boolean) As String
        Try
            Select Case Login_Account.GroupID.ToLower.Trim

                Case "rbsadmin"
                Case "admin"
                Case "administrator"
                Case "administrators"

                Case Else
                    If Login_Account.UserID.Trim <> "" AndAlso Login_Account.EmpCode.Trim <> "" Then
                        If WHERE_Condition = True Then
                            icmdtext += " WHERE"
                        Else
                            icmdtext += " AND"
                        End If
                        icmdtext += " SalesNo IN (SELECT DISTINCT EmpCode FROM Employee WHERE EmpCode = " & CSQ(Login_Account.EmpCode) & " OR ManagerNo = " & CSQ(Login_Account.EmpCode) & ")"
                    End If

            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Filter_Security_Sales", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return icmdtext

    End Function
#End Region

End Class
