' Imports master data, price lists, customer data, document mappings and stock movements from text
' files in one interface folder into the application's tables, with one method for each file type.
' Each import passes its fixed file name to ImportData.Create_Temp_File, reads that file through
' the shared DatabaseText reader into a DataSet, and walks the rows inside one transaction of the
' matching data object, usually trying an edit first and an add second while it counts rows in an
' ImportData.AffectRow. A row whose save fails with an error message is written to a ".err" file
' beside the source and skipped, while an exception outside the per-row handling rolls back the
' whole file. InterfacePath must be set, a DatabaseText supplied through the constructor, and
' Get_System_Company_Branch called before the imports that stamp company or branch codes. Option
' Compare Text makes every string =, <> and Select Case comparison in this file case-insensitive,
' so a DocType of "a" matches "A".
Option Compare Text

Public Class Import

    ''' <summary>
    ''' Each import method declares its own local Result, which hides this shared field inside that
    ''' method.
    ''' </summary>
    Shared Result As Boolean = False
    ''' <summary>
    ''' Folder that every path in this class is built from, by appending a backslash and a file
    ''' name: a folder X gives X\Province.txt and X\Province.err. It is set only through the
    ''' write-only InterfacePath property and is shared by all imports.
    ''' </summary>
    Shared _InterfacePath As String = ""
    ''' <summary>
    ''' Branch code loaded by Get_System_Company_Branch and stamped onto trip groups, auto-added
    ''' salesmen and employees, and the vans and transfer headers that Import_IR creates; it keeps
    ''' its previous value if that load fails.
    ''' </summary>
    Shared _Branch_Auto_System As String = ""
    ''' <summary>
    ''' Company code loaded by Get_System_Company_Branch and stamped onto regions, areas, customers
    ''' and auto-added salesmen and employees, so that method must run before those imports.
    ''' </summary>
    Shared _CompanyID_Auto_System As String = ""

    ''' <summary>
    ''' Shared reader that turns a file name in the interface folder into a DataSet whose first
    ''' table holds one row per record. Because it is Shared, building any Import object replaces it
    ''' for every caller, and Import_Customer and Import_Stock replace it again with a reader on
    ''' _InterfacePath.
    ''' </summary>
    Private Shared TextDB As DatabaseText

    ''' <summary>
    ''' Stores the given reader in the shared TextDB field, so the last Import constructed decides
    ''' which reader all Shared import methods use.
    ''' </summary>
    Public Sub New(ByVal TextDB_ As DatabaseText)
        TextDB = TextDB_
    End Sub

    ''' <summary>
    ''' Write-only: callers can set the folder but nothing outside the class can read it back, and
    ''' the value is shared by all imports.
    ''' </summary>
    Friend Shared WriteOnly Property InterfacePath() As String
        Set(ByVal value As String)
            _InterfacePath = value
        End Set
    End Property

    ''' <summary>
    ''' Moves every file that matches filetype, and optionally every ".err" file, out of the
    ''' interface folder into a new Backup subfolder that is named from Now. It returns an AffectRow
    ''' whose Result and ERR describe the moves, not a row count.
    ''' </summary>
    Friend Shared Function Backup_File(ByVal filetype As String, ByVal IsIncludeErrorFile As Boolean) As ImportData.AffectRow
        Dim Properties As New ImportData.AffectRow
        Try
            Properties.ProcessName = "Backup File"
            Dim strName As String = ""

            ' The target folder is built once, before the loop, so all files of one call land in
            ' the same timestamped folder even if the clock moves on while they are moved.
            Dim DirIn As New System.IO.DirectoryInfo(_InterfacePath & "\Backup\" & CV.StringDateEN(Now, "") & "_" & CV.StringTime(Now, ""))
            ' filetype is a GetFiles search pattern such as "*.txt" and matches only files
            ' directly inside the interface folder, not in subfolders such as Backup itself.
            For Each strFile As String In System.IO.Directory.GetFiles(_InterfacePath, filetype)

                ' The folder is created only when a first file is found, so a call with nothing to
                ' move leaves no empty backup folder behind.
                If Not DirIn.Exists Then
                    DirIn.Create()
                End If
                Dim FileInLine As New System.IO.FileInfo(strFile)
                ' The target path keeps the original file name inside the backup folder, e.g.
                ' Province.txt moves to X\Backup\<stamp>\Province.txt.
                strName = DirIn.FullName & "\" & FileInLine.Name

                Try
                    ' File.Move raises if the target already exists or the source is locked; that
                    ' failure is caught here for this file alone and the loop carries on with the
                    ' next one.
                    System.IO.File.Move(_InterfacePath & "\" & FileInLine.Name, strName)
                    ' Result is overwritten for every file, so after the loop it reports only the
                    ' last move, while ERR keeps the message of the last failure even if later
                    ' moves succeed. With no matching files neither is set.
                    Properties.Result = True
                Catch ex As Exception
                    Properties.Result = False
                    Properties.ERR = ex.Message
                End Try
            Next
            ' Error logs are moved into the same timestamped folder as the data files, so a backup
            ' holds both the inputs and the ".err" logs written while importing them.
            If IsIncludeErrorFile Then
                For Each strFile As String In System.IO.Directory.GetFiles(_InterfacePath, "*.err")

                    If Not DirIn.Exists Then
                        DirIn.Create()
                    End If
                    Dim FileInLine As New System.IO.FileInfo(strFile)
                    strName = DirIn.FullName & "\" & FileInLine.Name

                    Try
                        System.IO.File.Move(_InterfacePath & "\" & FileInLine.Name, strName)
                        Properties.Result = True
                    Catch ex As Exception
                        Properties.Result = False
                        Properties.ERR = ex.Message
                    End Try
                Next
            End If
        Catch ex As Exception
            ' Reached when the folder itself cannot be listed, for example when _InterfacePath
            ' does not exist; no file is moved in that case.
            Properties.Result = False
            Properties.ERR = ex.Message
        End Try
        Return Properties
    End Function

    ''' <summary>
    ''' Loads the branch and company codes used by the imports from SysConf into the shared fields.
    ''' Any exception is swallowed, so on failure both fields keep their earlier values, which start
    ''' as empty strings.
    ''' </summary>
    Friend Shared Sub Get_System_Company_Branch()
        Dim SysConf As New SysConf
        Try
            _Branch_Auto_System = SysConf.Get_Branch_For_IR
            _CompanyID_Auto_System = SysConf.Get_Company_For_IR
        Catch ex As Exception

        End Try
    End Sub

#Region "Field"

    ''' <summary>
    ''' Upserts provinces from Province.txt by ProvCode. This method sets the pattern most imports
    ''' below follow: stage the file, derive the ".err" path, walk rows in one transaction, try an
    ''' edit then an add, count updates and inserts, log rows that fail with a message, and commit
    ''' at the end.
    ''' </summary>
    Friend Shared Function Import_Province(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Province As New Province
        Dim PRecord As Province.ProvinceType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim Result As Boolean = False
        ' This local DataSet hides the shared TextDB field, which is why the reader is reached
        ' below as Import.TextDB.
        Dim TextDB As New DataSet

        ' The transaction is opened before the Try, so an exception from BEGIN_TRANS itself goes
        ' straight to the caller without the rollback and progress reset below.
        Province.BEGIN_TRANS()
        Try

            ' Called with the same fixed name that the existence check and GetDataText below use,
            ' so the reader always opens "Province.txt" whatever file name the caller passed in
            ' xFileName.
            ImportData.Create_Temp_File(_InterfacePath, "Province.txt", xFileName)

            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Province.txt")
            ' The error log takes the data file name minus its last four characters plus ".err":
            ' "Province.txt" gives "Province.err" in the same folder.
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            ' RunText counts every row, including the ones skipped by the character check, so the
            ' line number written to the error file is the row's 1-based position in the DataSet.
            Dim RunText As Integer = 0
            ' When the file is missing the loop is skipped and the empty transaction goes straight
            ' to the commit below.
            If System.IO.File.Exists(_InterfacePath & "\" & "Province.txt") Then

                TextDB = Import.TextDB.GetDataText("Province.txt")
                ' The bar's maximum is the full row count, and every path through the loop adds
                ' exactly one step, so it ends at the maximum.
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    ' ERR is cleared before each row so that the length check after a failed add
                    ' sees only this row's error, not one left from an earlier row.
                    Province.ERR = ""
                    RunText += 1
                    ' Rows whose ProvCode starts with character code 26 are skipped without any
                    ' write but still count toward progress. Asc raises on an empty string, so a
                    ' row with an empty code ends in the Catch below and rolls back the whole
                    ' file.
                    If Asc(dr("ProvCode")) <> 26 Then
                        PRecord = New Province.ProvinceType
                        PRecord.ProvCode = CV.String(dr("ProvCode"))
                        PRecord.ProvDesc = CV.String(dr("ProvDesc"))
                        ' The edit runs first; a False result is read as "not there yet" and the
                        ' add is tried next, while a True result counts the row as updated.
                        Result = Province.EditProvince_Import(PRecord)
                        If Not Result Then
                            Result = Province.AddProvince_Import(PRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                ' A failed add with a message is logged with the row number and
                                ' skipped; a failed add with an empty ERR is neither logged nor
                                ' counted, so Total can exceed Inserted plus Updated plus logged
                                ' rows.
                                If Province.ERR.Length > 0 Then
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Province.ERR, "ProvCode=" & PRecord.ProvCode & ",Description=" & PRecord.ProvDesc)
                                    ' Continue For skips the shared progress step at the end of
                                    ' the loop, so the step is taken here instead.
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    ' DoEvents lets the form repaint the bar during long files; it also lets other
                    ' UI events run while the transaction is still open.
                    Application.DoEvents()
                Next

            End If
            ' A single commit covers all rows, so rows logged and skipped above do not stop the
            ' others from being saved.
            Province.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Province.ROLLBACK_TRANS()
            AffectRow.Result = False
            ' ERR is taken from the data object, not from the exception; the exception text goes
            ' only to the message box.
            AffectRow.ERR = Province.ERR
            MessageBox.Show(ex.Message, "Import_Province", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Any transaction that Exist_Transaction still reports open at this point is rolled
            ' back and the result marked failed, whichever way the Try ended.
            If Province.Exist_Transaction Then
                Province.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            ' The bar is cleared on every exit, so the caller sees it empty after success and
            ' after failure alike.
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts districts from Amphur.txt with the province code each belongs to, following the
    ''' Import_Province flow. Unlike the other imports this one is an instance method, so it is
    ''' called through an Import object.
    ''' </summary>
    Friend Function Import_Amphur(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Amphur As New Amphur
        Dim ARecord As Amphur.AmphurType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim Result As Boolean = False
        Dim TextDB As New DataSet

        Amphur.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Amphur.txt", xFileName)

            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Amphur.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Amphur.txt") Then

                TextDB = Import.TextDB.GetDataText("Amphur.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Amphur.ERR = ""
                    RunText += 1
                    ' Rows whose AmphurCode begins with character code 26 are skipped; an empty
                    ' AmphurCode makes Asc raise and rolls back the whole file through the Catch.
                    If Asc(dr("AmphurCode")) <> 26 Then
                        ARecord = New Amphur.AmphurType
                        ARecord.AmphurCode = CV.String(dr("AmphurCode"))
                        ARecord.AmphurDesc = CV.String(dr("AmphurDesc"))
                        ' ProvCode is copied as given; nothing here checks it against the
                        ' provinces imported by Import_Province.
                        ARecord.ProvCode = CV.String(dr("ProvCode"))
                        Result = Amphur.EditAmphur_Import(ARecord)
                        If Not Result Then
                            Result = Amphur.AddAmphur_Import(ARecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Amphur.ERR.Length > 0 Then
                                    ' The log text uses "Code=" and "Description=" for the
                                    ' district code and name, which is how the row can be found
                                    ' again in the source file.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Amphur.ERR, "Code=" & ARecord.AmphurCode & ",Description=" & ARecord.AmphurDesc)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for the whole file, reached whether or not some rows were logged.
            Amphur.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Amphur.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Amphur.ERR
            MessageBox.Show(ex.Message, "Import_Amphur", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Amphur.Exist_Transaction Then
                Amphur.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts product classes from Class.txt by ClassCode in the same edit-then-add flow as
    ''' Import_Province. Import_Item later copies ClassCode onto each product and treats class "900"
    ''' specially.
    ''' </summary>
    Friend Shared Function Import_Class(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim ProductClass As New ProductClass
        Dim PCRecord As ProductClass.ClassType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        ProductClass.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Class.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Class.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Class.txt") Then

                TextDB = Import.TextDB.GetDataText("Class.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    ProductClass.ERR = ""
                    RunText += 1
                    ' Skip test is on ClassCode: a first character of code 26 skips the row, an
                    ' empty code raises in Asc and rolls back the file.
                    If Asc(dr("ClassCode")) <> 26 Then
                        PCRecord = New ProductClass.ClassType
                        PCRecord.ClassCode = CV.String(dr("ClassCode"))
                        PCRecord.ClassName = CV.String(dr("ClassName"))
                        ' Edit first, add only when the edit reports False; the two outcomes feed
                        ' Updated and Inserted.
                        Result = ProductClass.EditClass_Import(PCRecord)
                        If Not Result Then
                            Result = ProductClass.AddClass_Import(PCRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If ProductClass.ERR.Length > 0 Then
                                    ' The logged row number comes from RunText, so it stays
                                    ' aligned with the file even after skipped rows.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, ProductClass.ERR, "Code=" & PCRecord.ClassCode & ",Description=" & PCRecord.ClassName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' Commit covers every class written in this call.
            ProductClass.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            ProductClass.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = ProductClass.ERR
            MessageBox.Show(ex.Message, "Import_Class", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If ProductClass.Exist_Transaction Then
                ProductClass.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts product categories from Category.txt, each tied to a ClassCode, with the
    ''' edit-then-add flow of Import_Province.
    ''' </summary>
    Friend Shared Function Import_Category(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Catagory As New Category
        Dim CTGRecord As Category.CategoryType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        Catagory.BEGIN_TRANS()
        Try
            ImportData.Create_Temp_File(_InterfacePath, "Category.txt", xFileName)

            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Category.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Category.txt") Then

                TextDB = Import.TextDB.GetDataText("Category.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Catagory.ERR = ""
                    RunText += 1
                    ' Rows are skipped on a leading character code 26 in CategoryCode; an empty
                    ' CategoryCode raises in Asc and rolls back the file.
                    If Asc(dr("CategoryCode")) <> 26 Then
                        CTGRecord = New Category.CategoryType
                        CTGRecord.CategoryCode = CV.String(dr("CategoryCode"))
                        CTGRecord.CategoryName = CV.String(dr("CategoryName"))
                        ' The parent class code is stored as read; it is not checked against the
                        ' classes here.
                        CTGRecord.ClassCode = CV.String(dr("ClassCode"))
                        Result = Catagory.EditCategory_Import(CTGRecord)
                        If Not Result Then
                            Result = Catagory.AddCategory_Import(CTGRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Catagory.ERR.Length > 0 Then
                                    ' A failed add with a message is logged and skipped; the
                                    ' progress step is taken here because Continue For bypasses
                                    ' the one at the end of the loop.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Catagory.ERR, "Code=" & CTGRecord.CategoryCode & ",Description=" & CTGRecord.CategoryName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' Commit once for all category rows.
            Catagory.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Catagory.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Catagory.ERR
            MessageBox.Show(ex.Message, "Import_Category", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Catagory.Exist_Transaction Then
                Catagory.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts units of measure from Unit.txt and, when the file had any rows, makes sure a unit
    ''' with code "PEICE" exists. Import_UnitOfItem, Import_GroupPriceList and Import_IR write rows
    ''' in that unit, so this import is expected to run before them.
    ''' </summary>
    Friend Shared Function Import_Unit(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As Unit.UnitType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        Dim Unit As New Unit

        Unit.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Unit.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Unit.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Unit.txt") Then

                TextDB = Import.TextDB.GetDataText("Unit.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Unit.ERR = ""
                    RunText += 1
                    ' Rows with a UnitCode starting with character code 26 are skipped; an empty
                    ' UnitCode raises in Asc and rolls back the file.
                    If Asc(dr("UnitCode")) <> 26 Then
                        iRecord = New Unit.UnitType
                        iRecord.UnitCode = CV.String(dr("UnitCode"))
                        iRecord.UnitName = CV.String(dr("UnitName"))
                        ' Edit then add, as in Import_Province, counted into Updated and Inserted.
                        Result = Unit.EditUnit_Import(iRecord)
                        If Not Result Then
                            Result = Unit.AddUnit_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Unit.ERR.Length > 0 Then
                                    ' Logged with the unit code and name so the failing source row
                                    ' can be found.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Unit.ERR, "UnitCode=" & iRecord.UnitCode & ",Description=" & iRecord.UnitName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' RunText is above zero whenever the file had at least one row, even if every row was
            ' skipped or failed; a missing or empty file leaves the "PEICE" check out.
            If RunText > 0 Then
                ' The fixed unit is added only when IsExist reports it missing, so repeating the
                ' import does not try to insert it twice.
                If Not Unit.IsExist("PEICE") Then
                    iRecord = New Unit.UnitType
                    iRecord.UnitCode = "PEICE"
                    iRecord.UnitName = "PEICE"
                    ' The outcome of this add is kept in Result but does not change the counters
                    ' or the final Result.
                    Result = Unit.AddUnit_Import(iRecord)

                End If
            End If

            ' The "PEICE" unit is committed together with the file's units, so a later rollback
            ' removes both.
            Unit.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Unit.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Unit.ERR
            MessageBox.Show(ex.Message, "Import_Unit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Unit.Exist_Transaction Then
                Unit.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts item-to-unit links with factor, price, cost and barcode from UnitOfItem.txt. After a
    ''' new link is inserted it also adds a "PEICE" link with factor 1 when the item has none,
    ''' deriving the single-piece price and cost from the inserted unit.
    ''' </summary>
    Friend Shared Function Import_UnitOfItem(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As UnitOfItem.UnitOfItemType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        Dim UnitOfItem As New UnitOfItem

        UnitOfItem.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "UnitOfItem.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "UnitOfItem.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "UnitOfItem.txt") Then

                TextDB = Import.TextDB.GetDataText("UnitOfItem.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    UnitOfItem.ERR = ""
                    RunText += 1
                    ' Rows are keyed on ItemCode; a leading character code 26 skips the row, an
                    ' empty ItemCode raises in Asc and rolls back the file.
                    If Asc(dr("ItemCode")) <> 26 Then
                        iRecord = New UnitOfItem.UnitOfItemType
                        iRecord.ItemCode = CV.String(dr("ItemCode"))
                        iRecord.UnitCode = CV.String(dr("UnitCode"))
                        ' UnitFactor is the number of pieces in this unit and is used below to
                        ' derive the piece price.
                        iRecord.UnitFactor = CV.Double(dr("UnitFactor"))
                        iRecord.UnitPrice = CV.Double(dr("UnitPrice"))
                        iRecord.UnitCost = CV.Double(dr("UnitCost"))
                        iRecord.Barcode = CV.String(dr("Barcode"))
                        ' Units from the file are stored with status 2, while the generated piece
                        ' unit gets status 1, so the two kinds stay distinguishable.
                        iRecord.UnitStatus = 2
                        ' Edit first; only when it reports False is the add tried, and only a
                        ' successful add can lead to the extra piece unit.
                        Result = UnitOfItem.EditUnit_Import(iRecord)
                        If Not Result Then
                            Result = UnitOfItem.AddUnit_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1

                                ' The piece unit is derived only after an insert, not after an
                                ' update, and only when IsExist_UnitFactor_1 finds no factor-1
                                ' unit for the item yet.
                                If Not UnitOfItem.IsExist_UnitFactor_1(iRecord.ItemCode) Then
                                    Dim PiecePrice As Double = 0
                                    Dim PieceCost As Double = 0
                                    ' Price and cost are divided by the factor: a unit of factor
                                    ' 24 with price 240 and cost 180 gives a piece price of 10 and
                                    ' a piece cost of 7.5. A factor of 0 leaves both at 0 instead
                                    ' of dividing.
                                    If iRecord.UnitFactor <> 0 Then
                                        PiecePrice = iRecord.UnitPrice / iRecord.UnitFactor
                                        PieceCost = iRecord.UnitCost / iRecord.UnitFactor
                                    End If
                                    ' iRecord is replaced here, so from this point the record
                                    ' describes the piece unit rather than the unit read from the
                                    ' file.
                                    iRecord = New UnitOfItem.UnitOfItemType
                                    iRecord.ItemCode = CV.String(dr("ItemCode"))
                                    ' The same code that Import_Unit makes sure exists.
                                    iRecord.UnitCode = "PEICE"
                                    iRecord.UnitFactor = 1
                                    iRecord.UnitPrice = PiecePrice
                                    iRecord.UnitCost = PieceCost
                                    iRecord.Barcode = ""
                                    iRecord.UnitStatus = 1
                                    ' The outcome of the piece add is kept in Result but does not
                                    ' change the counters.
                                    Result = UnitOfItem.AddUnit_Import(iRecord)
                                End If

                            Else
                                If UnitOfItem.ERR.Length > 0 Then
                                    ' A failed add of the file's unit is logged with item and unit
                                    ' code and the row is skipped.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, UnitOfItem.ERR, "Code=" & iRecord.ItemCode & ",UnitCode=" & iRecord.UnitCode)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' The file's units and any generated piece units are committed together.
            UnitOfItem.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            UnitOfItem.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = UnitOfItem.ERR
            MessageBox.Show(ex.Message, "Import_UnitOfItem", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If UnitOfItem.Exist_Transaction Then
                UnitOfItem.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts products from Item.txt. Cost and price are set to 0 and pack size to 1, the
    ''' description is cut to 80 characters, and several factor fields are copied from or fixed for
    ''' each row before the edit-then-add step.
    ''' </summary>
    Friend Shared Function Import_Item(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Product As New Product
        Dim PRecord As Product.ProductType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        Product.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Item.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Item.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Item.txt") Then

                TextDB = Import.TextDB.GetDataText("Item.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Product.ERR = ""
                    RunText += 1
                    ' Rows are keyed on ItemCode; a leading character code 26 skips the row, and
                    ' an empty ItemCode raises in Asc and rolls back the file.
                    If Asc(dr("ItemCode")) <> 26 Then

                        ' A fresh record per row makes every field not set below start from its
                        ' default, so nothing leaks from the previous product.
                        PRecord = New Product.ProductType
                        PRecord.ItemCode = CV.String(dr("ItemCode"))
                        PRecord.ItemDesc = CV.String(dr("ItemDesc"))
                        ' Descriptions longer than 80 characters keep only their first 80, so a
                        ' 95-character text is stored as its first 80 characters; shorter texts
                        ' are unchanged.
                        If PRecord.ItemDesc.Length > 80 Then PRecord.ItemDesc = PRecord.ItemDesc.Substring(0, 80)
                        ' Cost and price always start at 0 here, whatever the file holds.
                        PRecord.Cost = 0
                        PRecord.Price = 0
                        PRecord.PackSize = 1
                        PRecord.ClassCode = CV.String(dr("ClassCode"))
                        PRecord.CategoryCode = CV.String(dr("CategoryCode"))
                        ' The "Cancel" column feeds IsCancel as read.
                        PRecord.IsCancel = CV.String(dr("Cancel"))
                        PRecord.VatStatus = CV.String(dr("VatStatus"))
                        PRecord.UnitName = ""
                        PRecord.Weight = CV.Double(dr("Weight"))

                        PRecord.Factor1 = CV.Double(dr("Factor1"))
                        PRecord.Factor2 = CV.Double(dr("Factor2"))
                        PRecord.Factor3 = CV.Double(dr("Factor3"))
                        PRecord.Factor4 = CV.Double(dr("Factor4"))
                        PRecord.Factor5 = CV.Double(dr("Factor5"))
                        PRecord.IsCase = CV.Short(dr("IsCase"))
                        ' Products of class "900" get Factor8 set to 1.0; all others leave Factor8
                        ' at the default of the fresh record.
                        If PRecord.ClassCode = "900" Then
                            PRecord.Factor8 = 1.0
                        End If
                        ' Factor10 and Approved are fixed for every imported product.
                        PRecord.Factor10 = 1.0
                        PRecord.Approved = 1
                        ' Edit then add, counted into Updated and Inserted as in Import_Province.
                        Result = Product.EditProduct_Import(PRecord)
                        If Not Result Then
                            Result = Product.AddProduct_Import(PRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Product.ERR.Length > 0 Then
                                    ' The logged description is the one after the 80-character
                                    ' cut.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Product.ERR, "Code=" & PRecord.ItemCode & ",Description=" & PRecord.ItemDesc)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit covers every product row of the file.
            Product.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Product.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Product.ERR
            MessageBox.Show(ex.Message, "Import_Item", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Product.Exist_Transaction Then
                Product.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts price list headers from GroupPrice.txt, but only after
    ''' ImportData.Verified_Import_GroupPrice accepts the whole DataSet; a rejected file writes
    ''' nothing.
    ''' </summary>
    Friend Shared Function Import_GroupPrice(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Result As Boolean = False
        Dim TextDB As New DataSet
        Dim PriceList As New PriceList
        Dim PLType As PriceList.PriceListType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim Verified As Boolean = False

        PriceList.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "GroupPrice.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "GroupPrice.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "GroupPrice.txt") Then

                TextDB = Import.TextDB.GetDataText("GroupPrice.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count
                ' Verification runs on the full DataSet before any row is written, so one bad row
                ' blocks the whole file.
                Verified = ImportData.Verified_Import_GroupPrice("GroupPrice.txt", TextDB)
                If Not Verified Then
                    ' The rollback happens here and Exit Try then jumps to Finally, skipping the
                    ' commit; Result stays False.
                    PriceList.ROLLBACK_TRANS()
                    AffectRow.Result = False
                    AffectRow.ERR = PriceList.ERR
                    Exit Try
                End If
                ' Verified is set to the row total only when the whole file passed verification.
                AffectRow.Verified = AffectRow.Total
                For Each dr As DataRow In TextDB.Tables(0).Rows
                    PriceList.ERR = ""
                    RunText += 1

                    ' This check uses the first column through CV.String, so the skip test does
                    ' not depend on a named key column.
                    If Asc(CV.String(dr(0))) <> 26 Then

                        PLType = New PriceList.PriceListType
                        PLType.PriceListNo = CV.String(dr("PriceListNo"))
                        PLType.PriceListDesc = CV.String(dr("PriceListDesc"))
                        ' Every imported price list is stored as approved.
                        PLType.Approved = 1

                        ' Edit then add by PriceListNo, counted into Updated and Inserted.
                        Result = PriceList.EditPriceList_Import(PLType)
                        If Not Result Then
                            Result = PriceList.AddPriceList_Import(PLType)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If PriceList.ERR.Length > 0 Then
                                    ' A failed add with a message is logged with the list number
                                    ' and description.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, PriceList.ERR, "Code=" & PLType.PriceListNo & ",Description=" & PLType.PriceListDesc)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If


                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all price list headers.
            PriceList.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            PriceList.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = PriceList.ERR
            MessageBox.Show(ex.Message, "Import_GroupPrice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If PriceList.Exist_Transaction Then
                PriceList.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts price list items from GroupPriceList.txt after
    ''' ImportData.Verified_Import_GroupPriceList accepts the file. Each item gets its unit factor
    ''' from the item's unit data, and a newly inserted item also gets a "PEICE" line with factor 1
    ''' when the list has none for that item.
    ''' </summary>
    Friend Shared Function Import_GroupPriceList(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Result As Boolean = False
        Dim TextDB As New DataSet
        Dim PriceList As New PriceList
        Dim PLIType As PriceList.PriceListItemType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim Verified As Boolean = False

        PriceList.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "GroupPriceList.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "GroupPriceList.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "GroupPriceList.txt") Then

                TextDB = Import.TextDB.GetDataText("GroupPriceList.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count
                ' The whole DataSet is verified before any write; on failure the transaction is
                ' rolled back here and Exit Try skips the commit.
                Verified = ImportData.Verified_Import_GroupPriceList("GroupPriceList.txt", TextDB)
                If Not Verified Then
                    PriceList.ROLLBACK_TRANS()
                    AffectRow.Result = False
                    AffectRow.ERR = PriceList.ERR
                    Exit Try
                End If
                ' Verified equals Total only for a file that passed verification.
                AffectRow.Verified = AffectRow.Total
                For Each dr As DataRow In TextDB.Tables(0).Rows
                    PriceList.ERR = ""
                    RunText += 1

                    ' The skip test reads the first column through CV.String rather than a named
                    ' column.
                    If Asc(CV.String(dr(0))) <> 26 Then

                        PLIType = New PriceList.PriceListItemType
                        PLIType.PriceListNo = CV.String(dr("PriceListNo"))
                        PLIType.ItemCode = CV.String(dr("ItemCode"))
                        PLIType.UnitCode = CV.String(dr("UnitCode"))
                        ' The factor comes from the stored item-unit data for this item and unit,
                        ' not from the file, so Import_UnitOfItem has to have run for these units.
                        PLIType.UnitFactor = PriceList.GetUnitFactor_by_UnitCode(PLIType.ItemCode, PLIType.UnitCode)
                        PLIType.UnitPrice = CV.Double(dr("UnitPrice"))

                        ' Edit first, add when the edit reports False.
                        Result = PriceList.EditPriceListItem_Import(PLIType)
                        If Not Result Then
                            Result = PriceList.AddPriceListItem_Import(PLIType)
                            If Result Then
                                AffectRow.Inserted += 1

                                ' The piece line is added only after an insert, and only when
                                ' Exist_PriceListItem_UnitFactor_1 finds no factor-1 line for this
                                ' list and item.
                                If Not PriceList.Exist_PriceListItem_UnitFactor_1(PLIType.PriceListNo, PLIType.ItemCode) Then
                                    PLIType.PriceListNo = PLIType.PriceListNo
                                    PLIType.ItemCode = PLIType.ItemCode
                                    PLIType.UnitCode = "PEICE"
                                    ' The price is divided before UnitFactor is reset: a unit
                                    ' price of 120 with factor 12 gives a piece price of 10.
                                    ' Resetting the factor first would divide by 1 and copy the
                                    ' unit price unchanged.
                                    PLIType.UnitPrice = PLIType.UnitPrice / PLIType.UnitFactor
                                    PLIType.UnitFactor = 1
                                    ' The outcome of the piece add is kept in Result but does not
                                    ' change the counters.
                                    Result = PriceList.AddPriceListItem_Import(PLIType)
                                End If

                            Else
                                If PriceList.ERR.Length > 0 Then
                                    ' The failed line is logged with list number, item and unit so
                                    ' it can be traced.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, PriceList.ERR, "Code=" & PLIType.PriceListNo & ",ItemCode=" & PLIType.ItemCode & ",UnitCode=" & PLIType.UnitCode)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all items and generated piece lines.
            PriceList.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            PriceList.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = PriceList.ERR
            MessageBox.Show(ex.Message, "Import_GroupPriceList", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If PriceList.Exist_Transaction Then
                PriceList.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts regions from Region.txt, each stamped with the company code loaded by
    ''' Get_System_Company_Branch, in the edit-then-add flow of Import_Province.
    ''' </summary>
    Friend Shared Function Import_Region(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Region As New Region
        Dim Rrecord As Region.RegionType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        Region.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Region.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Region.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Region.txt") Then

                TextDB = Import.TextDB.GetDataText("Region.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Region.ERR = ""
                    RunText += 1
                    ' Rows are skipped on a leading character code 26 in RegionCode; an empty
                    ' RegionCode raises in Asc and rolls back the file.
                    If Asc(dr("RegionCode")) <> 26 Then
                        Rrecord = New Region.RegionType
                        Rrecord.RegionCode = CV.String(dr("RegionCode"))
                        Rrecord.RegionDesc = CV.String(dr("RegionDesc"))
                        ' The company code comes from system settings, not from the file, so all
                        ' regions of one import share it.
                        Rrecord.CompanyID = _CompanyID_Auto_System
                        ' Edit first, add only when the edit reports False.
                        Result = Region.EditRegion_Import(Rrecord)
                        If Not Result Then
                            Result = Region.AddRegion_Import(Rrecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Region.ERR.Length > 0 Then
                                    ' Logged with region code and description.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Region.ERR, "RegionCode=" & Rrecord.RegionCode & ",Description=" & Rrecord.RegionDesc)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit covers the whole region file.
            Region.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Region.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Region.ERR
            MessageBox.Show(ex.Message, "Import_Region", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Region.Exist_Transaction Then
                Region.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts sales areas from Area.txt with the system company code, in the same edit-then-add
    ''' flow as Import_Region.
    ''' </summary>
    Friend Shared Function Import_Area(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As Area.AreaType
        Dim Area As New Area
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        Area.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Area.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Area.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Area.txt") Then

                TextDB = Import.TextDB.GetDataText("Area.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Area.ERR = ""
                    RunText += 1
                    ' Rows are skipped on a leading character code 26 in AreaCode; an empty
                    ' AreaCode raises in Asc and rolls back the file.
                    If Asc(dr("AreaCode")) <> 26 Then
                        iRecord = New Area.AreaType
                        iRecord.AreaCode = CV.String(dr("AreaCode"))
                        iRecord.AreaDesc = CV.String(dr("AreaDesc"))
                        ' Company code from system settings, shared by every area of this import.
                        iRecord.CompanyID = _CompanyID_Auto_System
                        ' Edit then add, counted into Updated and Inserted.
                        Result = Area.EditArea_Import(iRecord)
                        If Not Result Then
                            Result = Area.AddArea_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Area.ERR.Length > 0 Then
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Area.ERR, "Code=" & iRecord.AreaCode & ",Description=" & iRecord.AreaDesc)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all area rows.
            Area.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Area.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Area.ERR
            MessageBox.Show(ex.Message, "Import_Area", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Area.Exist_Transaction Then
                Area.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts trip groups from TripGroup.txt, stamping each with the system branch code and
    ''' cutting names to 50 characters.
    ''' </summary>
    Friend Shared Function Import_TripGroup(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As TripGroup.TripGroupType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        Dim TripGroup As New TripGroup

        TripGroup.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "TripGroup.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "TripGroup.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "TripGroup.txt") Then

                TextDB = Import.TextDB.GetDataText("TripGroup.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    TripGroup.ERR = ""
                    RunText += 1
                    ' The skip test reads the first column through CV.String.
                    If Asc(CV.String(dr(0))) <> 26 Then
                        ' iRecord is reused without being reset; the fields assigned here are
                        ' overwritten on every row.
                        iRecord.GroupCode = CV.String(dr("GroupCode"))
                        iRecord.GroupName = CV.String(dr("GroupName"))
                        ' Branch code from system settings, so Get_System_Company_Branch must run
                        ' first.
                        iRecord.BranchCode = _Branch_Auto_System
                        ' Names over 50 characters keep their first 50; shorter names are
                        ' unchanged.
                        If iRecord.GroupName.Length > 50 Then iRecord.GroupName = iRecord.GroupName.Substring(0, 50)
                        ' Edit then add by group code, counted as in Import_Province.
                        Result = TripGroup.EditTripGroup_Import(iRecord)
                        If Not Result Then
                            Result = TripGroup.AddTripGroup_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If TripGroup.ERR.Length > 0 Then
                                    ' Logged with the group code and the shortened name.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, TripGroup.ERR, "GroupCode=" & iRecord.GroupCode & ",Description=" & iRecord.GroupName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for the whole file.
            TripGroup.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            TripGroup.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = TripGroup.ERR
            MessageBox.Show(ex.Message, "Import_TripGroup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If TripGroup.Exist_Transaction Then
                TripGroup.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If

            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Inserts salesman-to-trip-group assignments from TripSchedule.txt and, for each row, creates
    ''' or refreshes the matching salesman and employee records first. An assignment that already
    ''' exists is counted as updated without any write to it.
    ''' </summary>
    Friend Shared Function Import_TripSchedule(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As TripSchedule.TripScheduleType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        Dim TripSchedule As New TripSchedule
        Dim SalesName As String = ""
        Dim SalesObj As New Sales

        TripSchedule.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "TripSchedule.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "TripSchedule.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "TripSchedule.txt") Then

                TextDB = Import.TextDB.GetDataText("TripSchedule.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    TripSchedule.ERR = ""
                    RunText += 1
                    If Asc(CV.String(dr(0))) <> 26 Then
                        ' Setting the structure to Nothing clears every field, so nothing from the
                        ' previous row carries over.
                        iRecord = Nothing
                        iRecord.SalesNo = CV.String(dr("SalesNo"))
                        iRecord.GroupCode = CV.String(dr("GroupCode"))
                        ' VisitDate is always "NONE", so the existence check below is in effect on
                        ' salesman and group alone.
                        iRecord.VisitDate = "NONE"
                        SalesName = CV.String(dr("SalesName"))

                        ' Both helpers run before the existence check, so salesman and employee
                        ' data are refreshed even for assignments that already exist. Their
                        ' Boolean results are not checked and their errors only show a message
                        ' box, so a failure there does not stop this row.
                        Import_AutoAdd_Salesman_From_TripSchedule(iRecord.SalesNo, SalesName, SalesObj)
                        Import_AutoAdd_Employee_From_TripSchedule(iRecord.SalesNo, SalesName, SalesObj)

                        ' Existence is checked directly instead of trying an edit first, since an
                        ' assignment has nothing to update.
                        Result = TripSchedule.IsExistTripSchedule(iRecord.SalesNo, iRecord.GroupCode, iRecord.VisitDate)
                        If Not Result Then
                            ' Only assignments not found above are added, and a successful add
                            ' counts as an insert.
                            Result = TripSchedule.AddTripSchedule_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If TripSchedule.ERR.Length > 0 Then
                                    ' Logged with salesman number and group code.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, TripSchedule.ERR, "SalesNo=" & iRecord.SalesNo & ",GroupCode=" & iRecord.GroupCode)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            ' Rows that already exist count as updated although nothing is written
                            ' for them.
                            AffectRow.Updated += 1
                        End If
                    End If

                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' Assignments, salesmen and employees written by this import are committed together.
            TripSchedule.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            TripSchedule.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = TripSchedule.ERR
            MessageBox.Show(ex.Message, "Import_TripSchedule", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If TripSchedule.Exist_Transaction Then
                TripSchedule.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If

            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Adds the salesman when Exist_Salesman does not find the number, with van "000", and
    ''' otherwise edits name, branch and company. Returns the add or edit result, or False after
    ''' showing a message box if anything raised.
    ''' </summary>
    Friend Shared Function Import_AutoAdd_Salesman_From_TripSchedule(ByVal iSalesNo As String, ByVal iSalesName As String, _
                                                                     ByVal SalesObj As Sales) As Boolean
        Dim Complete As Boolean = False
        Try
            ' Starting from Nothing clears all fields, so only the ones assigned here carry
            ' values.
            Dim iRecord As Sales.SalesType = Nothing
            iRecord.SalesNo = iSalesNo
            iRecord.SalesName = iSalesName
            iRecord.BranchCode = _Branch_Auto_System
            iRecord.CompanyID = _CompanyID_Auto_System

            If Not SalesObj.Exist_Salesman(iSalesNo) Then
                ' Only a new salesman gets the van number; the edit branch leaves VanNo unset in
                ' the record.
                iRecord.VanNo = "000"
                Complete = SalesObj.AddSales_Import(iRecord)
            Else
                Complete = SalesObj.EditSales_Import(iRecord)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Import_AutoAdd_Salesman_From_TripSchedule")
        End Try
        Return Complete
    End Function

    ''' <summary>
    ''' Adds or edits the employee record that goes with a salesman number, chosen by
    ''' Exist_Employee. Returns the outcome, or False after a message box when anything raised, so
    ''' the caller's row is never aborted by it.
    ''' </summary>
    Friend Shared Function Import_AutoAdd_Employee_From_TripSchedule(ByVal iSalesNo As String, ByVal iSalesName As String, _
                                                                     ByVal SalesObj As Sales) As Boolean
        Dim Complete As Boolean = False
        Try
            Dim iRecord As Sales.SalesType = Nothing
            iRecord.SalesNo = iSalesNo
            iRecord.SalesName = iSalesName
            iRecord.BranchCode = _Branch_Auto_System
            iRecord.CompanyID = _CompanyID_Auto_System
            If Not SalesObj.Exist_Employee(iSalesNo) Then
                Complete = SalesObj.AddEmployee_Import(iRecord)
            Else
                Complete = SalesObj.EditEmployee_Import(iRecord)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Import_AutoAdd_Employee_From_TripSchedule")
        End Try
        Return Complete
    End Function

    ''' <summary>
    ''' Upserts shop types from ShopType.txt in the edit-then-add flow of Import_Province.
    ''' </summary>
    Friend Shared Function Import_ShopType(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim iRecord As ShopType.ShopTypeType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        Dim ShopType As New ShopType

        ShopType.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "ShopType.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "ShopType.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "ShopType.txt") Then

                TextDB = Import.TextDB.GetDataText("ShopType.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    ShopType.ERR = ""
                    RunText += 1
                    ' Rows are skipped on a leading character code 26 in ShopTypeCode; an empty
                    ' code raises in Asc and rolls back the file.
                    If Asc(dr("ShopTypeCode")) <> 26 Then
                        iRecord = New ShopType.ShopTypeType
                        iRecord.ShopTypeCode = CV.String(dr("ShopTypeCode"))
                        iRecord.ShopTypeName = CV.String(dr("ShopTypeName"))
                        ' Edit first, add when the edit reports False.
                        Result = ShopType.EditShopType_Import(iRecord)
                        If Not Result Then
                            Result = ShopType.AddShopType_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If ShopType.ERR.Length > 0 Then
                                    ' Logged with the shop type code and name.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, ShopType.ERR, "ShopTypeCode=" & iRecord.ShopTypeCode & ",Description=" & iRecord.ShopTypeName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If

                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all shop types.
            ShopType.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            ShopType.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = ShopType.ERR
            MessageBox.Show(ex.Message, "Import_ShopType", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If ShopType.Exist_Transaction Then
                ShopType.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts customers from Customer.txt, resolving province and district text to codes, forcing
    ''' cash customers to zero term and limit, and linking a price list when one is given. Unlike
    ''' most imports here it catches errors per row, logs them and continues, and it has no
    ''' Exist_Transaction check in Finally.
    ''' </summary>
    Friend Shared Function Import_Customer(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Customer As Customer
        ' One record is reused for all rows; each row sets IsRecord to False and assigns every
        ' field before saving.
        Dim CustomerRecord As New Customer.CustomerType
        Dim Result As Boolean = False
        Dim TextDB As New DataSet
        ' AffectRow is created with New here, unlike the other master-data imports.
        Dim AffectRow As New ImportData.AffectRow
        Dim intLineError As Integer
        Dim FileERR As String = ""
        ' Replaces the shared reader for this and every later import with one bound to the current
        ' interface folder.
        Import.TextDB = New DatabaseText(_InterfacePath)
        Customer = New Customer

        Customer.BEGIN_TRANS()
        Try
            ImportData.Create_Temp_File(_InterfacePath, "Customer.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Customer.txt")
            FileERR = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"

            If System.IO.File.Exists(_InterfacePath & "\" & "Customer.txt") Then
                TextDB = Import.TextDB.GetDataText("Customer.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count
                ' intLineError advances only for rows that pass the character-code check, so its
                ' numbers skip rows that were passed over.
                intLineError = 0
                For Each dr As DataRow In TextDB.Tables(0).Rows
                    ' A leading character code 26 in the first column skips the row without a
                    ' progress step; an empty first column makes Asc raise outside the inner Try,
                    ' which ends in the outer Catch and rolls back the file.
                    If Asc(CV.String(dr(0))) <> 26 Then
                        intLineError += 1
                        Customer.ERR = ""
                        ' Errors from here on affect only this row: they are logged and the loop
                        ' moves to the next row while the transaction stays open.
                        Try
                            CustomerRecord.IsRecord = False
                            CustomerRecord.CustNo = CV.String(dr("CustNo"))
                            CustomerRecord.CustName = CV.String(dr("CustName"))
                            ' Names over 80 characters keep their first 80.
                            If CustomerRecord.CustName.Length > 80 Then CustomerRecord.CustName = CustomerRecord.CustName.Substring(0, 80)
                            ' All spaces are removed from the group code, so "G 01" is stored as
                            ' "G01".
                            CustomerRecord.GroupCode = CV.String(dr("GroupCode")).Replace(" ", "")
                            CustomerRecord.ShopTypeCode = CV.String(dr("ShopTypeCode"))
                            CustomerRecord.Contact1 = CV.String(dr("Contact1"))
                            CustomerRecord.Contact2 = CV.String(dr("Contact2"))
                            CustomerRecord.Addr1 = CV.String(dr("Addr1"))
                            CustomerRecord.Addr2 = CV.String(dr("Addr2"))
                            CustomerRecord.Postcode = CV.String(dr("Postcode"))
                            CustomerRecord.Tumbol = CV.String(dr("Tumbol"))
                            CustomerRecord.AmphurCode = CV.String(dr("AmphurCode"))
                            CustomerRecord.ProvCode = CV.String(dr("ProvCode"))

                            ' A province value that is not a known code is taken as a province
                            ' description and replaced by the code looked up for it; an empty
                            ' value is left empty.
                            If CustomerRecord.ProvCode <> "" AndAlso Not Customer.Exist_ProvCode(CustomerRecord.ProvCode) Then
                                CustomerRecord.ProvCode = Customer.Get_ProvCode_by_ProvDesc(CustomerRecord.ProvCode)
                            End If

                            ' The district value is checked against the resolved province, so the
                            ' province has to be settled first; a value that is not a code for
                            ' that province is looked up as a description.
                            If Not Customer.Exist_AmphurCode(CustomerRecord.AmphurCode, CustomerRecord.ProvCode) Then
                                CustomerRecord.AmphurCode = Customer.Get_AmphurCode_by_AmphurDesc(CustomerRecord.AmphurCode, CustomerRecord.ProvCode)
                            End If

                            CustomerRecord.Phone = CV.String(dr("Phone"))
                            CustomerRecord.Status = CV.String(dr("Status"))
                            CustomerRecord.PayType = CV.String(dr("PayType"))
                            ' PayType "CA", in any letter case, gets term and limit 0 whatever the
                            ' file holds; any other pay type takes both from the file.
                            If CustomerRecord.PayType.ToUpper = "CA" Then
                                CustomerRecord.Term = 0
                                CustomerRecord.Limit = 0
                            Else
                                CustomerRecord.Term = CV.Short(dr("Term"))
                                CustomerRecord.Limit = CV.Double(dr("Limit"))
                            End If
                            CustomerRecord.BusinessType = CV.String(dr("BusinessType"))
                            CustomerRecord.OneTime = CV.Short(dr("OneTime"))
                            CustomerRecord.AreaCode = CV.String(dr("AreaCode"))
                            CustomerRecord.RegionCode = CV.String(dr("RegionCode"))

                            CustomerRecord.BranchCode = CV.String(dr("BranchCode"))
                            CustomerRecord.PriceListNo = CV.String(dr("PriceListNo"))
                            CustomerRecord.TaxID = CV.String(dr("TaxID"))
                            CustomerRecord.TaxBranchID = CV.String(dr("TaxBranchID"))
                            ' Company code comes from system settings and Value2 is fixed to "DC"
                            ' for every imported customer.
                            CustomerRecord.CompanyID = _CompanyID_Auto_System
                            CustomerRecord.Value2 = "DC"

                            ' A customer without a branch code is logged with a fixed message and
                            ' skipped before any write.
                            If CustomerRecord.BranchCode = "" Then
                                SaveErrorFile("", FileERR.ToString, intLineError, "Do not have BranchCode values.", "CustNo=" & CustomerRecord.CustNo & ",CustName=" & CustomerRecord.CustName & ",BranchCode=" & CustomerRecord.BranchCode)
                                iProgress.Value += 1
                                Continue For
                            End If


                            ' Existence is checked directly and chooses edit or add, and both
                            ' outcomes count as Updated; Inserted is never increased by this
                            ' import.
                            If Customer.IsExistCustomer(CustomerRecord.CustNo) Then
                                Result = Customer.EditCustomer_Import(CustomerRecord)
                            Else
                                Result = Customer.AddCustomer_Import(CustomerRecord)
                            End If

                            ' A failed save with a message is logged and the row skipped; with an
                            ' empty message the row falls through to the price list step.
                            If Not Result Then
                                If Customer.ERR.Length > 0 Then
                                    SaveErrorFile("", FileERR.ToString, intLineError, Customer.ERR, "CustNo=" & CustomerRecord.CustNo & ",CustName=" & CustomerRecord.CustName & ",BranchCode=" & CustomerRecord.BranchCode)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            Else
                                AffectRow.Updated += 1
                            End If

                            ' The price list link is made only when the row names a price list;
                            ' otherwise Result still holds the customer save outcome for the check
                            ' below.
                            If CV.String(dr("PriceListNo")) <> "" Then
                                ' An existing price list link for the customer is updated,
                                ' otherwise a new one is saved.
                                If Customer.IsExistCustomerPromotion_IN_PriceList(CustomerRecord.CustNo) Then
                                    Result = Customer.UpdateCustomerPromotion_PriceList(CustomerRecord.CustNo, CustomerRecord.PriceListNo)
                                Else
                                    Result = Customer.SaveCustomerPromotion_PriceList(CustomerRecord.CustNo, CustomerRecord.PriceListNo)
                                End If
                            End If
                            If Not Result Then
                                If Customer.ERR.Length > 0 Then
                                    ' The logged message names the price list so a link failure
                                    ' can be told apart from a customer save failure.
                                    SaveErrorFile("", FileERR.ToString, intLineError, Customer.ERR & "  >>Error in PriceListNo=" & CustomerRecord.PriceListNo, "CustNo=" & CustomerRecord.CustNo & ",CustName=" & CustomerRecord.CustName & ",BranchCode=" & CustomerRecord.BranchCode)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If

                            iProgress.Value += 1
                            Application.DoEvents()
                        Catch ex As Exception
                            ' The per-row catch logs the exception text with the customer fields
                            ' known so far and advances progress, so one bad row does not stop the
                            ' file.
                            SaveErrorFile("", FileERR, intLineError, ex.Message, "CustNo=" & CustomerRecord.CustNo & ",CustName=" & CustomerRecord.CustName & ",BranchCode=" & CustomerRecord.BranchCode)
                            iProgress.Value += 1
                            Application.DoEvents()
                        End Try
                    End If
                Next

            End If
            ' Rows that failed were logged and skipped, so the commit still saves all the others.
            Customer.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Customer.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Customer.ERR
            MessageBox.Show(ex.Message, "Import_Customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SaveErrorFile("", FileERR, 0, Customer.ERR & vbNewLine & ex.Message, "")
        Finally
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts customer branch addresses from CustomerAddress.txt, resolving province and district
    ''' descriptions to codes as Import_Customer does, then trying an update before a save.
    ''' </summary>
    Friend Shared Function Import_CustomerAddress(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim CustomerAddress As New CustomerAddress
        Dim CustomerAddressRecord As CustomerAddress.AddrType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        CustomerAddress.BEGIN_TRANS()
        Try
            ImportData.Create_Temp_File(_InterfacePath, "CustomerAddress.txt", xFileName)

            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "CustomerAddress.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "CustomerAddress.txt") Then

                TextDB = Import.TextDB.GetDataText("CustomerAddress.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    CustomerAddress.ERR = ""
                    RunText += 1
                    ' Keyed on CustNo: a leading character code 26 skips the row, an empty CustNo
                    ' raises in Asc and rolls back the file.
                    If Asc(dr("CustNo")) <> 26 Then
                        CustomerAddressRecord = New CustomerAddress.AddrType
                        CustomerAddressRecord.CustNo = CV.String(dr("CustNo"))
                        CustomerAddressRecord.BranchNo = CV.String(dr("BranchNo"))
                        CustomerAddressRecord.BranchName = CV.String(dr("BranchName"))

                        CustomerAddressRecord.Addr1 = CV.String(dr("Addr1"))
                        CustomerAddressRecord.Addr2 = CV.String(dr("Addr2"))
                        CustomerAddressRecord.Tumbol = CV.String(dr("Tumbol"))
                        CustomerAddressRecord.AmphurCode = CV.String(dr("AmphurCode"))
                        CustomerAddressRecord.ProvCode = CV.String(dr("ProvCode"))
                        CustomerAddressRecord.Postcode = CV.String(dr("Postcode"))
                        CustomerAddressRecord.Phone = CV.String(dr("Phone"))

                        ' A province value that is not a known code is treated as a description
                        ' and swapped for its code; an empty value is kept.
                        If CustomerAddressRecord.ProvCode <> "" AndAlso Not CustomerAddress.Exist_ProvCode(CustomerAddressRecord.ProvCode) Then
                            CustomerAddressRecord.ProvCode = CustomerAddress.Get_ProvCode_by_ProvDesc(CustomerAddressRecord.ProvCode)
                        End If
                        ' The district check uses the province already resolved above, so these
                        ' two steps must stay in this order.
                        If Not CustomerAddress.Exist_AmphurCode(CustomerAddressRecord.AmphurCode, CustomerAddressRecord.ProvCode) Then
                            CustomerAddressRecord.AmphurCode = CustomerAddress.Get_AmphurCode_by_AmphurDesc(CustomerAddressRecord.AmphurCode, CustomerAddressRecord.ProvCode)
                        End If

                        ' Update first; only a False result leads to a save, counted as an insert
                        ' when it succeeds.
                        Result = CustomerAddress.UpdateCustomerAddress_Import(CustomerAddressRecord)
                        If Not Result Then
                            Result = CustomerAddress.SaveCustomerAddress_Import(CustomerAddressRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If CustomerAddress.ERR.Length > 0 Then
                                    ' Logged with customer number and branch number.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, CustomerAddress.ERR, "CustNo=" & CustomerAddressRecord.CustNo & ",BranchNo=" & CustomerAddressRecord.BranchNo)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                        ' The progress step sits inside the character-code check, so skipped rows
                        ' do not advance the bar here.
                        iProgress.Value += 1
                        Application.DoEvents()
                    End If
                Next
            End If
            ' One commit for all address rows.
            CustomerAddress.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            CustomerAddress.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = CustomerAddress.ERR
            MessageBox.Show(ex.Message, "Import_CustomerAddress", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If CustomerAddress.Exist_Transaction Then
                CustomerAddress.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Upserts open invoice balances per customer from Outstanding.txt and marks each invoice
    ''' complete when its paid total equals its balance.
    ''' </summary>
    Friend Shared Function Import_Outstanding(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Outstanding As New Outstanding
        Dim iRecord As Outstanding.OutstandingType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False
        '"Outstanding.txt"
        '"CustNo|InvNumber|InvDate|Balance|PayTotal";

        Outstanding.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Outstanding.txt", xFileName)

            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Outstanding.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "Outstanding.txt") Then

                TextDB = Import.TextDB.GetDataText("Outstanding.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Outstanding.ERR = ""
                    RunText += 1
                    ' Keyed on CustNo: a leading character code 26 skips the row, an empty CustNo
                    ' raises in Asc and rolls back the file.
                    If Asc(dr("CustNo")) <> 26 Then
                        iRecord = New Outstanding.OutstandingType
                        iRecord.CustNo = CV.String(dr("CustNo"))
                        iRecord.InvNumber = CV.String(dr("InvNumber"))
                        iRecord.InvDate = CV.String(dr("InvDate"))
                        iRecord.Balance = CV.Double(dr("Balance"))
                        iRecord.PayTotal = CV.Double(dr("PayTotal"))
                        ' The compare is an exact Double equality: balance 500 with paid total 500
                        ' sets Completely to 1, while 500 against 200 or 499.99 sets 0.
                        If iRecord.Balance = iRecord.PayTotal Then
                            iRecord.Completely = 1
                        Else
                            iRecord.Completely = 0
                        End If

                        ' Edit first, add when the edit reports False.
                        Result = Outstanding.EditOutstanding_Import(iRecord)
                        If Not Result Then
                            Result = Outstanding.AddOutstanding_Import(iRecord)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Outstanding.ERR.Length > 0 Then
                                    ' Logged with customer number and invoice number.
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Outstanding.ERR, "CustNo=" & iRecord.CustNo & ",InvNumber=" & iRecord.InvNumber)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            AffectRow.Updated += 1
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all outstanding rows.
            Outstanding.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Outstanding.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Outstanding.ERR
            MessageBox.Show(ex.Message, "Import_Outstanding", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Outstanding.Exist_Transaction Then
                Outstanding.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

#End Region

#Region "Document"

    ''' <summary>
    ''' Adds or updates document types from DocumentType.txt, checking existence first and then
    ''' calling either the add or the update; both paths log failures that carry a message.
    ''' </summary>
    Friend Shared Function Import_DocumentType(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim Document As New DocumentType
        Dim DocType As DocumentType.DocumentTypeType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        Document.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "DocumentType.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "DocumentType.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "DocumentType.txt") Then

                TextDB = Import.TextDB.GetDataText("DocumentType.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    Document.ERR = ""
                    RunText += 1
                    ' The skip test reads the first column through CV.String.
                    If Asc(CV.String(dr(0))) <> 26 Then
                        DocType = New DocumentType.DocumentTypeType
                        DocType.DocumentTypeCode = CV.String(dr("DocumentTypeCode"))
                        DocType.DocumentTypeName = CV.String(dr("DocumentTypeName"))
                        DocType.WHSRef = CV.String(dr("WHSRef"))


                        ' Unlike the edit-then-add imports, the existence check decides the path,
                        ' so a failed update is logged instead of falling through to an add.
                        Result = Document.IsExistDocumentType(DocType.DocumentTypeCode)
                        If Not Result Then
                            Result = Document.AddDocumentType_Import(DocType)
                            If Result Then
                                AffectRow.Inserted += 1
                            Else
                                If Document.ERR.Length > 0 Then
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Document.ERR, "Code=" & DocType.DocumentTypeCode & ",Description=" & DocType.DocumentTypeName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        Else
                            ' Existing types are updated and counted as Updated only when the
                            ' update reports success.
                            Result = Document.Update_DocumentType(DocType)
                            If Result Then
                                AffectRow.Updated += 1
                            Else
                                If Document.ERR.Length > 0 Then
                                    SaveErrorFile(String.Empty, FileERR.ToString, RunText, Document.ERR, "Code=" & DocType.DocumentTypeCode & ",Description=" & DocType.DocumentTypeName)
                                    iProgress.Value += 1
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all document types.
            Document.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            Document.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = Document.ERR
            MessageBox.Show(ex.Message, "Import_DocumentType", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Document.Exist_Transaction Then
                Document.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function
    ''' <summary>
    ''' Replaces dummy customer numbers with real ones on earlier transactions, as listed in
    ''' DummyCode.txt. TableType chooses which kind of transaction is changed, and every successful
    ''' change counts as Updated.
    ''' </summary>
    Friend Shared Function Import_DummyCustomer_Invoice(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim DummyCustomer As New DummyCustomer
        Dim DCRecord As DummyCustomer.DummyCustomerType
        Dim AffectRow As ImportData.AffectRow = Nothing
        Dim TextDB As New DataSet
        Dim Result As Boolean = False

        DummyCustomer.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "DummyCode.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "DummyCode.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"
            Dim RunText As Integer = 0
            If System.IO.File.Exists(_InterfacePath & "\" & "DummyCode.txt") Then

                TextDB = Import.TextDB.GetDataText("DummyCode.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                For Each dr As DataRow In TextDB.Tables(0).Rows
                    DummyCustomer.ERR = ""
                    RunText += 1
                    ' The skip test reads the first column through CV.String.
                    If Asc(CV.String(dr(0))) <> 26 Then
                        DCRecord = New DummyCustomer.DummyCustomerType
                        DCRecord.DocNo = CV.String(dr("DocNo"))
                        DCRecord.DummyCustNo = CV.String(dr("DummyCustNo"))
                        DCRecord.NewCustNo = CV.String(dr("NewCustNo"))
                        DCRecord.TableType = CV.String(dr("TableType"))

                        ' Result is reset so that a TableType matching no case below ends as a
                        ' failed row.
                        Result = False
                        Select Case DCRecord.TableType

                            ' "02" or "OB" changes OB transactions; because of Option Compare
                            ' Text, "ob" matches as well.
                            Case Is = "02", "OB"
                                Result = DummyCustomer.Update_DummyCustomer_OB_Transactoin(DCRecord)

                            ' "03"/"IR" and "04"/"VS" both go to the same invoice update.
                            Case Is = "03", "IR"
                                Result = DummyCustomer.Update_DummyCustomer_Invoice_Transactoin(DCRecord)

                            Case Is = "04", "VS"
                                Result = DummyCustomer.Update_DummyCustomer_Invoice_Transactoin(DCRecord)

                        End Select

                        If Result Then
                            AffectRow.Updated += 1
                        Else
                            ' A row with an unknown TableType fails with an empty ERR, so it is
                            ' neither logged nor counted, only stepped past on the bar.
                            If DummyCustomer.ERR.Length > 0 Then
                                SaveErrorFile(String.Empty, FileERR.ToString, RunText, DummyCustomer.ERR, "DocNo=" & DCRecord.DocNo & ",NewCustomer=" & DCRecord.NewCustNo)
                                iProgress.Value += 1
                                Continue For
                            End If
                        End If
                    End If
                    iProgress.Value += 1
                    Application.DoEvents()
                Next
            End If
            ' One commit for all changes in the file.
            DummyCustomer.COMMIT_TRANS()
            AffectRow.Result = True
        Catch ex As Exception
            DummyCustomer.ROLLBACK_TRANS()
            AffectRow.Result = False
            AffectRow.ERR = DummyCustomer.ERR
            MessageBox.Show(ex.Message, "Import_DummyCustomer_Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If DummyCustomer.Exist_Transaction Then
                DummyCustomer.ROLLBACK_TRANS()
                AffectRow.Result = False
            End If
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

#End Region

#Region "Transaction"

    ''' <summary>
    ''' Turns Transfer.txt rows into stock transfer documents: consecutive rows with the same source
    ''' warehouse, target warehouse and DocType share one generated header, each row becomes a
    ''' numbered detail line, and each detail moves its quantity between the two vans' stock. The
    ''' header's net total is written when the next header opens and once more after the last row.
    ''' </summary>
    Friend Shared Function Import_Transfer(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim AffectRow As New ImportData.AffectRow
        Dim RowCount As Integer = 0
        Dim TextDB As New DataSet
        Dim tmpDocNo As String
        Dim tmpFromWHS As String
        Dim tmpToWHS As String
        Dim tmpInvno As String
        Dim tmpRefNo As String
        Dim tmpTransacType As String
        Dim tmpItemCode As String
        ' Quantities are whole numbers here, so a file value is taken as an Integer.
        Dim tmpQty As Integer
        Dim tmpNetTotal As Double

        Dim TransacObj As New Transac
        Dim TransacDetailRecord As Transac.TransacDetailType = Nothing
        Dim TransacHeaderRecord As Transac.TransacHeaderType = Nothing
        Dim UnitOfItemObj As New UnitOfItem
        Dim StockOnVanObj As New StockOnVan
        Dim StockOnVanRecord_From As StockOnVan.StockOnVanType
        Dim StockOnVanRecord_To As StockOnVan.StockOnVanType
        Dim DocNumberObj As New DocNumber
        Dim SysConf As New SysConf

        tmpInvno = ""
        ' Running sum of detail amounts for the header that is currently open, reset each time a
        ' header opens.
        tmpNetTotal = 0
        tmpItemCode = ""
        tmpQty = 0

        ' One transaction spans all headers, details and stock changes of the file.
        TransacObj.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "Transfer.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "Transfer.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"

            If System.IO.File.Exists(_InterfacePath & "\" & "Transfer.txt") Then

                TextDB = Import.TextDB.GetDataText("Transfer.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                ' Keys of the header currently open; empty values mean no header has been opened
                ' yet.
                Dim pTmpFromWHS As String = ""
                Dim pTmpToWHS As String = ""
                Dim pTmpTransacType As String = ""
                ' Detail sequence inside the current header, restarted at 1 for each new header.
                Dim pSeq As Short

                ' LineCount counts every row, so logged line numbers match row positions in the
                ' file.
                Dim LineCount As Integer = 0
                For Each dr As DataRow In TextDB.Tables(0).Rows
                    LineCount += 1
                    Try

                        tmpFromWHS = CV.String(dr("FromWhsCode"))
                        tmpToWHS = CV.String(dr("ToWhsCode"))
                        tmpDocNo = CV.String(dr("DocNo"))
                        tmpRefNo = CV.String(dr("RefDocNo"))
                        tmpTransacType = CV.String(dr("DocType"))

                        ' A row whose DocType and DocNo are both blank does nothing but step the
                        ' bar.
                        If tmpTransacType.Trim <> "" OrElse tmpDocNo.Trim <> "" Then

                            ' Each row is checked for an existing detail with the same DocType and
                            ' DocNo, so importing the same file twice logs every row as a
                            ' duplicate instead of writing it again.
                            If Not TransacObj.Exist_Detail_DocNo_Import(tmpTransacType, tmpDocNo) Then

                                ' A new header opens whenever source, target or type differs from
                                ' the previous row: rows W1→V1 type 1, W1→V1 type 1, W1→V2 type 1
                                ' give one header with details 1 and 2, then a second header with
                                ' detail 1.
                                If Not (tmpFromWHS = pTmpFromWHS _
                                        AndAlso tmpToWHS = pTmpToWHS _
                                        AndAlso tmpTransacType = pTmpTransacType) Then

                                    ' pTmpToWHS is empty only when no header is open. Otherwise
                                    ' this writes the running total of the header just closed,
                                    ' because tmpInvno still holds that header's number here.
                                    If pTmpToWHS <> "" Then

                                        ' Written under the header that was just closed, using
                                        ' that header's type.
                                        TransacObj.Update_NetTotal_Import(tmpInvno, pTmpTransacType, tmpNetTotal)
                                    End If

                                    ' Each type takes its document number from its own DocNumber
                                    ' sequence.
                                    Select Case tmpTransacType

                                        Case Is = "A" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.Received_Supplier, True, 1)
                                        Case Is = "B" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.Return_Supplier, True, 1)
                                        Case Is = "1" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.ToVanType, True, 1)
                                        Case Is = "2" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.ReturnType, True, 1)

                                        Case Else
                                            tmpInvno = ""
                                            AffectRow.ERR = tmpTransacType & " : Invalid TransacType Data.!!!"
                                            ' Any other DocType is logged and the row skipped. The
                                            ' previous-row keys are cleared, so the next valid row
                                            ' opens a new header and every following row of that
                                            ' type is checked and logged again.
                                            SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                            pTmpFromWHS = ""
                                            pTmpToWHS = ""
                                            pTmpTransacType = ""
                                            Continue For

                                    End Select
                                    TransacHeaderRecord.DocNo = tmpInvno
                                    TransacHeaderRecord.TransacType = tmpTransacType
                                    ' The header date comes from the file's RefDocDate and the
                                    ' reference date is today, the reverse of Import_IR.
                                    TransacHeaderRecord.DocDate = CV.String(dr("RefDocDate"))
                                    TransacHeaderRecord.DocTime = CurrentTime_HHmm
                                    TransacHeaderRecord.RefNo = tmpRefNo
                                    TransacHeaderRecord.RefDate = CurrentDate
                                    TransacHeaderRecord.FromVanNo = tmpFromWHS
                                    TransacHeaderRecord.VanNo = tmpToWHS

                                    Select Case tmpTransacType

                                        Case Is = "A", "1"
                                            ' For types A and 1 the salesman belongs to the
                                            ' receiving van, for B and 2 to the sending van.
                                            TransacHeaderRecord.SalesNo = TransacObj.Get_SalesNo(TransacHeaderRecord.VanNo)

                                        Case Is = "B", "2"
                                            TransacHeaderRecord.SalesNo = TransacObj.Get_SalesNo(TransacHeaderRecord.FromVanNo)

                                    End Select

                                    ' Company and branch are derived from that salesman, not from
                                    ' system settings.
                                    TransacHeaderRecord.CompanyID = TransacObj.Get_CompanyID(TransacHeaderRecord.SalesNo)
                                    TransacHeaderRecord.BranchCode = TransacObj.Get_BranchCode(TransacHeaderRecord.SalesNo)
                                    TransacHeaderRecord.DocStatus = "N"
                                    TransacHeaderRecord.Approved = 1
                                    TransacHeaderRecord.UpdateStk = 1

                                    ' Exactly one inserted row counts as success; anything else
                                    ' logs and skips the row.
                                    RowCount = TransacObj.AddTransacHeader_Import(TransacHeaderRecord)
                                    If RowCount = 1 Then
                                        AffectRow.Inserted += 1
                                    Else
                                        AffectRow.ERR = TransacObj.ERR
                                        SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                        ' The previous-row keys are not updated on this path, so
                                        ' the next row with the same keys tries to open a header
                                        ' again.
                                        Continue For
                                    End If
                                    ' The document counter is updated only after the header row
                                    ' was inserted.
                                    Select Case tmpTransacType.ToUpper

                                        Case Is = "A" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.Received_Supplier)
                                        Case Is = "B" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.Return_Supplier)
                                        Case Is = "1" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.ToVanType)
                                        Case Is = "2" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.ReturnType)

                                    End Select
                                    ' Keys are remembered only after a successful header, so later
                                    ' rows with the same keys join it.
                                    pTmpFromWHS = tmpFromWHS
                                    pTmpToWHS = tmpToWHS
                                    pTmpTransacType = tmpTransacType

                                    pSeq = 1
                                    tmpNetTotal = 0

                                End If

                                tmpItemCode = CV.String(dr("ItemCode"))
                                ' A product unknown to StockOnVan gets quantity 0, but its detail
                                ' line is still written.
                                If StockOnVanObj.Exist_Product(tmpItemCode) Then
                                    tmpQty = CV.Integer(dr("Qty"))
                                Else
                                    tmpQty = 0
                                End If

                                ' The detail carries the generated number, while the file's DocNo
                                ' is kept in InvNumber.
                                TransacDetailRecord.DocNo = tmpInvno
                                TransacDetailRecord.TransacType = tmpTransacType
                                TransacDetailRecord.Seq = pSeq
                                TransacDetailRecord.ItemCode = tmpItemCode
                                TransacDetailRecord.IsFree = 0
                                TransacDetailRecord.UnitCode = CV.String(dr("UnitCode"))
                                ' A placeholder; the real factor is fetched further down before
                                ' the insert.
                                TransacDetailRecord.UnitFactor = 1
                                TransacDetailRecord.Qty = tmpQty
                                TransacDetailRecord.Amount = CV.Double(dr("Amount"))

                                TransacDetailRecord.InvNumber = CV.String(dr("DocNo"))
                                TransacDetailRecord.InvDate = CV.String(dr("DocDate"))

                                Select Case TransacDetailRecord.TransacType.ToUpper

                                    Case "B", "2", "A", "1"
                                        TransacDetailRecord.RTypeCode = CV.String(dr("RTypeCode"))
                                        ' "02" or "B" in any case becomes "B", every other value,
                                        ' empty included, becomes "G": "01" gives "G", "b" gives
                                        ' "B".
                                        If TransacDetailRecord.RTypeCode = "02" OrElse (TransacDetailRecord.RTypeCode).ToUpper = "B" Then
                                            TransacDetailRecord.RTypeCode = "B"
                                        Else
                                            TransacDetailRecord.RTypeCode = "G"
                                        End If

                                    Case Else
                                        TransacDetailRecord.RTypeCode = ""

                                End Select

                                ' Key-in quantity and net amount mirror the quantity and amount
                                ' already set.
                                TransacDetailRecord.KeyInQty = TransacDetailRecord.Qty
                                TransacDetailRecord.NetAmount = TransacDetailRecord.Amount
                                ' The factor is looked up for the unit the file names.
                                TransacDetailRecord.UnitFactor = UnitOfItemObj.Get_UnitFactor_Import(TransacDetailRecord.ItemCode, TransacDetailRecord.UnitCode)

                                ' Accumulated into the current header's total.
                                tmpNetTotal += TransacDetailRecord.Amount

                                ' Stock changes follow only when the detail was inserted as
                                ' exactly one row.
                                RowCount = TransacObj.AddTransacDetail_Import(TransacDetailRecord)

                                If RowCount = 1 Then

                                    StockOnVanRecord_From = New StockOnVan.StockOnVanType
                                    StockOnVanRecord_To = New StockOnVan.StockOnVanType
                                    ' Each of the four types applies the same move: RTypeCode "B"
                                    ' moves DamageQty from FromVanNo to VanNo, any other moves
                                    ' OnhandQty. Quantity 5 with a sending van at 20 and a
                                    ' receiving van at 3 leaves 15 and 8.
                                    Select Case tmpTransacType.ToUpper

                                        Case "A"    'Van Transfer to Sales   Van From -(Move Balance) / To +(Move Balance)

                                            If TransacDetailRecord.RTypeCode.ToUpper = "B" Then


                                                '  Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' The record is read fresh from storage before the
                                                ' quantity is changed, so earlier rows of the same
                                                ' file are already included.
                                                StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                                ' Result is overwritten by each stock save, so it
                                                ' reports the last save in the file.
                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    ' If the sending side fails, the receiving side is
                                                    ' skipped, while the detail inserted above stays in
                                                    ' the transaction.
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                                ' Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Good stock on hand leaves the sending van.
                                                StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' The same quantity is added to the receiving van's
                                                ' on-hand stock.
                                                StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            End If


                                        Case "B"    'Van Transfer to DC      Van From -(Move Onhand)

                                            If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                                ' Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Damaged stock leaves the sending van for type B.
                                                StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' And is added to the receiving van's damaged stock.
                                                StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                                ' Update From Van StockOnVan  (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' On-hand stock moves out of the sending van for
                                                ' type B.
                                                StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan  (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' On-hand stock moves into the receiving van.
                                                StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            End If

                                        Case "1"    'Van Support to Sales   Van From -(Move Balance) / To +(Move Balance)

                                            If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                                ' Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Type 1 with RTypeCode "B" reduces the sending
                                                ' van's damaged stock.
                                                StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' And raises the receiving van's damaged stock by
                                                ' the same amount.
                                                StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                                ' Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Type 1 good stock leaves the sending van's on-hand
                                                ' quantity.
                                                StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' And is added to the receiving van's on-hand
                                                ' quantity.
                                                StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            End If


                                        Case "2"    'Van Support to DC       Van From -(Move Onhand)

                                            If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                                ' Update From Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Type 2 with RTypeCode "B" takes damaged stock from
                                                ' the sending van.
                                                StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' And adds it to the receiving van's damaged stock.
                                                StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                                ' Update From Van StockOnVan  (ข้อมูลหลัก)
                                                StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                                ' Type 2 good stock leaves the sending van's on-hand
                                                ' quantity.
                                                StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                                ' Update To Van StockOnVan  (ข้อมูลหลัก)
                                                StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                                ' And raises the receiving van's on-hand quantity.
                                                StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                                AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                                If Not AffectRow.Result Then
                                                    AffectRow.ERR = StockOnVanObj.ERR
                                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                    Continue For
                                                End If

                                            End If

                                    End Select

                                Else
                                    ' The detail insert failed; the row is logged and skipped with
                                    ' its header left open.
                                    AffectRow.ERR = TransacObj.ERR
                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                    Continue For
                                End If
                                ' The sequence advances only after a row fully succeeds, so the
                                ' next stored detail takes the following number.
                                pSeq += 1

                            Else
                                ' Duplicate DocNos are also collected into ERR, separated by
                                ' commas, for the caller to report.
                                AffectRow.ERR = AffectRow.ERR & tmpDocNo & ","
                                SaveErrorFile("", FileERR, LineCount, "Duplicated record.", "DocNo=" & tmpDocNo & ",RefNo" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                Continue For
                            End If
                        End If

                        iProgress.Value += 1
                        Application.DoEvents()
                    Catch ex As Exception
                        ' Any exception in a row is logged without row text and the loop
                        ' continues; writes that row made before the exception stay in the
                        ' transaction.
                        SaveErrorFile("", FileERR, LineCount, ex.Message, "")
                        Continue For
                    End Try
                Next

                ' Writes the total of the last header, since no following row closes it.
                If pTmpToWHS <> "" Then
                    TransacObj.Update_NetTotal_Import(tmpInvno, pTmpTransacType, tmpNetTotal)
                End If

            End If
            ' Committed even when rows were logged, so every successful header, detail and stock
            ' change is kept.
            TransacObj.COMMIT_TRANS()
        Catch ex As Exception
            AffectRow.Result = False
            AffectRow.ERR = TransacObj.ERR
            TransacObj.ROLLBACK_TRANS()
            MessageBox.Show(ex.Message, "Import_Transfer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Turns IR.txt rows into stock documents like Import_Transfer, but it also registers both
    ''' warehouses as vans, groups rows by document number as well as warehouses and type, rejects
    ''' documents already imported, and converts case quantities into pieces.
    ''' </summary>
    Friend Shared Function Import_IR(ByRef iProgress As ProgressBar, ByVal xFileName As String) As ImportData.AffectRow
        Dim AffectRow As New ImportData.AffectRow
        Dim RowCount As Integer = 0
        Dim TextDB As New DataSet
        Dim tmpDocNo As String
        Dim tmpFromWHS As String
        Dim tmpToWHS As String
        Dim tmpInvno As String
        Dim tmpRefNo As String
        Dim tmpTransacType As String
        Dim tmpItemCode As String
        ' Piece quantity, derived from the case quantity times the unit factor.
        Dim tmpQty As Integer
        Dim tmpQtyCS As Integer
        ' Whole-number unit factor of the unit named in the file, used to turn cases into pieces.
        Dim tmpUnitFactor As Integer
        Dim tmpNetTotal As Double
        ' Company code read from each row; it goes onto the vans and the header.
        Dim tmpCompanyID As String

        Dim TransacObj As New Transac
        Dim TransacDetailRecord As Transac.TransacDetailType = Nothing
        Dim TransacHeaderRecord As Transac.TransacHeaderType = Nothing
        Dim UnitOfItemObj As New UnitOfItem
        Dim StockOnVanObj As New StockOnVan
        Dim StockOnVanRecord_From As StockOnVan.StockOnVanType
        Dim StockOnVanRecord_To As StockOnVan.StockOnVanType
        Dim DocNumberObj As New DocNumber
        Dim SysConf As New SysConf

        tmpInvno = ""
        tmpNetTotal = 0
        tmpItemCode = ""
        tmpUnitFactor = 0
        tmpCompanyID = ""

        ' One transaction covers vans, headers, details and stock changes.
        TransacObj.BEGIN_TRANS()
        Try

            ImportData.Create_Temp_File(_InterfacePath, "IR.txt", xFileName)
            Dim FileInTextFile As New System.IO.FileInfo(_InterfacePath & "\" & "IR.txt")
            Dim FileERR As String = _InterfacePath & "\" & Microsoft.VisualBasic.Mid(FileInTextFile.Name, 1, FileInTextFile.Name.Length - 4) & ".err"

            If System.IO.File.Exists(_InterfacePath & "\" & "IR.txt") Then

                TextDB = Import.TextDB.GetDataText("IR.txt")
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0
                AffectRow.Total = TextDB.Tables(0).Rows.Count

                Dim pTmpFromWHS As String = ""
                Dim pTmpToWHS As String = ""
                Dim pTmpTransacType As String = ""
                ' Starts as Nothing, which VB string comparison treats like an empty string, so
                ' the first row always opens a header.
                Dim pTmpDocNo As String
                Dim pSeq As Short

                Dim LineCount As Integer = 0
                Dim VanRecord As New StockOnVan.VanType
                For Each dr As DataRow In TextDB.Tables(0).Rows
                    LineCount += 1
                    Try
                        tmpCompanyID = CV.String(dr("CompanyID"))
                        tmpFromWHS = CV.String(dr("FromWhsCode"))
                        tmpToWHS = CV.String(dr("ToWhsCode"))
                        tmpDocNo = CV.String(dr("DocNo"))
                        ' The file's DocNo serves as the reference number; the header gets a
                        ' freshly generated number.
                        tmpRefNo = CV.String(dr("DocNo"))
                        tmpTransacType = CV.String(dr("DocType"))


                        ' begin Add Van
                        If tmpToWHS.Length > 0 Then
                            VanRecord = New StockOnVan.VanType
                            VanRecord.VanNo = tmpToWHS
                            VanRecord.VanDesc = tmpToWHS
                            VanRecord.CompanyID = tmpCompanyID
                            VanRecord.BranchCode = _Branch_Auto_System
                            ' The target is stored as a van (IsWarehouse 0) whose WHCode is the
                            ' source warehouse.
                            VanRecord.IsWarehouse = 0
                            VanRecord.WHCode = tmpFromWHS

                            If Not StockOnVanObj.Exist_Van_IR(tmpToWHS) Then
                                StockOnVanObj.AddVan_Import(VanRecord)
                            Else
                                StockOnVanObj.UpdateVan_Import(VanRecord)
                            End If
                        End If

                        If tmpFromWHS.Length > 0 Then
                            VanRecord = New StockOnVan.VanType
                            VanRecord.VanNo = tmpFromWHS
                            VanRecord.VanDesc = tmpFromWHS
                            VanRecord.CompanyID = tmpCompanyID
                            VanRecord.BranchCode = _Branch_Auto_System
                            ' The source is stored as a warehouse (IsWarehouse 1) that points to
                            ' itself as WHCode.
                            VanRecord.IsWarehouse = 1
                            VanRecord.WHCode = tmpFromWHS
                            If Not StockOnVanObj.Exist_Van_IR(tmpFromWHS) Then
                                StockOnVanObj.AddVan_Import(VanRecord)
                            Else
                                StockOnVanObj.UpdateVan_Import(VanRecord)
                            End If
                        End If

                        ' end Add Van

                        If tmpTransacType.Trim <> "" OrElse tmpDocNo.Trim <> "" Then

                            ' The grouping key includes the document number, so two documents with
                            ' the same warehouses and type still get separate headers.
                            If Not (tmpRefNo = pTmpDocNo AndAlso tmpFromWHS = pTmpFromWHS _
                                    AndAlso tmpToWHS = pTmpToWHS _
                                    AndAlso tmpTransacType = pTmpTransacType) Then

                                ' The duplicate check runs only when a header would open; since
                                ' the keys are not updated on rejection, each row of a duplicated
                                ' document is checked and logged again.
                                If Not TransacObj.Exist_Document_IR(tmpTransacType, tmpRefNo) Then

                                    Select Case tmpTransacType

                                        Case Is = "A" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.Received_Supplier, True, 1)
                                        Case Is = "B" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.Return_Supplier, True, 1)
                                        Case Is = "1" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.ToVanType, True, 1)
                                        Case Is = "2" : tmpInvno = DocNumberObj.GenDocNo(DocNumber.TransactionType.ReturnType, True, 1)

                                        Case Else
                                            tmpInvno = ""
                                            AffectRow.ERR = tmpTransacType & " : Invalid TransacType Data.!!!"
                                            SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                            Continue For
                                    End Select

                                    TransacHeaderRecord.DocNo = tmpInvno
                                    TransacHeaderRecord.TransacType = tmpTransacType
                                    ' Header date is today and the reference date comes from the
                                    ' file, the reverse of Import_Transfer.
                                    TransacHeaderRecord.DocDate = CurrentDate
                                    TransacHeaderRecord.DocTime = CurrentTime_HHmm
                                    TransacHeaderRecord.RefNo = tmpRefNo
                                    ' Every dash in the file date becomes a slash before it is
                                    ' stored.
                                    TransacHeaderRecord.RefDate = CV.String(dr("DocDate")).Replace("-", "/")

                                    TransacHeaderRecord.FromVanNo = tmpFromWHS
                                    TransacHeaderRecord.VanNo = tmpToWHS

                                    ' Company from the row, branch from system settings.
                                    TransacHeaderRecord.CompanyID = tmpCompanyID
                                    TransacHeaderRecord.BranchCode = _Branch_Auto_System
                                    TransacHeaderRecord.DocStatus = "N"
                                    TransacHeaderRecord.Approved = 1
                                    TransacHeaderRecord.UpdateStk = 1

                                    RowCount = TransacObj.AddTransacHeader_Import(TransacHeaderRecord)
                                    If RowCount = 1 Then
                                        ' The document counter is updated only after the header
                                        ' row went in.
                                        Select Case tmpTransacType.ToUpper

                                            Case Is = "A" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.Received_Supplier)
                                            Case Is = "B" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.Return_Supplier)
                                            Case Is = "1" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.ToVanType)
                                            Case Is = "2" : DocNumberObj.UpdateDocNo_Import(tmpInvno, DocNumber.TransactionType.ReturnType)
                                        End Select
                                        ' Inserted counts headers, not detail lines.
                                        AffectRow.Inserted += 1


                                    Else
                                        AffectRow.ERR = TransacObj.ERR
                                        SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                        Continue For
                                    End If

                                Else
                                    AffectRow.ERR = TransacObj.ERR
                                    SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "Duplicate with RefNo=" & tmpRefNo & ",TransacType=" & tmpTransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                    Continue For
                                End If

                                ' Remembered only after a header was added, so later rows of the
                                ' same document join it.
                                pTmpFromWHS = tmpFromWHS
                                pTmpToWHS = tmpToWHS
                                pTmpTransacType = tmpTransacType

                                pTmpDocNo = tmpRefNo
                                pSeq = 1
                                tmpNetTotal = 0

                            End If

                            tmpItemCode = CV.String(dr("ItemCode"))

                            ' The factor for the file's unit is taken before the product check and
                            ' converted with CInt, which rounds any fraction.
                            tmpUnitFactor = CInt(StockOnVanObj.Get_Product_UnitFactor(tmpItemCode, CV.String(dr("UnitCode"))))

                            If StockOnVanObj.Exist_Product(tmpItemCode) Then
                                tmpQtyCS = CV.Integer(dr("QtyCS"))
                            Else
                                tmpQtyCS = 0
                            End If
                            ' Cases become pieces: 3 cases of a unit with factor 12 give 36
                            ' pieces; an unknown product gives 0.
                            tmpQty = tmpQtyCS * tmpUnitFactor

                            TransacDetailRecord.DocNo = tmpInvno
                            TransacDetailRecord.TransacType = tmpTransacType
                            TransacDetailRecord.Seq = pSeq
                            TransacDetailRecord.ItemCode = tmpItemCode
                            TransacDetailRecord.IsFree = 0
                            ' Details are always stored in "PEICE" units, which matches the
                            ' quantity now being in pieces.
                            TransacDetailRecord.UnitCode = "PEICE"
                            TransacDetailRecord.UnitFactor = 1
                            TransacDetailRecord.Qty = tmpQty
                            TransacDetailRecord.Amount = CV.Double(dr("Amount"))

                            TransacDetailRecord.InvNumber = CV.String(dr("DocNo"))
                            ' The file date is stored on the detail with dashes turned into
                            ' slashes, as on the header.
                            TransacDetailRecord.InvDate = CV.String(dr("DocDate")).Replace("-", "/")

                            Select Case TransacDetailRecord.TransacType.ToUpper

                                Case "B", "2", "A", "1"

                                    TransacDetailRecord.RTypeCode = CV.String(dr("RTypeCode"))
                                    ' "02" or "B" in any case becomes "B", anything else "G".
                                    If TransacDetailRecord.RTypeCode = "02" OrElse (TransacDetailRecord.RTypeCode).ToUpper = "B" Then
                                        TransacDetailRecord.RTypeCode = "B"
                                    Else
                                        TransacDetailRecord.RTypeCode = "G"
                                    End If

                                Case Else
                                    TransacDetailRecord.RTypeCode = ""

                            End Select

                            TransacDetailRecord.KeyInQty = TransacDetailRecord.Qty
                            TransacDetailRecord.NetAmount = TransacDetailRecord.Amount
                            ' Looked up for "PEICE", replacing the placeholder factor 1.
                            TransacDetailRecord.UnitFactor = UnitOfItemObj.Get_UnitFactor_Import(TransacDetailRecord.ItemCode, TransacDetailRecord.UnitCode)

                            tmpNetTotal += TransacDetailRecord.Amount

                            RowCount = TransacObj.AddTransacDetail_Import(TransacDetailRecord)

                            ' Stock moves only after the detail was inserted as exactly one row.
                            If RowCount = 1 Then

                                StockOnVanRecord_From = New StockOnVan.StockOnVanType
                                StockOnVanRecord_To = New StockOnVan.StockOnVanType
                                ' As in Import_Transfer, every type moves DamageQty for RTypeCode
                                ' "B" and OnhandQty otherwise, from FromVanNo to VanNo, now in
                                ' pieces.
                                Select Case tmpTransacType.ToUpper

                                    Case "A"    'Van Transfer to Sales   Van From -(Move Balance) / To +(Move Balance)

                                        If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                            ' Update From Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                ' A failed sending-side save skips the receiving
                                                ' side; the detail row stays in the transaction.
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                            ' Update From Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' On-hand pieces leave the source warehouse.
                                            StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And arrive at the target van.
                                            StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        End If


                                    Case "B"    'Van Transfer to DC      Van From -(Move Onhand)

                                        If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                            ' Update From Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Damaged pieces leave the source for type B.
                                            StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And are added to the target's damaged stock.
                                            StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                            ' Update From Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Type B good pieces leave the source.
                                            StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And raise the target's on-hand stock.
                                            StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        End If

                                    Case "1"    'Van Support to Sales   Van From -(Move Balance) / To +(Move Balance)

                                        If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                            ' Update From Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Type 1 damaged pieces leave the source.
                                            StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And are added to the target's damaged stock.
                                            StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                            ' Update From Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Type 1 good pieces leave the source.
                                            StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And are added to the target's on-hand stock.
                                            StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        End If


                                    Case "2"    'Van Support to DC       Van From -(Move Onhand)

                                        If TransacDetailRecord.RTypeCode.ToUpper = "B" Then

                                            ' Update From Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Type 2 damaged pieces leave the source.
                                            StockOnVanRecord_From.DamageQty = StockOnVanRecord_From.DamageQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And are added to the target's damaged stock.
                                            StockOnVanRecord_To.DamageQty = StockOnVanRecord_To.DamageQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        Else  'ถ้าไม่ใช่ตั๋วเปล่า ไม่ว่าจะ b g

                                            ' Update From Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_From = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.FromVanNo, TransacDetailRecord.ItemCode)
                                            ' Type 2 good pieces leave the source.
                                            StockOnVanRecord_From.OnhandQty = StockOnVanRecord_From.OnhandQty - TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_From)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                            ' Update To Van StockOnVan  (ข้อมูลหลัก)
                                            StockOnVanRecord_To = StockOnVanObj.Get_StockOnVan(TransacHeaderRecord.VanNo, TransacDetailRecord.ItemCode)
                                            ' And are added to the target's on-hand stock.
                                            StockOnVanRecord_To.OnhandQty = StockOnVanRecord_To.OnhandQty + TransacDetailRecord.Qty

                                            AffectRow.Result = StockOnVanObj.Save_StockOnVan_Import(StockOnVanRecord_To)
                                            If Not AffectRow.Result Then
                                                AffectRow.ERR = StockOnVanObj.ERR
                                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                                Continue For
                                            End If

                                        End If

                                End Select

                            Else
                                ' The detail insert failed; the row is logged with generated and
                                ' reference numbers.
                                AffectRow.ERR = TransacObj.ERR
                                SaveErrorFile("", FileERR, LineCount, AffectRow.ERR, "DocNo=" & tmpInvno & ",RefNo=" & tmpRefNo & ",TransacType=" & TransacHeaderRecord.TransacType & ",DocDate=" & TransacHeaderRecord.DocDate)
                                Continue For
                            End If


                            ' The sequence advances only for a fully processed row.
                            pSeq += 1
                        End If

                        iProgress.Value += 1
                        Application.DoEvents()
                    Catch ex As Exception
                        ' Per-row exceptions are logged without row text and the loop continues
                        ' with the next row.
                        SaveErrorFile("", FileERR, LineCount, ex.Message, "")
                        Continue For
                    End Try
                Next

            End If
            ' Everything not rolled back by an outer failure is committed, including vans added
            ' for rejected rows.
            TransacObj.COMMIT_TRANS()
        Catch ex As Exception
            AffectRow.ERR = TransacObj.ERR
            TransacObj.ROLLBACK_TRANS()
            MessageBox.Show(ex.Message, "Import_Transfer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Saves each VanNo, ItemCode and Qty row of the stock file as a stock-on-van record inside one
    ''' transaction. The file name comes from ImportData.Read_Use_FileName with "Stock.txt" as
    ''' default, and failed item codes are collected into ERR.
    ''' </summary>
    Friend Shared Function Import_Stock(ByVal iProgress As ProgressBar) As ImportData.AffectRow
        Dim AffectRow As New ImportData.AffectRow
        Dim TextDB As New DataSet
        Dim iRecord As StockOnVan.StockOnVanType = Nothing
        Dim StockOnVan As New StockOnVan
        Dim vanNo As String
        Dim itemCode As String
        Dim Qty As Integer
        Dim FileName As String = ""

        '"Stock.txt"
        '"VanNo|ItemCode|Qty";

        StockOnVan.BEGIN_TRANS()
        Try

            ' Replaces the shared reader with one on the current interface folder before reading.
            Import.TextDB = New DatabaseText(_InterfacePath)
            FileName = ImportData.Read_Use_FileName(_InterfacePath, "Stock")
            ' An empty name from Read_Use_FileName falls back to "Stock.txt".
            If FileName = "" Then
                FileName = "Stock.txt"
            End If

            If System.IO.File.Exists(_InterfacePath & "\" & FileName) Then

                TextDB = Import.TextDB.GetDataText(FileName)
                iProgress.Maximum = TextDB.Tables(0).Rows.Count
                iProgress.Value = 0

                For Each dr As DataRow In TextDB.Tables(0).Rows

                    vanNo = CV.String(dr("VanNo"))
                    itemCode = CV.String(dr("ItemCode"))
                    Qty = CV.Integer(dr("Qty"))

                    ' The record is reused for every row; each row sets IsRecord to False and
                    ' overwrites van, item and quantity.
                    iRecord.IsRecord = False
                    iRecord.VanNo = vanNo
                    iRecord.ItemCode = itemCode
                    ' The file quantity is passed as OnhandQty; how it combines with stored stock
                    ' is decided by Save_StockOnVan_Import.
                    iRecord.OnhandQty = Qty

                    AffectRow.Result = StockOnVan.Save_StockOnVan_Import(iRecord)

                    If AffectRow.Result Then
                        AffectRow.Inserted += 1
                    Else
                        ' Failed item codes are appended with a trailing comma, e.g. "A1,B7,".
                        AffectRow.ERR = AffectRow.ERR & iRecord.ItemCode & ","
                    End If
                Next
            End If
            ' Result is set True before the commit whatever the per-row outcomes were, so ERR is
            ' the place to look for failed rows.
            AffectRow.Result = True
            StockOnVan.COMMIT_TRANS()
        Catch ex As Exception
            AffectRow.Result = False
            AffectRow.ERR = StockOnVan.ERR
            StockOnVan.ROLLBACK_TRANS()
            MessageBox.Show(ex.Message, "Import_Stock", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function
    ''' <summary>
    ''' Reads the same stock file line by line with a StreamReader instead of the shared reader,
    ''' splitting each line on "|" into van, item and quantity, and saves only positive quantities
    ''' inside one transaction.
    ''' </summary>
    Friend Shared Function Import_Stock_Line(ByVal iProgress As ProgressBar) As ImportData.AffectRow
        Dim AffectRow As New ImportData.AffectRow
        Dim iRecord As StockOnVan.StockOnVanType = Nothing
        Dim StockOnVan As New StockOnVan
        Dim vanNo As String
        Dim itemCode As String
        Dim Qty As Integer
        Dim FileName As String = ""

        '"Stock.txt"
        '"VanNo|ItemCode|Qty";

        StockOnVan.BEGIN_TRANS()
        Try
            Dim line As String
            Dim array() As String

            FileName = ImportData.Read_Use_FileName(_InterfacePath, "Stock")
            ' Same fallback name as Import_Stock when Read_Use_FileName returns nothing usable.
            If FileName = "" Then
                FileName = "Stock.txt"
            End If

            If System.IO.File.Exists(_InterfacePath & "\" & FileName) Then


                Dim reader As System.IO.StreamReader
                reader = New System.IO.StreamReader(_InterfacePath & "\" & FileName)
                ' The Finally below closes the file even when a line raises.
                Try
                line = ""
                While Not reader.EndOfStream
                    line = reader.ReadLine
                    ' The first blank or all-space line ends reading; any lines after it are
                    ' ignored.
                    If line.Trim = "" Then Exit While
                    ' A line such as "V01|A100|24" gives van "V01", item "A100" and quantity 24;
                    ' fields after the third are ignored.
                    array = line.Split("|")
                    vanNo = CV.String(array(0))
                    itemCode = CV.String(array(1))
                    ' CInt raises on a non-numeric quantity, and a line with fewer than three
                    ' fields raises on the index; either ends in the outer Catch and rolls back
                    ' every line saved so far.
                    Qty = CInt(array(2))

                    ' Zero and negative quantities are skipped without a save or a log.
                    If Qty > 0 Then

                        iRecord.IsRecord = False
                        iRecord.VanNo = vanNo
                        iRecord.ItemCode = itemCode
                        iRecord.OnhandQty = Qty

                        AffectRow.Result = StockOnVan.Save_StockOnVan_Import(iRecord)
                        If AffectRow.Result Then
                            AffectRow.Inserted += 1
                        Else
                            ' ERR holds only the message of the most recent failed save.
                            AffectRow.ERR = StockOnVan.ERR
                        End If
                    End If

                End While

                Finally
                reader.Dispose()
                reader.Close()
                End Try

            End If

            ' Commit once for all positive lines of the file.
            StockOnVan.COMMIT_TRANS()
        Catch ex As Exception
            AffectRow.Result = False
            AffectRow.ERR = StockOnVan.ERR
            StockOnVan.ROLLBACK_TRANS()
            MessageBox.Show(ex.Message, "Import_Stock", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            iProgress.Value = 0
        End Try
        Return AffectRow
    End Function

    ''' <summary>
    ''' Appends one error entry to the given log file, creating the file first if needed, as three
    ''' lines each prefixed with the current date and time: the line number, the row text and the
    ''' error message. A failure while writing only shows a message box, so logging never stops an
    ''' import.
    ''' </summary>
    Private Shared Function SaveErrorFile(ByVal fileOriginalPath As String, ByVal fileErrorPath As String, ByVal intLineError As Integer, ByVal ErrorMessage As String, ByVal Text As String) As String
        Try
            Dim SW As System.IO.StreamWriter
            Dim strFS As System.IO.FileStream
            ' FileMode.Create for a new file and FileMode.Append for an existing one, so entries
            ' from earlier runs stay in the log.
            If Not System.IO.File.Exists(fileErrorPath) Then
                strFS = New System.IO.FileStream(fileErrorPath, System.IO.FileMode.Create)
                ' Encoding.Default writes in the system's ANSI code page.
                SW = New System.IO.StreamWriter(strFS, System.Text.Encoding.Default)
            Else
                strFS = New System.IO.FileStream(fileErrorPath, System.IO.FileMode.Append)
                SW = New System.IO.StreamWriter(strFS, System.Text.Encoding.Default)
            End If
            ' Each entry reads like "<date>-<time> Line :5", then "Text :" and "Error :" lines in
            ' the same form.
            SW.WriteLine(LANRERO.CurrentDate & "-" & LANRERO.CurrentTime_HHmmss & " Line :" & intLineError.ToString)
            SW.WriteLine(LANRERO.CurrentDate & "-" & LANRERO.CurrentTime_HHmmss & " Text :" & Text)
            SW.WriteLine(LANRERO.CurrentDate & "-" & LANRERO.CurrentTime_HHmmss & " Error :" & ErrorMessage)
            SW.Close()
            SW.Close()
            strFS.Close()
            strFS.Dispose()
        Catch ex As Exception
            ' Exceptions are shown, not rethrown, so the import loop that called this continues
            ' with its next row.
            MessageBox.Show(ex.Message, "SaveErrorFile")
        End Try
    End Function

#End Region


End Class
