' Reads and writes rows of the ShopType table, and reads approval data from DiscSeqHeader, through
' members inherited from Database. Each method builds its SQL into the shared cmdText field and
' then calls a parameterless Execute_NonQuery, Execute_Scalar_* or Fill_DataSet. So cmdText must
' be assigned just before each call, and two calls on one instance must not interleave. The
' interactive methods report failures in a message box and, when an insert, edit or delete touches
' rows, write an entry through LANRERO.Save_Log. The _Import methods show nothing and leave the
' failure text in _ERR. Option Compare Text makes string comparisons here case-insensitive,
' including the Select Case on the driver name.
Option Compare Text
Option Explicit On

''' <summary>
''' ShopType Class Module
''' </summary>
''' <remarks></remarks>
Public Class ShopType
    Inherits Database

#Region "ShopType Structure"
    ''' <summary>
    ''' ShopType structure
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure ShopTypeType
        ''' <summary>
        ''' One ShopType row. ShopTypeCode is the key used in every WHERE clause. The eighteen
        ''' promotion fields form three families (discount, free item, direct ship), and each family
        ''' has by-item and by-group slots numbered 1 to 3.
        ''' </summary>
        Public ShopTypeCode As String
        Public ShopTypeName As String
        Public DiscSeq As String
        Public DiscPromByItem1 As String
        Public DiscPromByItem2 As String
        Public DiscPromByItem3 As String
        Public DiscPromByGroup1 As String
        Public DiscPromByGroup2 As String
        Public DiscPromByGroup3 As String
        Public FreeItemPromByItem1 As String
        Public FreeItemPromByItem2 As String
        Public FreeItemPromByItem3 As String
        Public FreeItemPromByGroup1 As String
        Public FreeItemPromByGroup2 As String
        Public FreeItemPromByGroup3 As String
        Public DirectShipPromByItem1 As String
        Public DirectShipPromByItem2 As String
        Public DirectShipPromByItem3 As String
        Public DirectShipPromByGroup1 As String
        Public DirectShipPromByGroup2 As String
        Public DirectShipPromByGroup3 As String

        Friend CompanyID As String
    End Structure
#End Region 'ShopType Structure

#Region "Variables"
    '---Error Handling---
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal value As String)
            ' The setter ignores value and writes an empty string, so assigning anything through
            ' ERR clears the stored message.
            _ERR = ""
        End Set
    End Property
    ''' <summary>
    ''' Last error from the _Import methods: either an exception message or the base class's
    ''' _ERR_MSG when a statement touched no rows.
    ''' </summary>
    Private _ERR As String


#End Region 'Variables

    ''' <summary>
    ''' Specify Add ShopType
    ''' </summary>
    ''' <returns>1 : Success
    ''' <para>0 : Unsuccess</para></returns>
    ''' <remarks></remarks>
    Function AddShopType(ByVal record As ShopTypeType) As Short
        Try

            ' Writes all 21 columns in the same order as the column list. Each value is passed
            ' through CSQ before it is spliced into the statement text.
            cmdText = "INSERT INTO ShopType(ShopTypeCode, ShopTypeName, DiscSeq, DiscPromByItem1, DiscPromByItem2, DiscPromByItem3, DiscPromByGroup1, DiscPromByGroup2, DiscPromByGroup3, FreeItemPromByItem1, FreeItemPromByItem2, FreeItemPromByItem3, " & _
            "FreeItemPromByGroup1, FreeItemPromByGroup2, FreeItemPromByGroup3, DirectShipPromByItem1, DirectShipPromByItem2, DirectShipPromByItem3, DirectShipPromByGroup1, DirectShipPromByGroup2, DirectShipPromByGroup3) " & _
            "VALUES(" & CSQ(record.ShopTypeCode) & ", " & CSQ(record.ShopTypeName) & ", " & CSQ(record.DiscSeq) & ", " & _
                CSQ(record.DiscPromByItem1) & ", " & CSQ(record.DiscPromByItem2) & ", " & CSQ(record.DiscPromByItem3) & ", " & _
                CSQ(record.DiscPromByGroup1) & ", " & CSQ(record.DiscPromByGroup2) & ", " & CSQ(record.DiscPromByGroup3) & ", " & _
                CSQ(record.FreeItemPromByItem1) & ", " & CSQ(record.FreeItemPromByItem2) & ", " & CSQ(record.FreeItemPromByItem3) & ", " & _
                CSQ(record.FreeItemPromByGroup1) & ", " & CSQ(record.FreeItemPromByGroup2) & ", " & CSQ(record.FreeItemPromByGroup3) & ", " & _
                CSQ(record.DirectShipPromByItem1) & ", " & CSQ(record.DirectShipPromByItem2) & ", " & CSQ(record.DirectShipPromByItem3) & ", " & _
                CSQ(record.DirectShipPromByGroup1) & ", " & CSQ(record.DirectShipPromByGroup2) & ", " & CSQ(record.DirectShipPromByGroup3) & ")"

            ' recordAffect takes the row count from Execute_NonQuery and is also the return value,
            ' so a caller receives that count rather than a fixed 1.
            recordAffect = Execute_NonQuery()
            ' The log is written only when a row was inserted. The single 1 among the five numeric
            ' arguments sits in the second position here; edits use the third position and deletes
            ' the fourth.
            If recordAffect > 0 Then
                'Save Log 
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not add new record to shoptype!" & vbNewLine & ex.Message, "AddShopType", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Any exception from building or running the statement ends here, and the method
            ' returns 0 once the dialog is dismissed.
            recordAffect = 0
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Specify AddShopType_Import
    ''' </summary>
    ''' <param name="record"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddShopType_Import(ByVal record As ShopTypeType) As Boolean
        Try
            ' Same INSERT as AddShopType, but with no dialog and no log entry. The result is a
            ' Boolean, and the reason for a failure is left in _ERR for the caller to read.
            cmdText = "INSERT INTO ShopType(ShopTypeCode, ShopTypeName, DiscSeq, DiscPromByItem1, DiscPromByItem2, DiscPromByItem3, DiscPromByGroup1, DiscPromByGroup2, DiscPromByGroup3, FreeItemPromByItem1, FreeItemPromByItem2, FreeItemPromByItem3, " & _
            "FreeItemPromByGroup1, FreeItemPromByGroup2, FreeItemPromByGroup3, DirectShipPromByItem1, DirectShipPromByItem2, DirectShipPromByItem3, DirectShipPromByGroup1, DirectShipPromByGroup2, DirectShipPromByGroup3) " & _
            "VALUES(" & CSQ(record.ShopTypeCode) & ", " & CSQ(record.ShopTypeName) & ", " & CSQ(record.DiscSeq) & ", " & _
                CSQ(record.DiscPromByItem1) & ", " & CSQ(record.DiscPromByItem2) & ", " & CSQ(record.DiscPromByItem3) & ", " & _
                CSQ(record.DiscPromByGroup1) & ", " & CSQ(record.DiscPromByGroup2) & ", " & CSQ(record.DiscPromByGroup3) & ", " & _
                CSQ(record.FreeItemPromByItem1) & ", " & CSQ(record.FreeItemPromByItem2) & ", " & CSQ(record.FreeItemPromByItem3) & ", " & _
                CSQ(record.FreeItemPromByGroup1) & ", " & CSQ(record.FreeItemPromByGroup2) & ", " & CSQ(record.FreeItemPromByGroup3) & ", " & _
                CSQ(record.DirectShipPromByItem1) & ", " & CSQ(record.DirectShipPromByItem2) & ", " & CSQ(record.DirectShipPromByItem3) & ", " & _
                CSQ(record.DirectShipPromByGroup1) & ", " & CSQ(record.DirectShipPromByGroup2) & ", " & CSQ(record.DirectShipPromByGroup3) & ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                ' No exception occurred but no row was inserted, so the text is taken from the
                ' base class's _ERR_MSG.
                _ERR = _ERR_MSG
                Return False
            End If

        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Specify Edit ShopType
    ''' </summary>
    ''' <param name="record">ShopType's structure</param>
    ''' <returns>
    ''' <para>1 : Success</para>
    ''' <para>0 : Unsuccess</para>
    ''' </returns>
    ''' <remarks></remarks>
    Function EditShopType(ByVal record As ShopTypeType) As Short
        Try
            ' Every column except the key is overwritten. The caller must therefore fill every
            ' field of record, not only the changed ones, or those columns receive whatever CSQ
            ' produces for the unset fields. ShopTypeCode only selects the row.
            cmdText = "UPDATE ShopType SET " & _
            "ShopTypeName = " & CSQ(record.ShopTypeName) & ", " & _
            "DiscSeq = " & CSQ(record.DiscSeq) & ", " & _
            "DiscPromByItem1 = " & CSQ(record.DiscPromByItem1) & ", " & _
            "DiscPromByItem2 = " & CSQ(record.DiscPromByItem2) & ", " & _
            "DiscPromByItem3 = " & CSQ(record.DiscPromByItem3) & ", " & _
            "DiscPromByGroup1 = " & CSQ(record.DiscPromByGroup1) & ", " & _
            "DiscPromByGroup2 = " & CSQ(record.DiscPromByGroup2) & ", " & _
            "DiscPromByGroup3 = " & CSQ(record.DiscPromByGroup3) & ", " & _
            "FreeItemPromByItem1 = " & CSQ(record.FreeItemPromByItem1) & ", " & _
            "FreeItemPromByItem2 = " & CSQ(record.FreeItemPromByItem2) & ", " & _
            "FreeItemPromByItem3 = " & CSQ(record.FreeItemPromByItem3) & ", " & _
            "FreeItemPromByGroup1 = " & CSQ(record.FreeItemPromByGroup1) & ", " & _
            "FreeItemPromByGroup2 = " & CSQ(record.FreeItemPromByGroup2) & ", " & _
            "FreeItemPromByGroup3 = " & CSQ(record.FreeItemPromByGroup3) & ", " & _
            "DirectShipPromByItem1 = " & CSQ(record.DirectShipPromByItem1) & ", " & _
            "DirectShipPromByItem2 = " & CSQ(record.DirectShipPromByItem2) & ", " & _
            "DirectShipPromByItem3 = " & CSQ(record.DirectShipPromByItem3) & ", " & _
            "DirectShipPromByGroup1 = " & CSQ(record.DirectShipPromByGroup1) & ", " & _
            "DirectShipPromByGroup2 = " & CSQ(record.DirectShipPromByGroup2) & ", " & _
            "DirectShipPromByGroup3 = " & CSQ(record.DirectShipPromByGroup3) & " " & _
            "WHERE ShopTypeCode = " & CSQ(record.ShopTypeCode)

            recordAffect = Execute_NonQuery()
            ' Zero rows means no row carried that code. Nothing is logged and 0 is returned
            ' without a dialog.
            If recordAffect > 0 Then
                'Save Log 
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not edit record to shoptype!" & vbNewLine & ex.Message, "EditShopType", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        Return recordAffect
    End Function
    Function EditShopType_Import(ByVal record As ShopTypeType) As Boolean
        Try
            ' Import edits change only ShopTypeName; DiscSeq and all promotion columns keep their
            ' stored values.
            cmdText = " UPDATE ShopType SET " & _
                              "ShopTypeName = " & CSQ(record.ShopTypeName) & " " & _
                              "WHERE ShopTypeCode = " & CSQ(record.ShopTypeCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Return True
            Else
                ' A code absent from the table lands here, since the UPDATE matches nothing and
                ' raises no exception.
                _ERR = _ERR_MSG
                Return False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try
    End Function
    Function DeleteShopType_Import(ByVal iShopTypeCode As String) As Boolean
        Try
            cmdText = "DELETE FROM ShopType"
            cmdText &= " WHERE ShopTypeCode = " & CSQ(iShopTypeCode)

            recordAffect = Execute_NonQuery()

            ' True is returned whenever the statement runs without an exception, even when no row
            ' had that code, because recordAffect is not checked.
            Return True
        Catch ex As Exception
            _ERR = ex.Message
            Return False
        End Try

    End Function

    Public Function EditShopTypeForImport(ByVal record As ShopTypeType) As Short
        Try

            ' Same single-column update as EditShopType_Import, but it reports through a dialog
            ' and returns the row count. No log entry is written.
            cmdText = "UPDATE ShopType SET"
            cmdText &= " ShopTypeName = " & CSQ(record.ShopTypeName)
            cmdText &= " WHERE ShopTypeCode = " & CSQ(record.ShopTypeCode)

            recordAffect = Execute_NonQuery()

        Catch ex As Exception
            MessageBox.Show("Could not edit record to shoptype!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Specify Delete ShopType
    ''' </summary>
    ''' <param name="iShopTypeCode">ShopType Code</param>
    ''' <returns>1 : Success
    ''' <para>0 : Unsuccess</para></returns>
    ''' <remarks></remarks>
    Function DeleteShopType(ByVal iShopTypeCode As String) As Short

        Try
            cmdText = "DELETE FROM ShopType"
            cmdText &= " WHERE ShopTypeCode = " & CSQ(iShopTypeCode)

            ' The result is the number of rows deleted. 0 covers both an absent code and a caught
            ' exception, so the return value alone cannot tell them apart.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save Log 
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("Could not delete record out of shoptype!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Specify Get ShopType Name
    ''' </summary>
    ''' <param name="iShopTypeCode">ShopTypeCode</param>
    ''' <returns>ShopType Name</returns>
    ''' <remarks></remarks>
    Function GetShopTypeName(ByVal iShopTypeCode As String) As String
        ' Initialised to an empty string so that a failed query returns "" after the dialog.
        Dim oShopTypeName As String = ""
        Try
            cmdText = "SELECT ShopTypeName FROM ShopType"
            cmdText &= " WHERE ShopTypeCode = " & CSQ(iShopTypeCode)

            oShopTypeName = Execute_Scalar_String()

        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return oShopTypeName
    End Function

    ''' <summary>
    ''' Specify Get ShopType All
    ''' </summary>
    ''' <returns>ShopType's data</returns>
    ''' <remarks></remarks>
    Function GetShopTypeAll() As DataSet
        ' Created before the Try, so on failure the caller still receives a DataSet object rather
        ' than Nothing.
        Dim ds As New DataSet
        Try
            ' Reads the same 21 columns as ShopTypeType, sorted by code, into a table named
            ' ShopType.
            cmdText = "SELECT ShopTypeCode, ShopTypeName, DiscSeq, DiscPromByItem1, DiscPromByItem2, DiscPromByItem3, DiscPromByGroup1, DiscPromByGroup2, DiscPromByGroup3, FreeItemPromByItem1, FreeItemPromByItem2, FreeItemPromByItem3, FreeItemPromByGroup1, FreeItemPromByGroup2, FreeItemPromByGroup3, DirectShipPromByItem1, DirectShipPromByItem2, DirectShipPromByItem3, DirectShipPromByGroup1, DirectShipPromByGroup2, DirectShipPromByGroup3 " & _
                        "FROM ShopType ORDER BY ShopTypeCode"

            Fill_DataSet(ds, "ShopType")

        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetShopTypeAll", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Specify Get ShopType By ShopType Code
    ''' </summary>
    ''' <returns>ShopType's data</returns>
    ''' <remarks></remarks>
    Function GetShopTypeByShopTypeCode(ByVal iShopTypeCode As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT ShopTypeCode, ShopTypeName, DiscSeq, DiscPromByItem1, DiscPromByItem2, DiscPromByItem3, DiscPromByGroup1, DiscPromByGroup2, DiscPromByGroup3, FreeItemPromByItem1, FreeItemPromByItem2, FreeItemPromByItem3, FreeItemPromByGroup1, FreeItemPromByGroup2, FreeItemPromByGroup3, DirectShipPromByItem1, DirectShipPromByItem2, DirectShipPromByItem3, DirectShipPromByGroup1, DirectShipPromByGroup2, DirectShipPromByGroup3 " & _
                        "FROM ShopType WHERE ShopTypeCode = " & CSQ(iShopTypeCode)


            Fill_DataSet(ds, "ShopType")
        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetShopTypeByShopTypeCode", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Get ShopType For View
    ''' </summary>
    ''' <returns>ShopType's data</returns>
    ''' <remarks></remarks>
    Function GetShopTypeForView() As DataSet
        Dim ds As New DataSet
        Try
            ' Reads only code and name, sorted by code like GetShopTypeAll.
            cmdText = "SELECT ShopTypeCode, ShopTypeName FROM ShopType ORDER BY ShopTypeCode"
            Fill_DataSet(ds, "ShopType")
        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetShopTypeForView", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Get DiscSeq Of ShopType
    ''' </summary>
    ''' <param name="iShopTypeCode">ShopType Code</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDiscSeq(ByVal iShopTypeCode As String) As String
        ' Declared without a type, so it is an Object that can hold Nothing or DBNull. If the
        ' query throws, it stays Nothing, and the check below returns "" after the dialog.
        Dim oObj
        Try
            cmdText = "SELECT DiscSeq FROM ShopType WHERE ShopTypeCode = " & CSQ(iShopTypeCode)
            oObj = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetDiscSeq", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If oObj Is Nothing OrElse IsDBNull(oObj) Then Return ""
        Return oObj.ToString
    End Function

    ''' <summary>
    ''' Update DiscSeq
    ''' </summary>
    ''' <param name="iShopTypeCode">ShopType Code</param>
    ''' <param name="iDiscSeq">DiscSeq Code</param>
    ''' <returns>
    ''' |Integer| : No.of Records Updated
    ''' <para>0 : if Data doesnot exists or error</para>
    ''' </returns>
    ''' <remarks></remarks>
    Function UpdateDiscSeq(ByVal iShopTypeCode As String, ByVal iDiscSeq As String) As Short
        Try

            ' Changes only DiscSeq and is logged like an edit, with the 1 in the third numeric
            ' argument.
            cmdText = "UPDATE ShopType SET DiscSeq = " & CSQ(iDiscSeq) & " WHERE ShopTypeCode = " & CSQ(iShopTypeCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                'Save Log 
                LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If

        Catch ex As Exception
            ' Failures here show no dialog and record no message; the caller only sees 0.
            recordAffect = 0
        End Try

        Return recordAffect
    End Function
    Public Function Exist_ShopType(ByVal iShopTypeCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ShopTypeCode)"
            cmdText = cmdText & " FROM ShopType"
            ' Both sides are trimmed before comparing, so input " A01 " matches a stored "A01  ".
            ' RTRIM leaves leading spaces in the stored code, while .Trim strips them from the
            ' input. A Nothing argument makes .Trim throw, and the Catch turns that into False.
            cmdText = cmdText & " WHERE RTRIM(ShopTypeCode) = " & CSQ(iShopTypeCode.Trim)

            ' COUNT always yields a number, so a missing code gives 0 and therefore False.
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    Friend Function Get_Approved(ByVal iDiscSeq As String) As Boolean
        Try
            ' Reads Approved for the given DiscSeq and passes the result through CV.Bit. Any
            ' positive result counts as approved, and any exception returns False.
            cmdText = " SELECT Approved FROM DiscSeqHeader WHERE DiscSeq = " & CSQ(iDiscSeq)
            recordAffect = CV.Bit(Execute_Scalar_Integer())
            If recordAffect > 0 Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills the caller's DataSet and returns that same object, so the argument and the result are
    ''' one DataSet.
    ''' </summary>
    Friend Function Lookup_Shoptype(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT S.ShopTypeCode,S.ShopTypeName"
            cmdText += " ,ISNULL(H.DiscSeq,'') AS DiscSeq"
            cmdText += " ,ISNULL(H.Approved,0) AS Approved FROM ShopType S"
            ' The LEFT OUTER JOIN keeps every shop type. Rows with no matching DiscSeqHeader entry
            ' of DiscType 'SH' get DiscSeq '' and Approved 0 from ISNULL. The header is matched on
            ' its DiscSeq column equalling the shop type code, not on ShopType.DiscSeq.
            cmdText += " LEFT OUTER JOIN DiscSeqHeader H ON S.ShopTypeCode = H.DiscSeq AND H.DiscType ='SH'"
            cmdText += " ORDER BY S.ShopTypeCode"

            Fill_DataSet(dsData, "ShopType")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Lookup_Shoptype", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Select_ShopType_All(ByRef dsData As DataSet) As DataSet
        Try

            ' There is no ORDER BY, so rows arrive in whatever order the database returns them;
            ' Select_ShopType_RPT runs the identical query.
            cmdText = " SELECT ShopTypeCode, ShopTypeName"
            cmdText += " FROM ShopType"

            Fill_DataSet(dsData, "ShopType")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_ShopType_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Friend Function Select_ShopType_RPT(ByRef dsData As DataSet) As DataSet
        Try

            cmdText = " SELECT ShopTypeCode, ShopTypeName"
            cmdText &= " FROM ShopType"

            Fill_DataSet(dsData, "ShopType")

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_ShopType_RPT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function
    Function GetShopType_Name() As DataSet
        Dim ds As New DataSet
        Try
            ' Two placeholder rows are added for list controls. Their codes begin with a space and
            ' '#', which under ordinary collations sorts before codes starting with a letter or
            ' digit. '#0' then keeps the Select row ahead of the '#1' ALL row.
            cmdText = " SELECT  ' #0Select' AS ShopTypeCode ,'== Select ==' AS ShopTypeName"
            cmdText &= " FROM ShopType "
            ' Each placeholder SELECT reads FROM ShopType, so it yields one copy per shop type;
            ' UNION removes the copies and leaves one of each. If ShopType is empty, the
            ' placeholders disappear as well.
            cmdText &= " UNION"
            cmdText &= " SELECT  ' #1ALL' AS ShopTypeCode ,'== Select ALL ==' AS ShopTypeName"
            cmdText &= " FROM ShopType "
            cmdText &= " UNION"
            cmdText &= " SELECT  ShopTypeCode,ShopTypeName "
            cmdText &= " FROM ShopType "
            cmdText &= " ORDER BY ShopTypeCode  "

            Fill_DataSet(ds, "ShopType")

        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetShopType_Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
    Function Select_ShopType_Name_Combobox_SelectALL() As DataSet
        Dim ds As New DataSet
        Try
            ' The ALL row gets Seq 1 and real rows get Seq 2. Ordering by Seq first keeps the ALL
            ' row on top however the codes collate. As above, it appears only when ShopType has at
            ' least one row.
            cmdText = " SELECT  ' #1ALL' AS ShopTypeCode ,'== Select ALL ==' AS ShopTypeName, 1 AS Seq"
            cmdText &= " FROM ShopType "
            cmdText &= " UNION"
            ' The display text is the code, two spaces, then the name; for example, code 'A01'
            ' with name 'Retail' gives 'A01  Retail'. The "MySQL ODBC" branch uses CONCAT, and
            ' every other driver uses '+'. The driver name is matched case-insensitively under
            ' Option Compare Text.
            Select Case LANRERO.DB_DRIVER
                Case "MySQL ODBC"
                    cmdText &= " SELECT ShopTypeCode, CONCAT(ShopTypeCode,'  ',ShopTypeName) AS ShopTypeName, 2 AS Seq"
                Case Else
                    cmdText &= " SELECT ShopTypeCode, (ShopTypeCode+'  '+ShopTypeName) AS ShopTypeName, 2 AS Seq"
            End Select
            cmdText &= " FROM ShopType "
            cmdText &= " ORDER BY Seq,ShopTypeCode  "

            Fill_DataSet(ds, "ShopType")

        Catch ex As Exception
            MessageBox.Show("Could not read shoptype data!" & vbNewLine & ex.Message, "GetShopType_Name", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function
End Class
