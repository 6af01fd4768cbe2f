' Reads and writes per-van item stock in the StockOnVan table, with a few lookups on Van, Item,
' UnitOfItem, Branch and Company. Each method builds SQL text into the inherited cmdText and then
' calls an argument-less helper such as Execute_NonQuery, Execute_Scalar_Integer or Fill_DataSet.
' A typical edit reads a row with Get_StockOnVan, which sets IsRecord, changes fields, and passes
' the structure to a Save_StockOnVan variant that picks UPDATE or INSERT from IsRecord. Quantity
' methods instead add or subtract inside SQL, using ISNULL so a NULL column counts as zero, and
' two of them can insert a missing row. Interactive methods report failures with a message box,
' while the import and IR methods store the text in _ERR for the ERR property. Because cmdText and
' recordAffect are instance state reused by every method, each method sets cmdText just before its
' helper call and reads recordAffect straight after.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Public Class StockOnVan
    Inherits Database

    ''' <summary>
    ''' Last error text from the methods that report quietly (the _Import, _IR and
    ''' Save_StockOnVan_Import variants and the Van import methods). It is only ever overwritten,
    ''' never reset, so read it through ERR only after one of those calls has returned False, 0 or
    ''' an empty string.
    ''' </summary>
    Private _ERR As String

    ''' <summary>
    ''' One StockOnVan row keyed by VanNo plus ItemCode. IsRecord is not a table column: it tells
    ''' the Save_StockOnVan methods whether the row already exists, giving an UPDATE, or must be
    ''' created, giving an INSERT.
    ''' </summary>
    Public Structure StockOnVanType
        Friend IsRecord As Boolean
        Friend VanNo As String
        Friend ItemCode As String
        ''' <summary>
        ''' Get_StockOnVan fills this with 1 when no row exists, and the insert fallbacks of
        ''' Update_OnhandQty and Update_DamageQty also write 1.
        ''' </summary>
        Friend PackSize As Short
        Friend OnhandQty As Integer
        Friend OnhandAmt As Double
        Friend BFQty As Integer
        Friend BFAmt As Double
        Friend NetCost As Double
        Friend MinStock As Integer
        Friend MaxStock As Integer
        Friend DamageQty As Integer
    End Structure

    ''' <summary>
    ''' One Van row for AddVan_Import and UpdateVan_Import. Their statements write every field
    ''' except IsRecord and IsUpdateStock. IsWarehouse is the flag that the warehouse queries below
    ''' compare with 1 or 0.
    ''' </summary>
    Public Structure VanType
        Friend VanNo As String
        Friend VanDesc As String
        Friend CarLicense As String
        Friend CompanyID As String
        Friend Volume As Double
        Friend BranchCode As String
        Friend PrefixCode As String
        Friend IsRecord As Boolean
        Friend IsWarehouse As Short
        Friend IsUpdateStock As Short
        ''' <summary>
        ''' Links a van to its warehouse: Select_StockOnWarehouse_View sums the stock of vans whose
        ''' WHCode equals the warehouse code.
        ''' </summary>
        Friend WHCode As String
    End Structure

    Friend ReadOnly Property ERR() As String
        Get
            Return _ERR
        End Get
    End Property


    ''' <summary>
    ''' Inserts all eleven columns from the structure and returns the affected row count, or 0 after
    ''' showing a message box on an exception. Only a successful insert is logged, with the 1 in
    ''' Save_Log's second numeric position, the pattern this class uses for inserts.
    ''' </summary>
    Public Function AddStockOnVan(ByVal record As StockOnVanType) As Short

        Try
            cmdText = " INSERT INTO StockOnVan(VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock ,DamageQty)"
            cmdText = cmdText & " VALUES("
            ' The two key strings go through CSQ, while the numeric fields are concatenated as
            ' they are, so their text comes from VB's default conversion of each type.
            cmdText = cmdText & CSQ(record.VanNo)
            cmdText = cmdText & ", " & CSQ(record.ItemCode)
            cmdText = cmdText & ", " & record.PackSize
            cmdText = cmdText & ", " & record.OnhandQty
            cmdText = cmdText & ", " & record.OnhandAmt
            cmdText = cmdText & ", " & record.BFQty
            cmdText = cmdText & ", " & record.BFAmt
            cmdText = cmdText & ", " & record.NetCost
            cmdText = cmdText & ", " & record.MinStock
            cmdText = cmdText & ", " & record.MaxStock
            cmdText = cmdText & ", " & record.DamageQty
            cmdText = cmdText & ")"
            ' The result is copied from recordAffect after End Try, so the catch has to zero it,
            ' or a count left over from an earlier call would be returned.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to StockOnVan!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try

        AddStockOnVan = recordAffect
    End Function

    ''' <summary>
    ''' Overwrites every quantity and cost column of the row matched by VanNo and ItemCode but
    ''' leaves PackSize as stored. It returns the row count, which is 0 when no row matches, and
    ''' unlike the add and adjust methods it writes no log entry.
    ''' </summary>
    Public Function EditStockOnVan(ByVal record As StockOnVanType) As Short

        Try
            cmdText = "UPDATE StockOnVan SET OnhandQty = " & record.OnhandQty
            cmdText = cmdText & ", OnhandAmt = " & record.OnhandAmt
            cmdText = cmdText & ", BFQty = " & record.BFQty
            cmdText = cmdText & ", BFAmt = " & record.BFAmt
            cmdText = cmdText & ", NetCost = " & record.NetCost
            cmdText = cmdText & ", MinStock = " & record.MinStock
            cmdText = cmdText & ", MaxStock = " & record.MaxStock
            cmdText = cmdText & ", DamageQty = " & record.DamageQty
            cmdText = cmdText & " WHERE VanNo = " & CSQ(record.VanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(record.ItemCode)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not edit record to StockOnVan!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        EditStockOnVan = recordAffect
    End Function

    ''' <summary>
    ''' Sets OnhandQty to an absolute value, unlike UpdateOnhandQty, which adds or subtracts.
    ''' recordAffect is zeroed first because this catch does not reset it, so a failure before
    ''' execution still returns 0.
    ''' </summary>
    Public Function AdjustStockOnVan(ByVal record As StockOnVanType) As Short
        recordAffect = 0
        Try
            cmdText = "UPDATE StockOnVan SET OnhandQty = " & record.OnhandQty
            cmdText = cmdText & " WHERE VanNo = " & CSQ(record.VanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(record.ItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' Updates are logged with the 1 in Save_Log's third numeric position, the pattern
                ' every update-style call in this class uses.
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to StockOnVan!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        AdjustStockOnVan = recordAffect
    End Function

    ''' <summary>
    ''' Deletes the van and item row and returns how many rows went. A missing row gives 0, and no
    ''' log entry is written in either case.
    ''' </summary>
    Public Function DeleteStockOnVan(ByVal iVanNo As String, ByVal iItemCode As String) As Short

        Try
            cmdText = "DELETE FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record out of StockOnVan!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        DeleteStockOnVan = recordAffect
    End Function

    ''' <summary>
    ''' Changes OnhandQty relative to its stored value within one UPDATE. ISNULL makes a NULL
    ''' quantity count as zero, so NULL with Inc True and iQty 5 stores 5, and with Inc False stores
    ''' -5. A missing row is not created: the count is 0 and nothing is logged.
    ''' </summary>
    Public Function UpdateOnhandQty(ByVal iVanNo As String, ByVal iItemCode As String, ByVal iQty As Integer, ByVal Inc As Boolean) As Short

        Try
            If Inc = True Then
                cmdText = "UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) + " & iQty
            Else
                cmdText = "UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) - " & iQty
            End If
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            ' Only a statement that changed at least one row is logged, so a call on a missing van
            ' and item pair leaves no trace in the log.
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to StockOnVan!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            recordAffect = 0
        End Try
        UpdateOnhandQty = recordAffect
    End Function

    ''' <summary>
    ''' Boolean form of AddStockOnVan: the same eleven-column insert, True only when a row was
    ''' written, with the exception text shown under the method name as the caption.
    ''' </summary>
    Friend Function Insert_StockOnVan(ByVal record As StockOnVanType) As Boolean

        Try
            cmdText = " INSERT INTO StockOnVan(VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock, DamageQty) VALUES( " & CSQ(record.VanNo) & "," & CSQ(record.ItemCode) & "," & record.PackSize & "," & record.OnhandQty & "," & record.OnhandAmt & "," & record.BFQty & "," & record.BFAmt & "," & record.NetCost & "," & record.MinStock & "," & record.MaxStock & "," & record.DamageQty & ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Insert_StockOnVan = True
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                Insert_StockOnVan = False
            End If
        Catch ex As Exception
            Insert_StockOnVan = False
            MessageBox.Show(ex.Message, "Insert_StockOnVan", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Like EditStockOnVan, but it also overwrites PackSize and logs a successful update. False
    ''' means either that no row matched the key or that the statement threw.
    ''' </summary>
    Friend Function Update_StockOnVan(ByVal record As StockOnVanType) As Boolean

        Try
            cmdText = " UPDATE StockOnVan SET PackSize = " & record.PackSize & ",OnhandQty = " & record.OnhandQty & ",OnhandAmt = " & record.OnhandAmt & ",BFQty = " & record.BFQty & ",BFAmt = " & record.BFAmt & ",NetCost = " & record.NetCost & ",MinStock = " & record.MinStock & ",MaxStock = " & record.MaxStock & ",DamageQty = " & record.DamageQty & " WHERE VanNo = " & CSQ(record.VanNo) & " AND ItemCode = " & CSQ(record.ItemCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_StockOnVan = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_StockOnVan = False
            End If
        Catch ex As Exception
            Update_StockOnVan = False
            MessageBox.Show(ex.Message, "Update_StockOnVan", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Import form of Save_StockOnVan. IsRecord picks UPDATE or INSERT, nothing is logged, and a
    ''' failure leaves the bare exception text in _ERR instead of showing a message.
    ''' Save_StockOnVan_Import differs only by prefixing that text with the item code.
    ''' </summary>
    Friend Function Save_StockOnVan_Import__(ByVal rStockOnVan As StockOnVanType) As Boolean
        Try
            If rStockOnVan.IsRecord Then
                cmdText = " UPDATE StockOnVan SET PackSize = " & rStockOnVan.PackSize & ",OnhandQty = " & rStockOnVan.OnhandQty & ",OnhandAmt = " & rStockOnVan.OnhandAmt & ",BFQty = " & rStockOnVan.BFQty & ",BFAmt = " & rStockOnVan.BFAmt & ",NetCost = " & rStockOnVan.NetCost & ",MinStock = " & rStockOnVan.MinStock & ",MaxStock = " & rStockOnVan.MaxStock & ",DamageQty = " & rStockOnVan.DamageQty & " WHERE VanNo = " & CSQ(rStockOnVan.VanNo) & " AND ItemCode = " & CSQ(rStockOnVan.ItemCode)
            Else

                cmdText = " INSERT INTO StockOnVan(VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock, DamageQty) VALUES( " & CSQ(rStockOnVan.VanNo) & "," & CSQ(rStockOnVan.ItemCode) & "," & rStockOnVan.PackSize & "," & rStockOnVan.OnhandQty & "," & rStockOnVan.OnhandAmt & "," & rStockOnVan.BFQty & "," & rStockOnVan.BFAmt & "," & rStockOnVan.NetCost & "," & rStockOnVan.MinStock & "," & rStockOnVan.MaxStock & "," & rStockOnVan.DamageQty & ")"
            End If
            ' IsRecord must match the table. When it says True but no row is stored, the UPDATE
            ' affects 0 rows and the result is False with _ERR left as it was.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_StockOnVan_Import__ = True
            Else
                Save_StockOnVan_Import__ = False
            End If
        Catch ex As Exception
            Save_StockOnVan_Import__ = False
            _ERR = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Counts Van rows with that number, so any count above zero gives True. On an exception the
    ''' message box is shown and the function returns its default False.
    ''' </summary>
    Friend Function Exist_Van_IR(ByVal iVanNo As String) As Boolean
        Try
            cmdText = "select count(*) from Van WHERE VanNo = " & CSQ(iVanNo)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_Van_IR = True
            Else
                Exist_Van_IR = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exist_Van_IR")
        End Try
    End Function

    ''' <summary>
    ''' The query has no WHERE, so with several Branch rows the value depends on which row the
    ''' scalar helper takes. The empty initial value is returned if the query throws. The _ERR tag
    ''' reads Get_Branch_From_CompanyID, so search for that text rather than this method's name.
    ''' </summary>
    Function Get_Branch_For_IR() As String
        Dim BranchCode = ""
        Try
            cmdText = "select branchCode from Branch "
            BranchCode = Execute_Scalar_String()
        Catch ex As Exception
            _ERR = ex.Message & ">>Function=Get_Branch_From_CompanyID"
        End Try
        Return BranchCode
    End Function

    ''' <summary>
    ''' Same pattern for CompanyID from Company: no filter, an empty string kept when the query
    ''' throws, and the error tagged with this method's own name in _ERR.
    ''' </summary>
    Function Get_Company_From_For_IR() As String
        Dim strCompany = ""
        Try
            cmdText = "select CompanyID from Company "
            strCompany = Execute_Scalar_String()
        Catch ex As Exception
            _ERR = ex.Message & ">>Function=Get_Company_From_For_IR"
        End Try
        Return strCompany
    End Function

    ''' <summary>
    ''' Inserts an imported Van. IsWarehouse and Volume go in as numbers and the text fields through
    ''' CSQ. A failure sets _ERR and returns False rather than showing a message.
    ''' </summary>
    Function AddVan_Import(ByVal record As VanType) As Boolean
        Try
            cmdText = " INSERT INTO Van(VanNo,VanDesc,CarLicense,CompanyID,Volume"
            cmdText = cmdText & " ,BranchCode,PrefixCode,IsWarehouse,WHCode)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.VanNo)
            cmdText = cmdText & "," & CSQ(record.VanDesc)
            cmdText = cmdText & "," & CSQ(record.CarLicense)
            cmdText = cmdText & "," & CSQ(record.CompanyID)
            cmdText = cmdText & "," & record.Volume
            cmdText = cmdText & "," & CSQ(record.BranchCode)
            cmdText = cmdText & "," & CSQ(record.PrefixCode)
            cmdText = cmdText & "," & record.IsWarehouse
            cmdText = cmdText & "," & CSQ(record.WHCode)
            cmdText = cmdText & ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddVan_Import = True
            Else
                AddVan_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddVan_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every imported Van column except the VanNo key. A VanNo that is not stored gives
    ''' False with _ERR unchanged, so a caller can tell a missing van from a statement that threw.
    ''' </summary>
    Function UpdateVan_Import(ByVal record As VanType) As Boolean
        Try
            cmdText = " Update Van SET "
            cmdText = cmdText & " VanDesc = " & CSQ(record.VanDesc)
            cmdText = cmdText & ",CarLicense = " & CSQ(record.CarLicense)
            cmdText = cmdText & ",CompanyID = " & CSQ(record.CompanyID)
            cmdText = cmdText & ",Volume = " & record.Volume
            cmdText = cmdText & ",BranchCode = " & CSQ(record.BranchCode)
            cmdText = cmdText & ",PrefixCode = " & CSQ(record.PrefixCode)
            cmdText = cmdText & ",IsWarehouse = " & record.IsWarehouse
            cmdText = cmdText & ",WHCode = " & CSQ(record.WHCode)
            cmdText = cmdText & " WHERE VanNo = " & CSQ(record.VanNo)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                UpdateVan_Import = True
            Else
                UpdateVan_Import = False
            End If
        Catch ex As Exception
            _ERR = ex.Message
            UpdateVan_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Main save path after Get_StockOnVan. IsRecord True builds a full UPDATE that includes
    ''' PackSize, and False builds an eleven-column INSERT. The log call repeats the IsRecord test
    ''' so that updates and inserts keep their own Save_Log flag positions.
    ''' </summary>
    Friend Function Save_StockOnVan(ByVal rStockOnVan As StockOnVanType) As Boolean
        Try

            If rStockOnVan.IsRecord Then
                cmdText = " UPDATE StockOnVan SET PackSize = " & rStockOnVan.PackSize & _
                ",OnhandQty = " & rStockOnVan.OnhandQty & _
                ",OnhandAmt = " & rStockOnVan.OnhandAmt & _
                ",BFQty = " & rStockOnVan.BFQty & _
                ",BFAmt = " & rStockOnVan.BFAmt & _
                ",NetCost = " & rStockOnVan.NetCost & _
                ",MinStock = " & rStockOnVan.MinStock & _
                ",MaxStock = " & rStockOnVan.MaxStock & _
                ",DamageQty = " & rStockOnVan.DamageQty & _
                " WHERE VanNo = " & CSQ(rStockOnVan.VanNo) & _
                " AND ItemCode = " & CSQ(rStockOnVan.ItemCode)
            Else
                cmdText = " INSERT INTO StockOnVan(VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock, DamageQty) VALUES( " & CSQ(rStockOnVan.VanNo) & "," & CSQ(rStockOnVan.ItemCode) & "," & rStockOnVan.PackSize & "," & rStockOnVan.OnhandQty & "," & rStockOnVan.OnhandAmt & "," & rStockOnVan.BFQty & "," & rStockOnVan.BFAmt & "," & rStockOnVan.NetCost & "," & rStockOnVan.MinStock & "," & rStockOnVan.MaxStock & "," & rStockOnVan.DamageQty & ")"
            End If
            ' A positive count is the only success signal. A row missing on the UPDATE path
            ' returns False without any message box.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_StockOnVan = True
                If rStockOnVan.IsRecord Then
                    Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Else
                    Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                End If
            Else
                Save_StockOnVan = False
            End If
        Catch ex As Exception
            Save_StockOnVan = False
            MessageBox.Show(ex.Message, "Save_StockOnVan", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function


    ''' <summary>
    ''' Import insert that lists ten columns and leaves out DamageQty, so that column takes whatever
    ''' the table supplies. It returns the row count and reports failures only through _ERR.
    ''' </summary>
    Public Function AddStockOnVan_Import(ByVal record As StockOnVanType) As Short

        Try
            cmdText = "INSERT INTO StockOnVan(VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock)"
            cmdText = cmdText & " VALUES("
            cmdText = cmdText & CSQ(record.VanNo)
            cmdText = cmdText & ", " & CSQ(record.ItemCode)
            cmdText = cmdText & ", " & record.PackSize
            cmdText = cmdText & ", " & record.OnhandQty
            cmdText = cmdText & ", " & record.OnhandAmt
            cmdText = cmdText & ", " & record.BFQty
            cmdText = cmdText & ", " & record.BFAmt
            cmdText = cmdText & ", " & record.NetCost
            cmdText = cmdText & ", " & record.MinStock
            cmdText = cmdText & ", " & record.MaxStock
            cmdText = cmdText & ")"
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            _ERR = ex.Message
            recordAffect = 0
        End Try

        AddStockOnVan_Import = recordAffect
    End Function

    ''' <summary>
    ''' Same relative update as UpdateOnhandQty, with the same ISNULL and sign handling, but it
    ''' writes no log and sends failures to _ERR instead of a message box.
    ''' </summary>
    Public Function UpdateOnhandQty_Import(ByVal iVanNo As String, ByVal iItemCode As String, ByVal iQty As Integer, ByVal Inc As Boolean) As Short

        Try
            If Inc = True Then
                cmdText = "UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) + " & iQty
            Else
                cmdText = "UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) - " & iQty
            End If
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            _ERR = ex.Message
            recordAffect = 0
        End Try
        UpdateOnhandQty_Import = recordAffect
    End Function

    ''' <summary>
    ''' All StockOnVan rows ordered by van and then item, in a new DataSet under the table name
    ''' StockOnVan. DamageQty is not selected, and the function returns Nothing after a failure.
    ''' </summary>
    Public Function GetStockOnVan() As DataSet
        Try
            cmdText = "SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " ORDER By VanNo, ItemCode"
            Dim dsStockOnVan As New DataSet
            Call Fill_DataSet(dsStockOnVan, "StockOnVan")
            GetStockOnVan = dsStockOnVan
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVan = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rows for one van, joined to Item to add ItemDesc. The inner join drops any stock row whose
    ''' ItemCode has no Item row.
    ''' </summary>
    Public Function GetStockOnVan(ByVal iVanNo As String) As DataSet
        Try
            cmdText = "SELECT s.VanNo, s.ItemCode, i.ItemDesc, s.PackSize, s.OnhandQty, s.OnhandAmt, s.BFQty, s.BFAmt, s.NetCost, s.MinStock, s.MaxStock"
            cmdText = cmdText & " FROM StockOnVan s"
            cmdText = cmdText & " INNER JOIN Item i ON s.ItemCode = i.ItemCode"
            cmdText = cmdText & " WHERE s.VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " ORDER By s.ItemCode"
            Dim dsStockOnVan As New DataSet
            Call Fill_DataSet(dsStockOnVan, "StockOnVan")
            GetStockOnVan = dsStockOnVan
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVan = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rows for one van and item pair, without ORDER BY. Like the other overloads, it returns
    ''' Nothing only when the read throws.
    ''' </summary>
    Public Function GetStockOnVan(ByVal iVanNo As String, ByVal iItemCode As String) As DataSet
        Try
            cmdText = "SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            Dim dsStockOnVan As New DataSet
            Call Fill_DataSet(dsStockOnVan, "StockOnVan")
            GetStockOnVan = dsStockOnVan
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVan = Nothing
        End Try
    End Function

    ''' <summary>
    ''' BETWEEN is inclusive and compares VanNo as text, so a range from V1 to V2 also takes V10 and
    ''' V15, because those sort between the two bounds.
    ''' </summary>
    Public Function GetStockOnVanByVanRange(ByVal iFromVanNo As String, ByVal iToVanNo As String) As DataSet
        Try
            cmdText = "SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo Between " & CSQ(iFromVanNo) & " AND " & CSQ(iToVanNo)
            cmdText = cmdText & " ORDER BY VanNo, ItemCode"
            Dim dsStockOnVan As New DataSet
            Call Fill_DataSet(dsStockOnVan, "StockOnVan")
            GetStockOnVanByVanRange = dsStockOnVan
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVanByVanRange = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stock rows whose item is flagged IsCase = 1 in Item, returned as a single DataTable named
    ''' StockOnVanIsCase rather than as a DataSet.
    ''' </summary>
    Public Function GetStockOnVanIsCase() As DataTable
        Try


            cmdText = "SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock FROM StockOnVan WHERE ItemCode in (SELECT ItemCode FROM Item WHERE IsCase = 1) ORDER By VanNo, ItemCode"

            Dim dtStockOnVanIsCase As New DataTable("StockOnVanIsCase")

            Call Fill_DataTable(dtStockOnVanIsCase, "StockOnVanIsCase")
            GetStockOnVanIsCase = dtStockOnVanIsCase
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVanIsCase data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVanIsCase = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns OnhandQty for the pair. After an exception the function keeps its default, so a
    ''' failed read returns 0 once the message box is closed.
    ''' </summary>
    Public Function GetOnhandQty(ByVal iVanNo As String, ByVal iItemCode As String) As Integer
        Try
            cmdText = "SELECT OnhandQty"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            GetOnhandQty = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup for OnhandAmt, returning the Double default of 0 when the read throws.
    ''' </summary>
    Public Function GetOnhandAmt(ByVal iVanNo As String, ByVal iItemCode As String) As Double
        Try
            cmdText = "SELECT OnhandAmt"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            GetOnhandAmt = Execute_Scalar_Double()
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup for DamageQty, returning 0 when the read throws.
    ''' </summary>
    Friend Function Get_DamageQty(ByVal iVanNo As String, ByVal iItemCode As String) As Integer
        Try
            cmdText = " SELECT DamageQty"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            Get_DamageQty = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Counts Item rows with that code. Any exception is swallowed and reported as False, with no
    ''' message box.
    ''' </summary>
    Friend Function Exist_Product(ByVal iItemCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ItemCode) FROM Item WHERE ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_Product = True
            Else
                Exist_Product = False
            End If
        Catch ex As Exception
            Exist_Product = False
        End Try
    End Function

    ''' <summary>
    ''' UnitFactor starts at 0 and is what Return hands back, so after an exception the result is 0
    ''' whatever the catch assigns to the function name. The factor is read through
    ''' Execute_Scalar_Integer and then widened to Double.
    ''' </summary>
    Friend Function Get_Product_UnitFactor(ByVal iItemCode As String, ByVal iUnitCode As String) As Double
        Dim UnitFactor As Double = 0
        Try
            cmdText = " SELECT UnitFactor  FROM UnitOfItem " & _
                 " WHERE ItemCode = " & CSQ(iItemCode) & " AND UnitCode =" & CSQ(iUnitCode)
            UnitFactor = Execute_Scalar_Integer()
        Catch ex As Exception
            Get_Product_UnitFactor = False
            MessageBox.Show(ex.Message, "Get_Product_UnitFactor")
        End Try
        Return UnitFactor
    End Function

    ''' <summary>
    ''' Counts the rows for the van and item pair. An exception gives False with no message, just as
    ''' an absent row does.
    ''' </summary>
    Friend Function Exist_StockOnVan(ByVal iVanNo As String, ByVal iItemCode As String) As Boolean
        Try
            cmdText = " SELECT COUNT(ItemCode) FROM StockOnVan WHERE VanNo = " & CSQ(iVanNo) & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_Scalar_Integer()
            If recordAffect > 0 Then
                Exist_StockOnVan = True
            Else
                Exist_StockOnVan = False
            End If
        Catch ex As Exception
            Exist_StockOnVan = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the structure that Save_StockOnVan expects. A found row copies each column through CV
    ''' and sets IsRecord True. A missing row gets IsRecord False, PackSize 1 and zeros, so that
    ''' saving it performs an INSERT.
    ''' </summary>
    Friend Function Get_StockOnVan(ByVal iVanNo As String, ByVal iItemCode As String) As StockOnVanType
        Get_StockOnVan = New StockOnVanType
        Try
            cmdText = " SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock ,DamageQty" & _
               " FROM StockOnVan" & _
               " WHERE VanNo = " & CSQ(iVanNo) & " AND ItemCode = " & CSQ(iItemCode)
            Call Execute_Reader()
            ' Rows are read only when LANRERO.Use_Connection_Type upper-cased is ODBC. For any
            ' other type nothing is read, and the result keeps the defaults of New StockOnVanType:
            ' IsRecord False, keys Nothing and numbers 0.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        Get_StockOnVan.IsRecord = True
                        ' The keys come from the arguments, not the reader, so the returned keys
                        ' are exactly what the caller passed.
                        Get_StockOnVan.VanNo = iVanNo
                        Get_StockOnVan.ItemCode = iItemCode
                        Get_StockOnVan.PackSize = CV.Integer(Odbc_Dr("PackSize"))
                        Get_StockOnVan.OnhandQty = CV.Integer(Odbc_Dr("OnhandQty"))
                        Get_StockOnVan.OnhandAmt = CV.Double(Odbc_Dr("OnhandAmt"))
                        Get_StockOnVan.BFQty = CV.Integer(Odbc_Dr("BFQty"))
                        Get_StockOnVan.BFAmt = CV.Double(Odbc_Dr("BFAmt"))
                        Get_StockOnVan.NetCost = CV.Double(Odbc_Dr("NetCost"))
                        Get_StockOnVan.MinStock = CV.Integer(Odbc_Dr("MinStock"))
                        Get_StockOnVan.MaxStock = CV.Integer(Odbc_Dr("MaxStock"))
                        Get_StockOnVan.DamageQty = CV.Integer(Odbc_Dr("DamageQty"))
                    Else
                        Get_StockOnVan.IsRecord = False
                        Get_StockOnVan.VanNo = iVanNo
                        Get_StockOnVan.ItemCode = iItemCode
                        Get_StockOnVan.PackSize = 1
                        Get_StockOnVan.OnhandQty = 0
                        Get_StockOnVan.OnhandAmt = 0
                        Get_StockOnVan.BFQty = 0
                        Get_StockOnVan.BFAmt = 0
                        Get_StockOnVan.NetCost = 0
                        Get_StockOnVan.MinStock = 0
                        Get_StockOnVan.MaxStock = 0
                        Get_StockOnVan.DamageQty = 0
                    End If
                    ' The reader is closed after both the found and the missing branch, before the
                    ' ODBC case ends.
                    Call Odbc_Dr.Close()
            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same save as Save_StockOnVan_Import__, but the _ERR text is prefixed with the item code as
    ''' passed through CSQ and then " : ", so a batch import can tell which item failed.
    ''' </summary>
    Friend Function Save_StockOnVan_Import(ByVal rStockOnVan As StockOnVanType) As Boolean
        Try
            If rStockOnVan.IsRecord Then
                cmdText = " UPDATE StockOnVan SET PackSize = " & rStockOnVan.PackSize & ",OnhandQty = " & rStockOnVan.OnhandQty & ",OnhandAmt = " & rStockOnVan.OnhandAmt & ",BFQty = " & rStockOnVan.BFQty & ",BFAmt = " & rStockOnVan.BFAmt & ",NetCost = " & rStockOnVan.NetCost & ",MinStock = " & rStockOnVan.MinStock & ",MaxStock = " & rStockOnVan.MaxStock & ",DamageQty = " & rStockOnVan.DamageQty & " WHERE VanNo = " & CSQ(rStockOnVan.VanNo) & " AND ItemCode =" & CSQ(rStockOnVan.ItemCode)

            Else

                cmdText = " INSERT INTO StockOnVan(VanNo,ItemCode,PackSize,OnhandQty,OnhandAmt,BFQty,BFAmt,NetCost,MinStock,MaxStock, DamageQty) VALUES( " & CSQ(rStockOnVan.VanNo) & "," & CSQ(rStockOnVan.ItemCode) & "," & rStockOnVan.PackSize & "," & rStockOnVan.OnhandQty & "," & rStockOnVan.OnhandAmt & "," & rStockOnVan.BFQty & "," & rStockOnVan.BFAmt & "," & rStockOnVan.NetCost & "," & rStockOnVan.MinStock & "," & rStockOnVan.MaxStock & "," & rStockOnVan.DamageQty & ")"
            End If
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_StockOnVan_Import = True
            Else
                Save_StockOnVan_Import = False
            End If
        Catch ex As Exception
            _ERR = CSQ(rStockOnVan.ItemCode) & " : " & ex.Message
            Save_StockOnVan_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Variant that leaves DamageQty out of both statements. An UPDATE keeps the stored damage
    ''' quantity and an INSERT leaves the column to the table. Errors are reported as in
    ''' Save_StockOnVan_Import, with the item code prefix.
    ''' </summary>
    Friend Function Save_StockOnVan_Import_2016_10_06(ByVal rStockOnVan As StockOnVanType) As Boolean
        Try
            If rStockOnVan.IsRecord Then
                cmdText = " UPDATE StockOnVan SET PackSize = " & rStockOnVan.PackSize & ",OnhandQty = " & rStockOnVan.OnhandQty & ",OnhandAmt = " & rStockOnVan.OnhandAmt & ",BFQty = " & rStockOnVan.BFQty & ",BFAmt = " & rStockOnVan.BFAmt & ",NetCost = " & rStockOnVan.NetCost & ",MinStock = " & rStockOnVan.MinStock & ",MaxStock = " & rStockOnVan.MaxStock & " WHERE VanNo = " & CSQ(rStockOnVan.VanNo) & " AND ItemCode =" & CSQ(rStockOnVan.ItemCode)

            Else

                cmdText = " INSERT INTO StockOnVan(VanNo,ItemCode,PackSize,OnhandQty,OnhandAmt,BFQty,BFAmt,NetCost,MinStock,MaxStock) VALUES( " & CSQ(rStockOnVan.VanNo) & "," & CSQ(rStockOnVan.ItemCode) & "," & rStockOnVan.PackSize & "," & rStockOnVan.OnhandQty & "," & rStockOnVan.OnhandAmt & "," & rStockOnVan.BFQty & "," & rStockOnVan.BFAmt & "," & rStockOnVan.NetCost & "," & rStockOnVan.MinStock & "," & rStockOnVan.MaxStock & ")"
            End If
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_StockOnVan_Import_2016_10_06 = True
            Else
                Save_StockOnVan_Import_2016_10_06 = False
            End If
        Catch ex As Exception
            _ERR = CSQ(rStockOnVan.ItemCode) & " : " & ex.Message
            Save_StockOnVan_Import_2016_10_06 = False
        End Try
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet, and returns the same object, with one van's rows plus ItemDesc,
    ''' Weight and Factor4 from Item. The van number is trimmed first, so " V01 " is sent as V01.
    ''' </summary>
    Function Select_StockOnVan(ByVal dsStock As DataSet, ByVal iVanNo As String) As DataSet
        Try
            cmdText = " SELECT S.VanNo,S.ItemCode,S.OnhandQty ,Item.ItemDesc,Item.Weight,Item.Factor4" & _
                  " FROM StockOnVan S INNER JOIN Item ON S.ItemCode = Item.ItemCode WHERE S.VanNo =" & CSQ(iVanNo.Trim)
            Call Fill_DataSet(dsStock, "StockOnVan")
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsStock
    End Function

    ''' <summary>
    ''' On-hand list for one van showing only non-zero quantities. DamageQty here is the constant 0,
    ''' not the stored column.
    ''' </summary>
    Friend Function Select_StockOnVan_View(ByRef dsStock As DataSet, ByVal iVanNo As String) As DataSet
        Try
            cmdText = " SELECT S.ItemCode, Item.ItemDesc, S.OnhandQty, 0 AS DamageQty" & _
             " FROM Item" & _
             " INNER JOIN StockOnVan S ON Item.ItemCode = S.ItemCode" & _
             " WHERE S.VanNo = " & CSQ(iVanNo) & _
             " AND (S.OnhandQty <> 0)" & _
             " ORDER BY S.ItemCode"
            Call Fill_DataSet(dsStock, "StockOnVan")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_StockOnVan_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsStock
    End Function

    ''' <summary>
    ''' Finds a van with IsWarehouse = 1 in the branch but selects from StockOnVan. A warehouse with
    ''' no stock rows therefore gives no row to read, and a stocked one matches once per item. Any
    ''' exception returns an empty string.
    ''' </summary>
    Friend Function Get_Warehouse_VanNo(ByVal iBranchCode As String) As String
        Try
            cmdText = " SELECT VanNo FROM StockOnVan WHERE VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE BranchCode = " & CSQ(iBranchCode) & " AND IsWarehouse = 1)"
            Get_Warehouse_VanNo = Execute_Scalar_String()
        Catch ex As Exception
            Get_Warehouse_VanNo = ""
        End Try

    End Function

    ''' <summary>
    ''' When no row matched and creation is allowed, it inserts one with PackSize 1, zeros elsewhere
    ''' and OnhandQty = iQty * Transaction. For example, iQty 5 with Increase False inserts -5, the
    ''' same value the UPDATE gives on a NULL quantity. Success needs exactly one affected row.
    ''' </summary>
    Friend Function Update_OnhandQty(ByVal iVanNo As String, ByVal iItemCode As String, ByVal iQty As Integer, ByVal Increase As Boolean, ByVal Is_Allow_To_CreateNew As Boolean) As Boolean
        'Is_Allow_To_CreateNew: If there are no record on StockOnVan, we can create a new record by using this option = True'
        Try
            ' Carries the sign of the change, so the INSERT fallback stores the same signed
            ' quantity the UPDATE would have applied to zero stock.
            Dim Transaction As Integer
            If Increase Then
                Transaction = 1
                cmdText = " UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) + " & iQty
            Else
                Transaction = -1
                cmdText = " UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) - " & iQty
            End If
            cmdText &= " WHERE VanNo = " & CSQ(iVanNo)
            cmdText &= " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            ' Only an UPDATE that found no row triggers the insert. With creation not allowed, a
            ' missing row ends in False and no log entry.
            If recordAffect = 0 And Is_Allow_To_CreateNew Then
                cmdText = " INSERT INTO StockOnVan(VanNo,ItemCode,PackSize,OnhandQty,OnhandAmt,BFQty,BFAmt,NetCost,MinStock,MaxStock"
                cmdText &= ",DamageQty"
                cmdText &= ")"
                cmdText &= " VALUES("
                cmdText &= " " & CSQ(iVanNo)
                cmdText &= "," & CSQ(iItemCode)
                cmdText &= "," & 1
                cmdText &= "," & iQty * Transaction
                cmdText &= ",0" 'OnhandAmt
                cmdText &= ",0" 'BFQty
                cmdText &= ",0" 'BFAmt
                cmdText &= ",0" 'NetCost
                cmdText &= ",0" 'MinStock
                cmdText &= ",0" 'MaxStock
                cmdText &= ",0" 'DamageQty
                cmdText &= ")"
                recordAffect = Execute_NonQuery()
            End If

            ' Success means exactly one affected row, unlike the positive-count tests elsewhere.
            ' The log receives the last cmdText, which is the INSERT text when the fallback ran,
            ' still with the update flag position.
            If recordAffect = 1 Then
                Update_OnhandQty = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_OnhandQty = False
            End If
        Catch ex As Exception
            Update_OnhandQty = False
            MessageBox.Show(ex.Message, "Update_OnhandQty", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Same relative update without the create option. It logs and returns True for any positive
    ''' count and returns False for a missing row.
    ''' </summary>
    Friend Function Update_OnhandQty1(ByVal iVanNo As String, ByVal iItemCode As String, ByVal iQty As Integer, ByVal Increase As Boolean) As Boolean
        Try
            If Increase Then
                cmdText = " UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) + " & iQty
            Else
                cmdText = " UPDATE StockOnVan SET OnhandQty = ISNULL(OnhandQty,0) - " & iQty
            End If
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Update_OnhandQty1 = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_OnhandQty1 = False
            End If
        Catch ex As Exception
            Update_OnhandQty1 = False
            MessageBox.Show(ex.Message, "Update_OnhandQty", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of Update_OnhandQty for DamageQty. The fallback insert puts zero in OnhandQty and the
    ''' signed quantity in DamageQty, and success here is any positive count rather than exactly
    ''' one.
    ''' </summary>
    Friend Function Update_DamageQty(ByVal iVanNo As String, ByVal iItemCode As String, ByVal iQty As Integer, ByVal Increase As Boolean, ByVal Is_Allow_To_CreateNew As Boolean) As Boolean
        Try
            Dim Transaction As Integer
            If Increase Then
                Transaction = 1
                cmdText = " UPDATE StockOnVan SET DamageQty = ISNULL(DamageQty,0) + " & iQty
            Else
                Transaction = -1
                cmdText = " UPDATE StockOnVan SET DamageQty = ISNULL(DamageQty,0) - " & iQty
            End If
            cmdText = cmdText & " WHERE VanNo = " & CSQ(iVanNo)
            cmdText = cmdText & " AND ItemCode = " & CSQ(iItemCode)
            recordAffect = Execute_NonQuery()
            If recordAffect = 0 And Is_Allow_To_CreateNew Then
                cmdText = " INSERT INTO StockOnVan(VanNo,ItemCode,PackSize,OnhandQty,OnhandAmt,BFQty,BFAmt,NetCost,MinStock,MaxStock"
                cmdText &= ",DamageQty"
                cmdText &= ")"
                cmdText &= " VALUES("
                cmdText &= " " & CSQ(iVanNo)
                cmdText &= "," & CSQ(iItemCode)
                cmdText &= "," & 1
                cmdText &= ",0" 'OnhandQty
                cmdText &= ",0" 'OnhandAmt
                cmdText &= ",0" 'BFQty
                cmdText &= ",0" 'BFAmt
                cmdText &= ",0" 'NetCost
                cmdText &= ",0" 'MinStock
                cmdText &= ",0" 'MaxStock
                ' The signed value goes last to line up with DamageQty, the final column in the
                ' list above; iQty 3 with Increase False stores -3.
                cmdText &= "," & iQty * Transaction
                cmdText &= ")"
                recordAffect = Execute_NonQuery()
            End If
            If recordAffect > 0 Then
                Update_DamageQty = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_DamageQty = False
            End If
        Catch ex As Exception
            Update_DamageQty = False
            MessageBox.Show(ex.Message, "Update_DamageQty", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' One row per item held under the warehouse. WHOnhandQty and WHDamageQty sum the warehouse's
    ''' own rows, whose VanNo equals the code. VanOnhandQty and VanDamageQty sum the rows of vans
    ''' with that WHCode and IsWarehouse = 0. A subquery with no matching rows yields NULL, not 0.
    ''' </summary>
    Friend Function Select_StockOnWarehouse_View(ByRef dsStock As DataSet, ByVal iWarehouseCode As String) As DataSet
        Try
            ' The outer WHERE and GROUP BY only decide which items appear: those with non-zero
            ' on-hand or damage stock in a van whose WHCode is the code. The figures come from the
            ' subqueries. For example, warehouse W1 holding 10 of an item while vans V1 and V2
            ' under W1 hold 3 and 4 gives WHOnhandQty 10 and VanOnhandQty 7.
            cmdText = " SELECT S.ItemCode, Item.ItemDesc" & _
                 " ,(SELECT SUM(StockOnVan.OnhandQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iWarehouseCode) & " GROUP BY StockOnVan.ItemCode ) AS WHOnhandQty" & _
                 " ,(SELECT SUM(StockOnVan.DamageQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iWarehouseCode) & " GROUP BY StockOnVan.ItemCode ) AS WHDamageQty" & _
                 " ,(SELECT SUM(StockOnVan.OnhandQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWarehouseCode) & " AND IsWarehouse = 0) GROUP BY StockOnVan.ItemCode ) AS VanOnhandQty" & _
                 " ,(SELECT SUM(StockOnVan.DamageQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWarehouseCode) & " AND IsWarehouse = 0) GROUP BY StockOnVan.ItemCode ) AS VanDamageQty" & _
                 " FROM Item" & _
                 " INNER JOIN StockOnVan S ON Item.ItemCode = S.ItemCode" & _
                 " INNER JOIN Van ON S.VanNo = Van.VanNo" & _
                 " WHERE S.VanNo IN (SELECT DISTINCT VanNo FROM Van WHERE WHCode = " & CSQ(iWarehouseCode) & ")" & _
                 " AND (S.OnhandQty <> 0 OR S.DamageQty <> 0)" & _
                 " GROUP BY S.ItemCode, Item.ItemDesc" & _
                 " ORDER BY S.ItemCode"
            Call Fill_DataSet(dsStock, "StockOnVan")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_StockOnWarehouse_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsStock
    End Function

    ''' <summary>
    ''' Same columns for the warehouse and one chosen van. The van sums use iVanNo instead of every
    ''' van with that WHCode, and the outer filter takes rows from just those two VanNo values.
    ''' </summary>
    Friend Function Select_StockOnWarehouse_View(ByRef dsStock As DataSet, ByVal iWarehouseCode As String, ByVal iVanNo As String) As DataSet
        Try
            cmdText = " SELECT S.ItemCode, Item.ItemDesc" & _
                 " ,(SELECT SUM(StockOnVan.OnhandQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iWarehouseCode) & " GROUP BY StockOnVan.ItemCode ) AS WHOnhandQty" & _
                 " ,(SELECT SUM(StockOnVan.DamageQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iWarehouseCode) & " GROUP BY StockOnVan.ItemCode ) AS WHDamageQty" & _
                 " ,(SELECT SUM(StockOnVan.OnhandQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iVanNo) & " GROUP BY StockOnVan.ItemCode ) AS VanOnhandQty" & _
                 " ,(SELECT SUM(StockOnVan.DamageQty) FROM StockOnVan WHERE StockOnVan.ItemCode = S.ItemCode AND StockOnVan.VanNo = " & CSQ(iVanNo) & " GROUP BY StockOnVan.ItemCode ) AS VanDamageQty" & _
                 " FROM Item" & _
                 " INNER JOIN StockOnVan S ON Item.ItemCode = S.ItemCode" & _
                 " INNER JOIN Van ON S.VanNo = Van.VanNo" & _
                 " WHERE S.VanNo IN (" & CSQ(iWarehouseCode) & "," & CSQ(iVanNo) & ")" & _
                 " AND (S.OnhandQty <> 0 OR S.DamageQty <> 0)" & _
                 " GROUP BY S.ItemCode, Item.ItemDesc" & _
                 " ORDER BY S.ItemCode"
            Call Fill_DataSet(dsStock, "StockOnVan")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Select_StockOnWarehouse_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsStock
    End Function


    ''' <summary>
    ''' Like GetStockOnVanByVanRange, but it takes an explicit comma-separated list of van numbers,
    ''' which Quote_VanNo_List turns into an IN list in place of a BETWEEN range.
    ''' </summary>
    Public Function GetStockOnVanByVanRange_New(ByVal iVanNo As String) As DataSet
        Try
            cmdText = "SELECT VanNo, ItemCode, PackSize, OnhandQty, OnhandAmt, BFQty, BFAmt, NetCost, MinStock, MaxStock"
            cmdText = cmdText & " FROM StockOnVan"
            cmdText = cmdText & " WHERE VanNo IN (" & Quote_VanNo_List(iVanNo) & ")"
            cmdText = cmdText & " ORDER BY VanNo, ItemCode"
            Dim dsStockOnVan As New DataSet
            Call Fill_DataSet(dsStockOnVan, "StockOnVan")
            GetStockOnVanByVanRange_New = dsStockOnVan
        Catch ex As Exception
            MessageBox.Show("Could not read StockOnVan data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GetStockOnVanByVanRange_New = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits a comma-separated list into items for an SQL IN list, passes each item through CSQ
    ''' and rejoins them with commas. A token in single quotes keeps its commas and has doubled
    ''' quotes undone. A bare token runs to the next comma and is trimmed. For example, V01 , 'A,B'
    ''' ,V03 gives three items: V01, A,B and V03.
    ''' </summary>
    Private Function Quote_VanNo_List(ByVal iVanList As String) As String
        Dim items As New List(Of String)
        ' A Nothing list returns an empty string before Regex is called.
        If iVanList Is Nothing Then Return ""
        ' Commas and whitespace between tokens match neither alternative, so the scan skips them.
        ' Because the second alternative cannot start on a comma or a space, an empty entry such
        ' as the one in V01,,V02 produces no item.
        For Each m As Match In Regex.Matches(iVanList, "'((?:[^']|'')*)'|([^,\s][^,]*)")
            If m.Groups(1).Success Then
                ' Group 1 succeeds only for a quoted token, and each doubled quote inside it
                ' becomes one, so 'A''1' yields A'1 before CSQ.
                items.Add(CSQ(m.Groups(1).Value.Replace("''", "'")))
            Else
                ' A bare token can pick up spaces before the next comma, as in "V01 ", so Trim
                ' removes them before CSQ.
                items.Add(CSQ(m.Groups(2).Value.Trim()))
            End If
        Next
        Return String.Join(",", items)
    End Function
End Class
