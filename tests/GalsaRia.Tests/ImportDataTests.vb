Imports System.IO

''' <summary>
''' Tests the file-import helpers of ImportData against a private temporary folder. The cases cover
''' finding a dated file and copying it over its plain name, copying a source file into the import
''' folder, and checking that promotion rows carry their keys. xUnit builds a new instance for each
''' test, so each test gets its own folder, and Dispose deletes that folder with everything in it.
''' Which error path ran is read from the captions that Dialogs collects.
''' </summary>
Public Class ImportDataTests
    Implements IDisposable
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "import-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Connect()
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dir, True)
    End Sub

    <Fact>
    Public Sub Read_Use_FileName_copies_the_dated_file_over_the_plain_name()
        ' SalesX.txt also starts with Sales, yet the call is expected to return the dated file and
        ' copy only its text, so the prefix alone does not pick a file.
        File.WriteAllText(Path.Combine(_Dir, "Sales_0315.txt"), "S01|Somchai")
        File.WriteAllText(Path.Combine(_Dir, "SalesX.txt"), "other")
        Assert.Equal("Sales_0315.txt", ImportData.Read_Use_FileName(_Dir, "Sales"))
        Assert.Equal("S01|Somchai", File.ReadAllText(Path.Combine(_Dir, "Sales.txt")))
        ' No match: nothing is copied and "" comes back.
        Assert.Equal("", ImportData.Read_Use_FileName(_Dir, "Item"))
        Assert.False(File.Exists(Path.Combine(_Dir, "Item.txt")))
        ' A folder that does not exist is reported and the name comes back.
        Assert.Equal("Item", ImportData.Read_Use_FileName(Path.Combine(_Dir, "none"), "Item"))
        ' Of the three calls only the missing folder raised a box, so exactly one caption is
        ' collected; Shown also empties the list for the next test.
        Assert.Equal({"Read_Use_FileName"}, Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Create_Temp_File_copies_a_file_into_the_import_folder()
        Dim source As String = Path.Combine(_Dir, "in.txt")
        File.WriteAllText(source, "a|b")
        Assert.True(ImportData.Create_Temp_File(_Dir, "Temp.txt", source))
        Assert.Equal("a|b", File.ReadAllText(Path.Combine(_Dir, "Temp.txt")))
        Assert.True(ImportData.Create_Temp_File(_Dir, "Empty.txt", ""))
        Assert.False(File.Exists(Path.Combine(_Dir, "Empty.txt")))
        ' A missing source returns False and raises the one box, while the empty source two lines
        ' up returns True without creating a file.
        Assert.False(ImportData.Create_Temp_File(_Dir, "Temp.txt", Path.Combine(_Dir, "missing.txt")))
        Assert.Equal({"Create_Temp_File"}, Dialogs.Shown())
    End Sub

    <Fact>
    Public Sub Verifiers_pass_only_when_every_row_has_its_key()
        Dim t As New DataTable
        t.Columns.Add("PromType") : t.Columns.Add("PromNo") : t.Columns.Add("PromCode") : t.Columns.Add("Step")
        t.Rows.Add("", "P1", "", "2")
        Dim ds As New DataSet
        ds.Tables.Add(t)
        ' Passing with PromType and PromCode empty shows those two are not needed for the step
        ' check; the next row also leaves PromNo empty, and the check then fails.
        Assert.True(ImportData.Verified_Import_PromStep("", ds))
        t.Rows.Add("", "", "", "3")
        Assert.False(ImportData.Verified_Import_PromStep("", ds))
        Assert.False(ImportData.Verified_Import_PromItem("", ds))
        ' A missing key column fails the check.
        Assert.False(ImportData.Verified_Import_DiscSeqHeader("", ds))
    End Sub
End Class
