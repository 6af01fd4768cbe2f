' Provides data access for the Amphur table. Each method builds a SQL string in cmdText and then
' runs it through Fill_DataSet, Execute_Scalar_String, Execute_Scalar_Integer or Execute_NonQuery.
' Read methods return DataSets whose table is named "Amphur", and some of them join Province to
' add ProvDesc. Write methods report the outcome as a Boolean or an affected-row count.
' Interactive variants show a MessageBox on failure and, on success, pass the statement just run
' to Save_Log, so the log call must come after the execute and before cmdText is rebuilt. The
' _Import variants leave failure text in ERR and write no log.
Option Compare Text
Option Explicit On
Public Class Amphur
    Inherits Database

    ''' <summary>
    ''' Carries one row's values into AddAmphur, EditAmphur and their _Import variants. Only
    ''' AmphurCode, AmphurDesc and ProvCode reach the SQL. Members declared with Dim in a Structure
    ''' are Public.
    ''' </summary>
    Public Structure AmphurType
        Dim AmphurCode As String
        Dim AmphurDesc As String
        Dim ProvCode As String
        Friend CompanyID As String
    End Structure

    Private _ERR As String
    ''' <summary>
    ''' Holds the last failure text from the _Import methods: the exception message, or _ERR_MSG
    ''' when a statement ran but matched no row. It is set only on failure, so clear it before a
    ''' batch to tell new errors from old ones.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal Value As String)
            _ERR = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the description for one code. If the query throws, it returns "", because R starts
    ''' empty and the Catch only shows a dialog.
    ''' </summary>
    Public Function GetAmphurDesc(ByVal iAmphurCode As String) As String
        Dim R As String = ""
        Try
            cmdText = "SELECT AmphurDesc FROM Amphur"
            cmdText = cmdText & " WHERE AmphurCode = " & CSQ(iAmphurCode)
            R = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Lists every amphur with its province name, grouped by province name and then by code. The
    ''' INNER JOIN drops amphurs whose ProvCode has no Province row. On failure it shows a dialog
    ''' and returns Nothing, so callers must check the result before reading Tables.
    ''' </summary>
    Public Function GetAmphurAll() As DataSet
        Try

            cmdText = " SELECT a.AmphurCode, a.AmphurDesc, a.ProvCode"
            cmdText &= " ,p.ProvDesc"
            cmdText &= " FROM Amphur a"
            cmdText &= " INNER JOIN Province p ON a.ProvCode = p.ProvCode"
            cmdText &= " ORDER BY  p.ProvDesc,a.AmphurCode"
            Dim ds As DataSet = New DataSet
            Fill_DataSet(ds, "Amphur")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Single-table lookup by code alone. Unlike the two-argument overload, it returns no ProvDesc
    ''' column. If the same code exists under several provinces, all of those rows come back.
    ''' </summary>
    Public Function GetAmphur(ByVal iAmphurCode As String) As DataSet
        Try
            cmdText = "SELECT AmphurCode, AmphurDesc, ProvCode FROM Amphur"
            cmdText = cmdText & " WHERE AmphurCode = " & CSQ(iAmphurCode)
            Dim ds As DataSet = New DataSet
            Fill_DataSet(ds, "Amphur")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matches on both code and province and adds ProvDesc through the join. A pair whose province
    ''' has no Province row yields an empty table, not Nothing.
    ''' </summary>
    Public Function GetAmphur(ByVal iAmphurCode As String, ByVal iProvinceCode As String) As DataSet
        Try
            cmdText = " SELECT a.AmphurCode, a.AmphurDesc, a.ProvCode"
            cmdText &= " ,p.ProvDesc"
            cmdText &= " FROM Amphur a"
            cmdText &= " INNER JOIN Province p ON a.ProvCode = p.ProvCode"
            cmdText &= " WHERE a.AmphurCode = " & CSQ(iAmphurCode)
            cmdText &= " AND a.ProvCode = " & CSQ(iProvinceCode)
            cmdText &= " ORDER BY  a.ProvCode,a.AmphurCode"
            Dim ds As DataSet = New DataSet
            Fill_DataSet(ds, "Amphur")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Public Function GetAmphurByProvince(ByVal iProvCode As String) As DataSet
        Try
            cmdText = "SELECT AmphurCode, AmphurDesc, ProvCode"
            cmdText &= " FROM Amphur"
            cmdText = cmdText & " WHERE ProvCode = " & CSQ(iProvCode)
            cmdText &= " ORDER BY AmphurCode"
            Dim ds As DataSet = New DataSet
            Fill_DataSet(ds, "Amphur")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same filter as GetAmphurByProvince but orders by AmphurDesc instead of AmphurCode.
    ''' </summary>
    Public Function GetAmphurByProvince_SortByName(ByVal iProvCode As String) As DataSet
        Try
            cmdText = "SELECT AmphurCode, AmphurDesc, ProvCode"
            cmdText &= " FROM Amphur"
            cmdText = cmdText & " WHERE ProvCode = " & CSQ(iProvCode)
            cmdText &= " ORDER BY AmphurDesc"
            Dim ds As DataSet = New DataSet
            Fill_DataSet(ds, "Amphur")
            Return ds
        Catch ex As Exception
            MessageBox.Show("Could not read amphur data!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns how many rows carry this code: 0 means absent, and more than 1 means the code
    ''' repeats. The count is narrowed to Int16, so a value above 32767 makes CShort throw, lands in
    ''' the Catch and returns 0.
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Int16
        Try
            cmdText = "select count(*) from Amphur where AmphurCode =" & CSQ(id)
            Return CShort(Execute_Scalar_Integer())
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return 0
    End Function

    Public Function AddAmphur(ByVal record As AmphurType) As Boolean
        Try
            cmdText = " INSERT INTO Amphur(AmphurCode, AmphurDesc, ProvCode)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.AmphurCode)
            cmdText &= ", " & CSQ(record.AmphurDesc)
            cmdText &= ", " & CSQ(record.ProvCode)
            cmdText &= ")"
            ' recordAffect receives the row count from the insert. Only a positive count returns
            ' True and writes a log entry.
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddAmphur = True
                ' Save_Log receives cmdText after the insert, so it records the exact statement
                ' that ran. The single 1 among the numeric arguments sits in a different position
                ' for insert, update and delete.
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            Else
                AddAmphur = False
            End If
        Catch ex As Exception
            AddAmphur = False
            MessageBox.Show("Could not add new record to amphur!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same insert as AddAmphur but shows no dialog and writes no log. Failure text goes
    ''' to ERR, so a loop over imported rows is not interrupted.
    ''' </summary>
    Public Function AddAmphur_Import(ByVal record As AmphurType) As Boolean
        Try
            cmdText = " INSERT INTO Amphur(AmphurCode, AmphurDesc, ProvCode)"
            cmdText &= " VALUES("
            cmdText &= CSQ(record.AmphurCode)
            cmdText &= "," & CSQ(record.AmphurDesc)
            cmdText &= "," & CSQ(record.ProvCode)
            cmdText &= ")"
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                AddAmphur_Import = True
            Else
                AddAmphur_Import = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            AddAmphur_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Matches on AmphurCode only, so it can move an amphur to another province. If the code
    ''' repeats, it updates every row that carries it. Returns False when no row matched.
    ''' </summary>
    Public Function EditAmphur(ByVal record As AmphurType) As Boolean
        Try
            cmdText = " UPDATE Amphur SET"
            cmdText &= " AmphurDesc = " & CSQ(record.AmphurDesc)
            cmdText &= ", ProvCode = " & CSQ(record.ProvCode)
            cmdText &= " WHERE AmphurCode = " & CSQ(record.AmphurCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                EditAmphur = True
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                EditAmphur = False
            End If
        Catch ex As Exception
            EditAmphur = False
            MessageBox.Show("Could not edit record to amphur!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Keys on code and province together and changes only the description, so rows under other
    ''' provinces are left alone. A pair that is not found returns False and puts _ERR_MSG in ERR.
    ''' </summary>
    Public Function EditAmphur_Import(ByVal record As AmphurType) As Boolean
        Try
            cmdText = " UPDATE Amphur SET"
            cmdText &= " AmphurDesc = " & CSQ(record.AmphurDesc)
            cmdText &= " WHERE AmphurCode = " & CSQ(record.AmphurCode)
            cmdText &= " AND ProvCode = " & CSQ(record.ProvCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                EditAmphur_Import = True
            Else
                EditAmphur_Import = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            EditAmphur_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without throwing, even if it matched no row.
    ''' recordAffect holds the actual count.
    ''' </summary>
    Public Function DeleteAmphur_Import(ByVal iAmphurCode As String, ByVal iProvCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Amphur"
            cmdText = cmdText & " WHERE AmphurCode = " & CSQ(iAmphurCode)
            cmdText = cmdText & " AND ProvCode = " & CSQ(iProvCode)
            recordAffect = Execute_NonQuery()
            DeleteAmphur_Import = True
        Catch ex As Exception
            _ERR = ex.Message
            DeleteAmphur_Import = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by code across all provinces and returns the affected-row count narrowed to Int16.
    ''' This overload writes no log entry; the two-argument overload logs when a row was removed.
    ''' </summary>
    Public Function DeleteAmphur(ByVal iAmphurCode As String) As Int16
        Try
            cmdText = "DELETE FROM Amphur"
            cmdText = cmdText & " WHERE AmphurCode = " & CSQ(iAmphurCode)
            recordAffect = Execute_NonQuery()
        Catch ex As Exception
            MessageBox.Show("Could not delete record from amphur!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function

    Public Function DeleteAmphur(ByVal iAmphurCode As String, ByVal iProvCode As String) As Int16
        Try
            cmdText = "DELETE FROM Amphur"
            cmdText = cmdText & " WHERE AmphurCode = " & CSQ(iAmphurCode)
            cmdText = cmdText & " AND ProvCode = " & CSQ(iProvCode)
            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not delete record from amphur!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return CShort(recordAffect)
    End Function

    ''' <summary>
    ''' Fills the caller's dsData, passed ByRef, with a placeholder row, an optional all row and
    ''' then the province's amphurs, and returns the same object. Seq forces the order. With
    ''' HaveAllSelect True and amphurs named B and A, the rows come out as ' #0Select' (0), ' #1ALL'
    ''' (1), A (2), B (2). UNION also removes duplicate rows. If the query fails, dsData comes back
    ''' as the caller passed it.
    ''' </summary>
    Friend Function Select_Amphur_Combobox_Select(ByRef dsData As DataSet, ByVal iProvCode As String, ByVal HaveAllSelect As Boolean) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS AmphurCode,'== Select Amphur==' AS AmphurDesc, 0 AS Seq"
            cmdText &= " UNION "
            If HaveAllSelect Then
                cmdText &= " SELECT ' #1ALL' AS AmphurCode,'== Select All ==' AS AmphurDesc, 1 AS Seq"
                cmdText &= " UNION "
            End If
            cmdText &= " SELECT AmphurCode,AmphurDesc, 2 AS Seq"
            cmdText &= " FROM Amphur"
            cmdText = cmdText & " WHERE ProvCode = " & CSQ(iProvCode)
            cmdText &= " ORDER BY Seq,AmphurDesc"
            Fill_DataSet(dsData, "Amphur")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Amphur_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Puts only the all row ahead of the amphurs. Its Seq of 1, against 2 for real rows, keeps it
    ''' first whatever its AmphurDesc.
    ''' </summary>
    Friend Function Select_Amphur_Combobox_SelectALL(ByRef dsData As DataSet, ByVal iProvCode As String) As DataSet
        Try

            cmdText = " SELECT ' #1ALL' AS AmphurCode,'== Select All ==' AS AmphurDesc, 1 AS Seq"
            cmdText &= " UNION "
            cmdText &= " SELECT AmphurCode,AmphurDesc, 2 AS Seq"
            cmdText &= " FROM Amphur"
            cmdText = cmdText & " WHERE ProvCode = " & CSQ(iProvCode)
            cmdText &= " ORDER BY Seq,AmphurDesc"
            Fill_DataSet(dsData, "Amphur")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Amphur_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Omits the all row. Real rows take Seq 1 here rather than 2, which still sorts them after the
    ''' Seq 0 placeholder.
    ''' </summary>
    Friend Function Select_Amphur_Combobox_Select(ByRef dsData As DataSet, ByVal iProvCode As String) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS AmphurCode,'== Select Amphur==' AS AmphurDesc, 0 AS Seq UNION"
            cmdText &= " SELECT AmphurCode,AmphurDesc, 1 AS Seq FROM Amphur WHERE ProvCode = " & CSQ(iProvCode) & " ORDER BY Seq,AmphurDesc"
            Fill_DataSet(dsData, "Amphur")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Amphur_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function


End Class
