' Reads and writes program settings held in two tables. SysConf is a settings table that
' EditSysConf and Delete_SysConf treat as a whole, with no WHERE clause. SystemConf is a
' name/value table keyed by PropertyName with three value columns. Every method puts its SQL in
' the instance field cmdText (reached as Me.cmdText, so it comes from Database) and then calls one
' of the base Execute or Fill helpers, so each call overwrites the statement left by the previous
' one. Writes that change rows are recorded through LANRERO.Save_Log, and most failures are either
' shown in a MessageBox or swallowed and turned into a default return. Several getters pass
' SystemConf values through DecryptData on S3DES, which the save path does not apply, and Option
' Compare Text makes string comparisons in this file, including Select Case, case-insensitive.
Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports System.Data

Public Class SysConf
    Inherits Database
#Region " Structure "
    ''' <summary>
    ''' One field per SysConf column, in the same order as the column lists that AddSysConf and
    ''' EditSysConf build.
    ''' </summary>
    Public Structure SysConfType
        Dim VATTYPE As String
        Dim TaxRate As Single
        Dim SaftyFactor As Single
        Dim Password As String
        Dim TargetType As String
        Dim PromBy As String
        Dim DiscPromByItem1 As String
        Dim DiscPromByItem2 As String
        Dim DiscPromByItem3 As String
        Dim DiscPromByGroup1 As String
        Dim DiscPromByGroup2 As String
        Dim DiscPromByGroup3 As String
        Dim FreeItemPromByItem1 As String
        Dim FreeItemPromByItem2 As String
        Dim FreeItemPromByItem3 As String
        Dim FreeItemPromByGroup1 As String
        Dim FreeItemPromByGroup2 As String
        Dim FreeItemPromByGroup3 As String
        Dim DirectShipPromByItem1 As String
        Dim DirectShipPromByItem2 As String
        Dim DirectShipPromByItem3 As String
        Dim DirectShipPromByGroup1 As String
        Dim DirectShipPromByGroup2 As String
        Dim DirectShipPromByGroup3 As String
        Dim NumOrder As Short
        Dim IsHeadOffice As Short
    End Structure
#End Region
    ''' <summary>
    ''' Decryptor used by every SystemConf getter that returns decrypted text; one is created for
    ''' each SysConf instance.
    ''' </summary>
    Private S3DES As New SimpleTripleDES

    ''' <summary>
    ''' The query has no filter, so with several Branch rows the result depends on
    ''' Execute_Scalar_String; any exception is swallowed and leaves "".
    ''' </summary>
    Public Function Get_Branch_For_IR() As String
        Dim xBranchCode As String = ""
        Try
            cmdText = "select branchCode from Branch "
            xBranchCode = Me.Execute_Scalar_String
        Catch ex As Exception

        End Try
        Return xBranchCode
    End Function
    ''' <summary>
    ''' Same pattern as Get_Branch_For_IR: an unfiltered query on Company, giving "" on any
    ''' exception.
    ''' </summary>
    Public Function Get_Company_For_IR() As String
        Dim xCompanyCode As String = ""
        Try
            cmdText = "select CompanyID from Company "
            xCompanyCode = Me.Execute_Scalar_String
        Catch ex As Exception

        End Try
        Return xCompanyCode
    End Function
    ''' <summary>
    ''' Seeds default rows only when they are missing: the six Position rows if the Position table
    ''' is empty, and van '000' if it is absent. The Boolean result is never assigned, so it comes
    ''' back False.
    ''' </summary>
    Public Function Checking_Detault_Data() As Boolean
        Dim IsFound As Integer
        Try
            ' This counts any rows rather than specific codes, so a table holding even one custom
            ' position is left unseeded.
            cmdText = "SELECT COUNT(*) FROM position"
            IsFound = Me.Execute_Scalar_Integer
            If IsFound = 0 Then
                ' The six INSERTs are joined into one batch run by a single Execute_NonQuery, so
                ' they commit or roll back together.
                cmdText = " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('OTHER','OTHER','6');"
                cmdText += " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('P01','Sales','1');"
                cmdText += " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('P02','Supervisor','2');"
                cmdText += " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('P03','Manager','3');"
                cmdText += " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('P04','General Manager','4');"
                cmdText += " INSERT INTO Position (PositionCode,PositionName,PositionLevel) VALUES('P05','Director Manager','5');"
                Me.BEGIN_TRANS()
                ' Whether to commit depends only on a positive affected-row count from the batch.
                If Me.Execute_NonQuery > 0 Then
                    Me.COMMIT_TRANS()
                Else
                    Me.ROLLBACK_TRANS()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Checking_Detault_Data-position")
            Me.ROLLBACK_TRANS()
        End Try
        ' A separate Try keeps a failure in the Position step from skipping the Van step.
        Try
            ' Unlike the Position check, this looks for the specific code, so other vans do not
            ' stop '000' from being added.
            cmdText = "SELECT COUNT(*) FROM VAN WHERE VanNo ='000'"
            IsFound = Me.Execute_Scalar_Integer
            If IsFound = 0 Then
                cmdText = "INSERT INTO Van (VanNo,VanDesc) VALUES ('000','Van Default')"
                Me.BEGIN_TRANS()
                If Me.Execute_NonQuery > 0 Then
                    Me.COMMIT_TRANS()
                Else
                    Me.ROLLBACK_TRANS()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Checking_Detault_Data-VAN")
            Me.ROLLBACK_TRANS()
        End Try
    End Function
    ''' <summary>
    ''' Builds one INSERT, with the string columns passed through CSQ and the numeric fields
    ''' (TaxRate, SaftyFactor, NumOrder, IsHeadOffice) appended as text. It returns the affected-row
    ''' count from recordAffect; that field is not reset here, so on an exception the value returned
    ''' is whatever it held before.
    ''' </summary>
    Public Function AddSysConf(ByVal record As SysConfType) As Short
        Try
            cmdText = "INSERT INTO SysConf(VATTYPE, TaxRate, SaftyFactor, Password, TargetType, PromBy, DiscPromByItem1, DiscPromByItem2, DiscPromByItem3, DiscPromByGroup1, DiscPromByGroup2, DiscPromByGroup3, FreeItemPromByItem1, FreeItemPromByItem2, FreeItemPromByItem3, FreeItemPromByGroup1, FreeItemPromByGroup2, FreeItemPromByGroup3, DirectShipPromByItem1, DirectShipPromByItem2, DirectShipPromByItem3, DirectShipPromByGroup1, DirectShipPromByGroup2, DirectShipPromByGroup3, NumOrder, IsHeadOffice) VALUES("
            cmdText &= CSQ(record.VATTYPE) & ", "
            ' Single values are turned into text by VB string concatenation, so a TaxRate of 7
            ' adds "7, " to the statement.
            cmdText &= record.TaxRate & ", "
            cmdText &= record.SaftyFactor & ", "
            cmdText &= CSQ(record.Password) & ", "
            cmdText &= CSQ(record.TargetType) & ", "
            cmdText &= CSQ(record.PromBy) & ", "
            cmdText &= CSQ(record.DiscPromByItem1) & ", "
            cmdText &= CSQ(record.DiscPromByItem2) & ", "
            cmdText &= CSQ(record.DiscPromByItem3) & ", "
            cmdText &= CSQ(record.DiscPromByGroup1) & ", "
            cmdText &= CSQ(record.DiscPromByGroup2) & ", "
            cmdText &= CSQ(record.DiscPromByGroup3) & ", "
            cmdText &= CSQ(record.FreeItemPromByItem1) & ", "
            cmdText &= CSQ(record.FreeItemPromByItem2) & ", "
            cmdText &= CSQ(record.FreeItemPromByItem3) & ", "
            cmdText &= CSQ(record.FreeItemPromByGroup1) & ", "
            cmdText &= CSQ(record.FreeItemPromByGroup2) & ", "
            cmdText &= CSQ(record.FreeItemPromByGroup3) & ", "
            cmdText &= CSQ(record.DirectShipPromByItem1) & ", "
            cmdText &= CSQ(record.DirectShipPromByItem2) & ", "
            cmdText &= CSQ(record.DirectShipPromByItem3) & ", "
            cmdText &= CSQ(record.DirectShipPromByGroup1) & ", "
            cmdText &= CSQ(record.DirectShipPromByGroup2) & ", "
            cmdText &= CSQ(record.DirectShipPromByGroup3) & ", "
            cmdText &= record.NumOrder & ", "
            cmdText &= record.IsHeadOffice & ")"
            recordAffect = Me.Execute_NonQuery
            If recordAffect > 0 Then
                ' Inserts set the 1 in the second flag position; EditSysConf and Delete_SysConf
                ' set the third and fourth positions instead.
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not add new record to SysConf!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every SysConf row receives these values; the return and
    ''' exception behaviour match AddSysConf.
    ''' </summary>
    Public Function EditSysConf(ByVal record As SysConfType) As Short
        Try
            cmdText = "UPDATE SysConf SET "
            cmdText &= "VATTYPE = " & CSQ(record.VATTYPE) & ", "
            cmdText &= "TaxRate = " & record.TaxRate & ", "
            cmdText &= "SaftyFactor = " & record.SaftyFactor & ", "
            cmdText &= "Password = " & CSQ(record.Password) & ", "
            cmdText &= "TargetType = " & CSQ(record.TargetType) & ", "
            cmdText &= "PromBy = " & CSQ(record.PromBy) & ", "
            cmdText &= "DiscPromByItem1 = " & CSQ(record.DiscPromByItem1) & ", "
            cmdText &= "DiscPromByItem2 = " & CSQ(record.DiscPromByItem2) & ", "
            cmdText &= "DiscPromByItem3 = " & CSQ(record.DiscPromByItem3) & ", "
            cmdText &= "DiscPromByGroup1 = " & CSQ(record.DiscPromByGroup1) & ", "
            cmdText &= "DiscPromByGroup2 = " & CSQ(record.DiscPromByGroup2) & ", "
            cmdText &= "DiscPromByGroup3 = " & CSQ(record.DiscPromByGroup3) & ", "
            cmdText &= "FreeItemPromByItem1 = " & CSQ(record.FreeItemPromByItem1) & ", "
            cmdText &= "FreeItemPromByItem2 = " & CSQ(record.FreeItemPromByItem2) & ", "
            cmdText &= "FreeItemPromByItem3 = " & CSQ(record.FreeItemPromByItem3) & ", "
            cmdText &= "FreeItemPromByGroup1 = " & CSQ(record.FreeItemPromByGroup1) & ", "
            cmdText &= "FreeItemPromByGroup2 = " & CSQ(record.FreeItemPromByGroup2) & ", "
            cmdText &= "FreeItemPromByGroup3 = " & CSQ(record.FreeItemPromByGroup3) & ", "
            cmdText &= "DirectShipPromByItem1 = " & CSQ(record.DirectShipPromByItem1) & ", "
            cmdText &= "DirectShipPromByItem2 = " & CSQ(record.DirectShipPromByItem2) & ", "
            cmdText &= "DirectShipPromByItem3 = " & CSQ(record.DirectShipPromByItem3) & ", "
            cmdText &= "DirectShipPromByGroup1 = " & CSQ(record.DirectShipPromByGroup1) & ", "
            cmdText &= "DirectShipPromByGroup2 = " & CSQ(record.DirectShipPromByGroup2) & ", "
            cmdText &= "DirectShipPromByGroup3 = " & CSQ(record.DirectShipPromByGroup3) & ", "
            cmdText &= "NumOrder = " & record.NumOrder & ", "
            ' There is no trailing comma here, so the SET list ends with the last column.
            cmdText &= "IsHeadOffice = " & record.IsHeadOffice & ""
            recordAffect = Me.Execute_NonQuery
            If recordAffect > 0 Then
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not edit record to SysConf!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return recordAffect
    End Function
    ''' <summary>
    ''' Empties SysConf and returns True whether or not any row was deleted; only an exception gives
    ''' False. The log entry is written only when rows were removed.
    ''' </summary>
    Friend Function Delete_SysConf() As Boolean
        Try
            cmdText = "DELETE FROM SysConf"
            recordAffect = Me.Execute_NonQuery
            If recordAffect > 0 Then
                Delete_SysConf = True
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 0, 1, 0)
            Else
                Delete_SysConf = True
            End If
        Catch ex As Exception
            Delete_SysConf = False
            MessageBox.Show(ex.Message, "Delete_SysConf", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Function
    ''' <summary>
    ''' Shows the message and returns Nothing on error, so callers must check the result before
    ''' using the table.
    ''' </summary>
    Public Function GetSysConf() As DataTable
        Try
            Me.cmdText = "SELECT * FROM SysConf"
            Dim dt As New DataTable("SysConf")
            ' Fills the DataTable from the cmdText set just above, passing the name "SysConf" both
            ' to the constructor and to Fill_DataTable.
            Me.Fill_DataTable(dt, "SysConf")
            Return dt
        Catch ex As Exception
            MessageBox.Show("Could not read sysconf data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The Double from Execute_Scalar_Double is narrowed to Single. On an exception the function
    ''' shows the message and returns 0, its default.
    ''' </summary>
    Public Function GetVatRate() As Single
        Try
            cmdText = "SELECT TaxRate FROM SysConf"
            GetVatRate = Me.Execute_Scalar_Double
        Catch ex As Exception
            MessageBox.Show("Could not read TaxRate data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' On an exception the result stays Nothing, the default for String, after the message is
    ''' shown. The getters below follow the same single-column pattern.
    ''' </summary>
    Public Function GetVatType() As String
        Try
            cmdText = "SELECT VatType FROM SysConf"
            GetVatType = Me.Execute_Scalar_String
        Catch ex As Exception
            MessageBox.Show("Could not read VatType data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function GetTargetType() As String
        Try
            cmdText = "SELECT TargetType FROM SysConf"
            GetTargetType = Me.Execute_Scalar_String
        Catch ex As Exception
            MessageBox.Show("Could not read TargetType data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function GetPromBy() As String
        Try
            cmdText = "SELECT PromBy FROM SysConf"
            GetPromBy = Me.Execute_Scalar_String
        Catch ex As Exception
            MessageBox.Show("Could not read PromBy data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function GetSaftyFactor() As Single
        Try
            cmdText = "SELECT SaftyFactor FROM SysConf"
            GetSaftyFactor = Me.Execute_Scalar_Double
        Catch ex As Exception
            MessageBox.Show("Could not read SaftyFactor data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' The Integer from Execute_Scalar_Integer is narrowed to Short, so a value outside the Short
    ''' range throws an OverflowException, which the Catch turns into a message and a 0 result.
    ''' </summary>
    Public Function GetNumOrder() As Short
        Try
            cmdText = "SELECT NumOrder FROM SysConf"
            GetNumOrder = Me.Execute_Scalar_Integer
        Catch ex As Exception
            MessageBox.Show("Could not read NumOrder data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Public Function GetIsHeadOffice() As Short
        Try
            cmdText = "SELECT IsHeadOffice FROM SysConf"
            GetIsHeadOffice = Me.Execute_Scalar_Integer
        Catch ex As Exception
            MessageBox.Show("Could not read IsHeadOffice data!" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
#Region "    SystemConf "
    ''' <summary>
    ''' Carries one SystemConf row between Get_SystemConf and Save_SystemConf; IsRecord records
    ''' whether the row already exists and so decides between UPDATE and INSERT on save.
    ''' </summary>
    Public Structure SystemConf
        Friend IsRecord As Boolean
        Friend Seq As Integer
        Friend PropertyName As String
        Friend Value1 As String
        Friend Value2 As String
        Friend Value3 As String
    End Structure
    ''' <summary>
    ''' Updates the row matching both Seq and PropertyName when IsRecord is True, and otherwise
    ''' inserts a new one. Value1–3 are written as given, with no encryption in this method. Returns
    ''' True only when at least one row is affected, and logs the update or insert to match.
    ''' </summary>
    Friend Function Save_SystemConf _
    (ByVal rSystemConf As SystemConf) As Boolean
        Try
            If rSystemConf.IsRecord = True Then
                ' If Seq or PropertyName matches no existing row, the UPDATE affects 0 rows and
                ' the function returns False without inserting.
                cmdText = " UPDATE SystemConf SET Value1 = " & CSQ(rSystemConf.Value1) & _
                                             ",Value2 = " & CSQ(rSystemConf.Value2) & _
                                             ",Value3 = " & CSQ(rSystemConf.Value3) & _
                    " WHERE Seq = " & rSystemConf.Seq & _
                    " AND PropertyName = " & CSQ(rSystemConf.PropertyName)
            Else
                ' For a new row the caller supplies Seq, for example from Get_MaxSeq.
                cmdText = " INSERT INTO SystemConf(Seq,PropertyName,Value1,Value2,Value3) VALUES( " & rSystemConf.Seq & "," & CSQ(rSystemConf.PropertyName) & "," & CSQ(rSystemConf.Value1) & "," & CSQ(rSystemConf.Value2) & "," & CSQ(rSystemConf.Value3) & ")"
            End If
            ' recordAffect is the same field the SysConf writers use, so this call overwrites its
            ' value.
            recordAffect = Me.Execute_NonQuery
            If recordAffect >= 1 Then
                Save_SystemConf = True
                If rSystemConf.IsRecord = True Then
                    Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
                Else
                    Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 1, 0, 0, 0)
                End If
            Else
                Save_SystemConf = False
            End If
        Catch ex As Exception
            Save_SystemConf = False
            MessageBox.Show(ex.Message, "Save_SystemConf", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Function
    ''' <summary>
    ''' Loads the row for xPropertyName into rSystemConf and decrypts Value1–3. A missing row sets
    ''' IsRecord to False and PropertyName to the requested name, so a following Save_SystemConf
    ''' inserts, while Seq and the values keep what the caller passed in. Returns True unless an
    ''' exception occurs.
    ''' </summary>
    Friend Function Get_SystemConf _
    (ByRef rSystemConf As SystemConf, ByVal xPropertyName As String) As Boolean
        Try
            cmdText = " SELECT Seq,PropertyName,Value1,Value2,Value3 FROM SystemConf WHERE PropertyName = " _
            & CSQ(xPropertyName)
            Me.Execute_Reader()
            ' Only the "ODBC" connection type reads from the reader; for any other type
            ' rSystemConf is left unchanged and the function still returns True.
            Select Case LANRERO.Use_Connection_Type.ToUpper
                Case "ODBC"
                    If Me.Odbc_Dr.Read = True Then
                        rSystemConf.IsRecord = True
                        rSystemConf.Seq = CV.Integer(Me.Odbc_Dr("Seq"))
                        rSystemConf.PropertyName = CV.String(Me.Odbc_Dr("PropertyName"))
                        rSystemConf.Value1 = S3DES.DecryptData(CV.String(Me.Odbc_Dr("Value1")))
                        rSystemConf.Value2 = S3DES.DecryptData(CV.String(Me.Odbc_Dr("Value2")))
                        rSystemConf.Value3 = S3DES.DecryptData(CV.String(Me.Odbc_Dr("Value3")))
                    Else
                        rSystemConf.IsRecord = False
                        rSystemConf.PropertyName = xPropertyName
                    End If
                    ' Closes the reader opened by Execute_Reader before the method returns.
                    Me.Odbc_Dr.Close()
            End Select
            Get_SystemConf = True
        Catch ex As Exception
            Get_SystemConf = False
            MessageBox.Show(ex.Message, "Get_SystemConf", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Function
    ''' <summary>
    ''' Returns the next free Seq as MAX(Seq) plus 1, so a highest Seq of 7 gives 8. If the query
    ''' throws, the result is 0 + 1 = 1.
    ''' </summary>
    Friend Function Get_MaxSeq() As Integer
        Get_MaxSeq = 0
        Try
            cmdText = " SELECT MAX(Seq) FROM SystemConf"
            Get_MaxSeq = Me.Execute_Scalar_Integer
        Catch ex As Exception
            Get_MaxSeq = 0
        End Try
        Get_MaxSeq += 1
    End Function
    ''' <summary>
    ''' Fills the "SystemConfig" table of the caller's DataSet, ordered by Seq and then
    ''' PropertyName. Value1–3 stay in their stored form and are not decrypted. Select_SystemConfig
    ''' below runs the same query into the same table name.
    ''' </summary>
    Friend Function Select_SystemConf(ByRef dsData As DataSet) As Boolean
        Try
            cmdText = " SELECT Seq,PropertyName,Value1,Value2,Value3 FROM SystemConf ORDER BY Seq,PropertyName"
            Me.Fill_DataSet(dsData, "SystemConfig")
            Select_SystemConf = True
        Catch ex As Exception
            Select_SystemConf = False
            MessageBox.Show(ex.Message, "Select_SystemConfig", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Friend Function Select_SystemConfig(ByRef dsData As DataSet) As Boolean
        Try
            cmdText = " SELECT Seq,PropertyName,Value1,Value2,Value3 FROM SystemConf ORDER BY Seq,PropertyName"
            Me.Fill_DataSet(dsData, "SystemConfig")
            Select_SystemConfig = True
        Catch ex As Exception
            Select_SystemConfig = False
            MessageBox.Show(ex.Message, "Select_SystemConfig", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Returns Value1 as stored, without DecryptData, or "" on any exception;
    ''' Get_SystemConfig_Value1 is the version that decrypts.
    ''' </summary>
    Friend Function Get_SystemConfig_Value1_NoEncypt(ByVal xPropertyName As String) As String
        Get_SystemConfig_Value1_NoEncypt = ""
        Try
            cmdText = " SELECT Value1 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            Get_SystemConfig_Value1_NoEncypt = Me.Execute_Scalar_String
        Catch ex As Exception
            Get_SystemConfig_Value1_NoEncypt = ""
        End Try
    End Function
    ''' <summary>
    ''' Any exception, including one thrown by DecryptData, is swallowed and gives "".
    ''' </summary>
    Friend Function Get_SystemConfig_Value1(ByVal xPropertyName As String) As String
        Get_SystemConfig_Value1 = ""
        Try
            cmdText = " SELECT Value1 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            Get_SystemConfig_Value1 = S3DES.DecryptData(Me.Execute_Scalar_String)
        Catch ex As Exception
            Get_SystemConfig_Value1 = ""
        End Try
    End Function
    ''' <summary>
    ''' Treats a Value1 of 0 as unset and uses 4 instead, so a stored "2" gives 2 and a stored "0"
    ''' gives 4. The value is both assigned to the ByRef argument and returned, and an exception
    ''' also gives 4. Value1 is read without decryption here.
    ''' </summary>
    Friend Function Get_SystemConfig_Use_Round_Digit(ByVal xPropertyName As String, ByRef xLANRERO_Use As Integer) As Integer
        Try
            cmdText = " SELECT Value1 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            xLANRERO_Use = Me.Execute_Scalar_Integer
            If xLANRERO_Use = 0 Then
                xLANRERO_Use = 4
            End If
        Catch ex As Exception
            xLANRERO_Use = 4
        End Try
        Return xLANRERO_Use
    End Function
    ''' <summary>
    ''' Same as Get_SystemConfig_Value1, but for the Value2 column.
    ''' </summary>
    Friend Function Get_SystemConfig_Value2(ByVal xPropertyName As String) As String
        Get_SystemConfig_Value2 = ""
        Try
            cmdText = " SELECT Value2 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            Get_SystemConfig_Value2 = S3DES.DecryptData(Me.Execute_Scalar_String)
        Catch ex As Exception
            Get_SystemConfig_Value2 = ""
        End Try
    End Function
    ''' <summary>
    ''' Same as Get_SystemConfig_Value1, but for the Value3 column.
    ''' </summary>
    Friend Function Get_SystemConfig_Value3(ByVal xPropertyName As String) As String
        Get_SystemConfig_Value3 = ""
        Try
            cmdText = " SELECT Value3 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            Get_SystemConfig_Value3 = S3DES.DecryptData(Me.Execute_Scalar_String)
        Catch ex As Exception
            Get_SystemConfig_Value3 = ""
        End Try
    End Function
    ''' <summary>
    ''' Passes the undecrypted Value1 back through the ByRef argument, or "" on an exception. The
    ''' Boolean result is never assigned, so it returns False.
    ''' </summary>
    Friend Function Get_SystemConfig_Value1_String(ByVal xPropertyName As String, ByRef LANRERO_Use As String) As Boolean
        Try
            cmdText = " SELECT Value1 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            LANRERO_Use = Me.Execute_Scalar_String
        Catch ex As Exception
            LANRERO_Use = ""
        End Try
    End Function
    ''' <summary>
    ''' The decrypted text is converted implicitly to Integer, so "12" gives 12, while text that is
    ''' not numeric throws and the Catch sets 0. As above, the Boolean result is never assigned.
    ''' </summary>
    Friend Function Get_SystemConfig_Value1_Integer(ByVal xPropertyName As String, ByRef LANRERO_Use As Integer) As Boolean
        Try
            cmdText = " SELECT Value1 FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            LANRERO_Use = S3DES.DecryptData(Me.Execute_Scalar_String)
        Catch ex As Exception
            LANRERO_Use = 0
        End Try
    End Function
    ''' <summary>
    ''' True when at least one row has this PropertyName, whatever its values hold; any exception
    ''' reports False.
    ''' </summary>
    Friend Function Exist_SystemConfig(ByVal xPropertyName As String) As Boolean
        Try
            cmdText = " SELECT COUNT(PropertyName) FROM SystemConf WHERE PropertyName = " & CSQ(xPropertyName)
            recordAffect = Me.Execute_Scalar_Integer
            If recordAffect > 0 Then
                Exist_SystemConfig = True
            Else
                Exist_SystemConfig = False
            End If
        Catch ex As Exception
            Exist_SystemConfig = False
        End Try
    End Function
    ''' <summary>
    ''' Writes the SQL Server GETDATE() result into Value1 on the server side, without encryption.
    ''' Returns True and logs only when at least one row matched, so a missing property is not
    ''' created.
    ''' </summary>
    Friend Function Update_SystemConfig_Value1_GETDATE(ByVal xPropertyName As String) As Boolean
        Try
            cmdText = " UPDATE SystemConf SET Value1 = GETDATE() WHERE PropertyName = " & CSQ(xPropertyName)
            recordAffect = Me.Execute_NonQuery
            If recordAffect >= 1 Then
                Update_SystemConfig_Value1_GETDATE = True
                Call LANRERO.Save_Log(LANRERO.CurrentTask, "", cmdText, 0, 0, 1, 0, 0)
            Else
                Update_SystemConfig_Value1_GETDATE = False
            End If
        Catch ex As Exception
            Update_SystemConfig_Value1_GETDATE = False
            MessageBox.Show(ex.Message, _
            "Update_SystemConfig_Value1_GETDATE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Stores the decrypted Value1 of 'DB_Version' in LANRERO.Database_Version and returns it;
    ''' ISNULL substitutes 'NON' for a NULL column before decryption. On an exception the shared
    ''' field keeps its earlier value, and that value is returned.
    ''' </summary>
    Friend Function Get_DB_Version() As String
        Try
            cmdText = " SELECT ISNULL(Value1,'NON') FROM SystemConf WHERE PropertyName = 'DB_Version'"
            ' Assigning the raw value first and then decrypting in place means that, if
            ' DecryptData throws, LANRERO.Database_Version is left holding the undecrypted text.
            LANRERO.Database_Version = Me.Execute_Scalar_String
            LANRERO.Database_Version = S3DES.DecryptData(LANRERO.Database_Version)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_DB_Version", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return LANRERO.Database_Version
    End Function
#End Region
End Class
