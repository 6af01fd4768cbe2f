Option Compare Text
Option Explicit On
Imports System.Data.Odbc
Imports System.Data.SqlClient

Public Class Province
    Inherits Database

    ''' <summary>
    ''' Holds one Province row in memory. AddProvince and EditProvince write ProvCode, ProvDesc and
    ''' AreaCode. The _Import variants write only ProvCode and ProvDesc. Get_Province fills the
    ''' record back from the table.
    ''' </summary>
    Public Structure ProvinceType
        ''' <summary>
        ''' Only Get_Province sets this. It is True when the lookup found a row and False when it
        ''' did not; in the second case only ProvCode is filled in.
        ''' </summary>
        Friend IsRecord As Boolean

        Public ProvCode As String
        Public ProvDesc As String
        Friend CompanyID As String
        Friend AreaCode As String
    End Structure

    ''' <summary>
    ''' Holds the last failure text from the _Import methods, which report errors here instead of
    ''' showing a message box. Those methods only ever assign it and never clear it, so a caller
    ''' should read it only after an _Import call has returned False.
    ''' </summary>
    Friend Property ERR() As String
        Get
            Return _ERR
        End Get
        Set(ByVal Value As String)
            _ERR = Value
        End Set
    End Property
    Private _ERR As String

    ''' <summary>
    ''' Reads the single ProvDesc for a code through a scalar query. If the query throws, the error
    ''' is shown and the empty string set just below is returned.
    ''' </summary>
    Public Function GetProvinceDesc(ByVal iProvCode As String) As String
        ' Starts as the empty string, so a failed read still returns a non-null value.
        Dim ry As String = ""
        Try
            cmdText = "SELECT ProvDesc FROM Province"
            cmdText += " WHERE ProvCode = " & CSQ(iProvCode)

            ' The statement built in cmdText just above is the one this call runs.
            ry = Execute_Scalar_String()
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "GetProvinceDesc", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ry
    End Function

    ''' <summary>
    ''' Returns every province with its AreaCode, sorted by description. On failure the error is
    ''' shown and an empty DataSet is returned, never Nothing, so callers can bind the result
    ''' without a null check.
    ''' </summary>
    Public Function GetProvinceAll() As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT ProvCode, ProvDesc, AreaCode"
            cmdText += " FROM Province"
            cmdText += " ORDER BY ProvDesc"

            Fill_DataSet(ds, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "GetProvinceAll", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Runs the same query as GetProvinceAll, ordered by ProvDesc, but without AreaCode. The result
    ''' lands in a table named "Province".
    ''' </summary>
    Public Function GetProvinceAll_SortByName() As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT ProvCode, ProvDesc"
            cmdText += " FROM Province"
            cmdText += " ORDER BY ProvDesc"

            Fill_DataSet(ds, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "GetProvinceAll_SortByName", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns at most the rows matching one code, with no AreaCode column. On error the DataSet
    ''' comes back empty instead of Nothing.
    ''' </summary>
    Public Function GetProvince(ByVal iProvCode As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT ProvCode, ProvDesc"
            cmdText += " FROM Province"
            cmdText += " WHERE ProvCode = " & CSQ(iProvCode)

            Fill_DataSet(ds, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "GetProvince", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns the count of rows that have this code, so 0 means the code is free. If the query
    ''' throws, the message is shown and the Int16 default of 0 comes back, which looks the same as
    ''' "not found".
    ''' </summary>
    Public Function IsExist(ByVal id As String) As Int16
        Dim ry As Int16
        Try
            cmdText = "select count(*) from Province where ProvCode =" & csq(id)
            ry = Execute_Scalar_Integer()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return ry
    End Function

    ''' <summary>
    ''' Interactive insert. It returns the affected-row count, normally 1 or 0, and writes an audit
    ''' entry only when a row was actually inserted.
    ''' </summary>
    Public Function AddProvince(ByVal record As ProvinceType) As Int16
        Try
            cmdText = " INSERT INTO Province(ProvCode, ProvDesc, AreaCode)"
            cmdText += " VALUES("
            cmdText += CSQ(record.ProvCode)
            cmdText += ", " & CSQ(record.ProvDesc)
            cmdText += "," & CSQ(record.AreaCode)
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                ' In the Save_Log flag slots, the 1 in the second slot marks an insert.
                ' EditProvince puts its 1 in the third slot and DeleteProvince puts its 1 in the
                ' fourth. The logged text is the exact SQL that ran.
                Save_Log(CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            ' Resetting to 0 makes sure a failure never returns a row count left over from an
            ' earlier call.
            recordAffect = 0
            MessageBox.Show("Could not add new record to province!" & vbNewLine & ex.Message, "AddProvince", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Silent insert for bulk import, with no message box and no audit log. AreaCode is not in the
    ''' column list, so imported rows get whatever the table supplies for that column. Returns True
    ''' only when at least one row was affected.
    ''' </summary>
    Public Function AddProvince_Import(ByVal record As ProvinceType) As Boolean
        Try
            cmdText = "INSERT INTO Province(ProvCode, ProvDesc)"
            cmdText += " VALUES("
            cmdText += CSQ(record.ProvCode)
            cmdText += ", " & CSQ(record.ProvDesc)
            cmdText += ")"

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                ' When no exception occurred but nothing was inserted, the shared _ERR_MSG text is
                ' copied into ERR so the importer still has a reason to report.
                _ERR = _ERR_MSG
            End If

        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Interactive update keyed on ProvCode. It changes ProvDesc and AreaCode and returns the
    ''' affected-row count. A count of 0 means no row had that code, and in that case nothing is
    ''' logged.
    ''' </summary>
    Public Function EditProvince(ByVal record As ProvinceType) As Int16
        Try
            cmdText = " UPDATE Province SET"
            cmdText += " ProvDesc = " & CSQ(record.ProvDesc)
            cmdText += ", AreaCode = " & CSQ(record.AreaCode)
            cmdText += " WHERE ProvCode = " & CSQ(record.ProvCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show("Could not edit record to province!" & vbNewLine & ex.Message, "EditProvince", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function

    ''' <summary>
    ''' Import counterpart of EditProvince. It updates only ProvDesc, so an existing AreaCode is
    ''' kept. It returns False with ERR set when no row matched or the update threw.
    ''' </summary>
    Public Function EditProvince_Import(ByVal record As ProvinceType) As Boolean
        Try
            cmdText = "UPDATE Province SET"
            cmdText += " ProvDesc = " & CSQ(record.ProvDesc)
            cmdText += " WHERE ProvCode = " & CSQ(record.ProvCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                result = True
            Else
                result = False
                _ERR = _ERR_MSG
            End If
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True whenever the DELETE runs without an exception, even if no row had that code.
    ''' This differs from the Add and Edit import methods, which return False when no rows are
    ''' affected.
    ''' </summary>
    Public Function DeleteProvince_Import(ByVal iProvCode As String) As Boolean
        Try
            cmdText = "DELETE FROM Province"
            cmdText += " WHERE ProvCode = " & CSQ(iProvCode)

            recordAffect = Execute_NonQuery()
            result = True
        Catch ex As Exception
            _ERR = ex.Message
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Interactive delete. It returns the affected-row count, which is 0 both when the code was
    ''' absent and when an exception occurred. It logs only when a row was removed.
    ''' </summary>
    Public Function DeleteProvince(ByVal iProvCode As String) As Int16
        Try
            cmdText = "DELETE FROM Province"
            cmdText += " WHERE ProvCode = " & CSQ(iProvCode)

            recordAffect = Execute_NonQuery()
            If recordAffect > 0 Then
                Save_Log(CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            End If
        Catch ex As Exception
            recordAffect = 0
            MessageBox.Show("Could not delete record from province!" & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function


    ''' <summary>
    ''' Like GetProvince, but the result also includes the AreaCode column.
    ''' </summary>
    Friend Function Select_Province(ByVal iProvCode As String) As DataSet
        Dim ds As New DataSet
        Try
            cmdText = "SELECT ProvCode, ProvDesc, AreaCode FROM Province WHERE ProvCode = " & CSQ(iProvCode)

            Fill_DataSet(ds, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet rather than a new one and hands back that same instance, listing
    ''' all provinces ordered by code.
    ''' </summary>
    Friend Function Select_Province_View(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT ProvCode, ProvDesc FROM Province ORDER BY ProvCode"
            Fill_DataSet(dsData, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet with the single province matching the code. An unknown code
    ''' leaves the "Province" table empty.
    ''' </summary>
    Friend Function Select_Province_View(ByRef dsData As DataSet, ByVal iProvCode As String) As DataSet
        Try
            cmdText = " SELECT ProvCode, ProvDesc FROM Province WHERE ProvCode = " & CSQ(iProvCode)
            Fill_DataSet(dsData, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province_View", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Builds a combo-box source. Placeholder rows are given fixed Seq values below the real rows'
    ''' Seq of 2, and ORDER BY Seq then ProvDesc keeps them on top. With HaveAllSelect True the
    ''' order is ' #0Select', ' #1ALL', then the provinces alphabetically. With False, only '
    ''' #0Select' comes before the provinces.
    ''' </summary>
    Public Function Select_Province_Combobox_Select(ByRef dsData As DataSet, ByVal HaveAllSelect As Boolean) As DataSet
        Try
            cmdText = " SELECT ' #0Select' AS ProvCode,'== Select Province ==' AS ProvDesc, 0 AS Seq"
            cmdText += " UNION "
            If HaveAllSelect Then
                cmdText += " SELECT ' #1ALL' AS ProvCode,'== Select All ==' AS ProvDesc, 1 AS Seq"
                ' Each optional block ends with UNION, so the province SELECT that follows always
                ' completes a valid statement whichever branch was taken.
                cmdText += " UNION "
            End If
            cmdText += " SELECT ProvCode,ProvDesc, 2 AS Seq"
            cmdText += " FROM Province"
            ' ORDER BY applies to the whole UNION result. Plain UNION also drops exact duplicate
            ' rows.
            cmdText += " ORDER BY Seq,ProvDesc"
            Fill_DataSet(dsData, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Same as the HaveAllSelect case, but without the ' #0Select' row, so the list starts with '
    ''' #1ALL' at Seq 1.
    ''' </summary>
    Public Function Select_Province_Combobox_SelectALL(ByRef dsData As DataSet) As DataSet
        Try
            cmdText = " SELECT ' #1ALL' AS ProvCode,'== Select All ==' AS ProvDesc, 1 AS Seq"
            cmdText += " UNION "
            cmdText += " SELECT ProvCode,ProvDesc, 2 AS Seq"
            cmdText += " FROM Province"
            cmdText += " ORDER BY Seq,ProvDesc"
            Fill_DataSet(dsData, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Friend single-argument form. It has only the ' #0Select' placeholder at Seq 0, and real rows
    ''' carry Seq 1 instead of 2. The ordering is unchanged: the placeholder comes first, then
    ''' provinces by description.
    ''' </summary>
    Friend Function Select_Province_Combobox_Select(ByRef dsData As DataSet) As DataSet
        Try

            cmdText = " SELECT ' #0Select' AS ProvCode,'== Select Province ==' AS ProvDesc, 0 AS Seq UNION"
            cmdText += " SELECT ProvCode,ProvDesc, 1 AS Seq FROM Province ORDER BY Seq,ProvDesc"
            Fill_DataSet(dsData, "Province")
        Catch ex As Exception
            MessageBox.Show("Could not read province data!" & vbNewLine & ex.Message, "Select_Province_Combobox_Select", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return dsData
    End Function

    ''' <summary>
    ''' Reads one province into a ProvinceType. Callers check IsRecord to tell a found row from a
    ''' missing one. If the query throws, the error is shown and a record with IsRecord False and
    ''' empty fields is returned.
    ''' </summary>
    Friend Function Get_Province(ByVal iProvCode As String) As ProvinceType
        Dim rec As New ProvinceType
        Try
            cmdText = " SELECT ProvCode,ProvDesc,AreaCode"
            cmdText += " FROM Province"
            cmdText += " WHERE ProvCode = " & CSQ(iProvCode)

            Execute_Reader()
            ' Rows are read only on the ODBC path. For any other connection type the record is
            ' returned with its defaults: IsRecord False and every string Nothing.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Odbc_Dr.Read Then
                        rec.IsRecord = True
                        rec.ProvCode = CV.String(Odbc_Dr("ProvCode"))
                        rec.ProvDesc = CV.String(Odbc_Dr("ProvDesc"))
                        rec.AreaCode = CV.String(Odbc_Dr("AreaCode"))
                    Else
                        ' Echoing the requested code back means a not-found result still carries
                        ' the code that was looked up.
                        rec.IsRecord = False
                        rec.ProvCode = iProvCode
                    End If
                    ' Closed on both the found and the not-found branches so the reader does not
                    ' stay open after this lookup.
                    Odbc_Dr.Close()

            End Select
        Catch ex As Exception
            MessageBox.Show("Could not read Province data!" & vbNewLine & ex.Message, "Get_Province", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
        Return rec
    End Function
End Class
