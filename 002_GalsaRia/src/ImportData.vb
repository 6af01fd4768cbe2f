' Stages import text files in a folder and checks loaded DataSets before use. Read_Use_FileName
' picks one file whose name is the base name plus an underscore suffix. It copies that file to the
' plain base-name .txt in the same folder and returns the picked name. Create_Temp_File copies a
' given file under another name in that folder. Each Verified_Import function walks the first
' table of its DataSet, counts in an AffectRow the rows whose key columns hold text, and returns
' True only when that count equals the row count; the shared result field is written only by
' Create_Temp_File, while the verify functions use locals of the same name.
Option Compare Text

Public Class ImportData

#Region "Function Temp Table"

    ''' <summary>
    ''' Only Total and Count are filled by the checks below; every other field stays at its default
    ''' value.
    ''' </summary>
    Public Structure AffectRow
        Dim Result As Boolean
        Dim ProcessName As String

        Dim Total As Integer
        Dim Inserted As Integer
        Dim Updated As Integer
        Dim Deleted As Integer
        Dim Count As Integer

        Dim Verified As Integer
        Dim ERR As String

    End Structure

    ''' <summary>
    ''' One value for the whole process, overwritten by each Create_Temp_File call, so after
    ''' overlapping calls it holds whichever finished last.
    ''' </summary>
    Shared result As Boolean = False
    ''' <summary>
    ''' Returns the bare name of the chosen file, an empty string when nothing matches, or the base
    ''' name itself when listing or copying throws.
    ''' </summary>
    Public Shared Function Read_Use_FileName(ByVal ImportPath As String, ByVal iFileName As String) As String
        Dim xFileNameOriginal As String = ""

        Try
            ' The pattern needs the underscore, so for base name ITEM a file ITEM_01.txt matches
            ' while ITEM.txt, the copy target, never does; a missing folder throws into the
            ' handler.
            Dim FileGroup As String() = System.IO.Directory.GetFiles(ImportPath, iFileName & "_*.txt")

            Dim s As Integer = 0
            ' The loop takes just the first entry GetFiles lists and exits, so with several
            ' matches the rest are ignored.
            While (s < FileGroup.Length)
                Dim File As String = FileGroup(s)
                xFileNameOriginal = File
                Exit While
            End While

            If Not xFileNameOriginal = "" Then
                Dim fi As System.IO.FileInfo = New System.IO.FileInfo(xFileNameOriginal)
                xFileNameOriginal = fi.Name
                fi.CopyTo(ImportPath & "\" & iFileName & ".txt", True)
            End If
        Catch ex As Exception
            ' Shows the error modally, then returns the base name so the caller still gets a
            ' non-empty value.
            MessageBox.Show(ex.Message, "Read_Use_FileName", MessageBoxButtons.OK, MessageBoxIcon.Error)
            xFileNameOriginal = iFileName
        End Try
        Return xFileNameOriginal
    End Function

    ''' <summary>
    ''' Copies xFileName into ImportPath under xSchemaFileName, replacing any file already there,
    ''' and returns True unless the copy throws.
    ''' </summary>
    Public Shared Function Create_Temp_File(ByVal ImportPath As String, ByVal xSchemaFileName As String, ByVal xFileName As String) As Boolean
        Dim xFileNameOriginal As String = ""

        Try
            ' An empty source name skips the copy yet still reports True.
            If Not xFileName = "" Then
                Dim fi As System.IO.FileInfo = New System.IO.FileInfo(xFileName)
                fi.CopyTo(ImportPath & "\" & xSchemaFileName, True)
            End If
            result = True
        Catch ex As Exception
            ' On failure the error box is shown and False is stored in the shared field as well as
            ' returned.
            MessageBox.Show(ex.Message, "Create_Temp_File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            result = False
        End Try
        Return result
    End Function

#End Region

#Region "Function Verified Data be Epicor"

    ''' <summary>
    ''' Returns True when every row of the first table has non-empty DiscSeq text, and False
    ''' otherwise or on any exception.
    ''' </summary>
    Friend Shared Function Verified_Import_DiscSeqHeader(ByVal SchemaName As String, ByVal dsHeader As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            ' Tables(0) throws when the DataSet has no table, which lands in the handler and
            ' yields False.
            RowsCount.Total = dsHeader.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsHeader.Tables(0).Rows
                ' A missing DiscSeq column also throws here, so the whole check fails rather than
                ' skipping the row.
                If CV.String(row("DiscSeq")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                ' Pumps pending window messages once per row so the form keeps repainting during
                ' large tables; event handlers run here before the next row is read.
                Application.DoEvents()
            Next

            ' With 5 rows and one blank DiscSeq, Count is 4 against Total 5 and the result is
            ' False; an empty table gives 0 = 0 and therefore True.
            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same check on DiscSeq as the header version; Count is not reset here but starts at zero in
    ''' the new structure, so results match.
    ''' </summary>
    Friend Shared Function Verified_Import_DiscSeqDetail(ByVal SchemaName As String, ByVal dsDetail As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsDetail.Tables(0).Rows.Count

            For Each row As DataRow In dsDetail.Tables(0).Rows
                If CV.String(row("DiscSeq")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule, keyed on CustNo.
    ''' </summary>
    Friend Shared Function Verified_Import_CustomerPromotion(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("CustNo")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule, keyed on PriceListNo.
    ''' </summary>
    Friend Shared Function Verified_Import_GroupPrice(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("PriceListNo")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule, but a row passes when any one of PriceListNo, ItemCode or UnitCode holds
    ''' text.
    ''' </summary>
    Friend Shared Function Verified_Import_GroupPriceList(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                ' A row with blank PriceListNo but ItemCode A1 still counts; only a row with all
                ' three blank lowers Count below Total.
                If CV.String(row("PriceListNo")) <> "" OrElse CV.String(row("ItemCode")) <> "" OrElse CV.String(row("UnitCode")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule; a row passes when PromType or PromNo holds text.
    ''' </summary>
    Friend Shared Function Verified_Import_PromHeader(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("PromType")) <> "" OrElse CV.String(row("PromNo")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule; a row passes when PromType, PromNo or PromCode holds text.
    ''' </summary>
    Friend Shared Function Verified_Import_PromItem(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("PromType")) <> "" OrElse CV.String(row("PromNo")) <> "" OrElse CV.String(row("PromCode")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule over PromType, PromNo, PromCode and Step.
    ''' </summary>
    Friend Shared Function Verified_Import_PromStep(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                ' Any single true test counts the row, so a row with all three text columns blank
                ' still counts when CV.Integer of Step equals 0.
                If CV.String(row("PromType")) <> "" OrElse CV.String(row("PromNo")) <> "" OrElse CV.String(row("PromCode")) <> "" OrElse CV.Integer(row("Step")) = 0 Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule, keyed on GroupCode.
    ''' </summary>
    Friend Shared Function Verified_Import_PromGroup(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("GroupCode")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same all-rows rule; a row passes when GroupCode or ItemCode holds text.
    ''' </summary>
    Friend Shared Function Verified_Import_PromGroupItem(ByVal SchemaName As String, ByVal dsData As DataSet) As Boolean
        Dim result As Boolean = False
        Dim RowsCount As New AffectRow
        Try
            RowsCount.Total = dsData.Tables(0).Rows.Count
            RowsCount.Count = 0

            For Each row As DataRow In dsData.Tables(0).Rows
                If CV.String(row("GroupCode")) <> "" OrElse CV.String(row("ItemCode")) <> "" Then
                    RowsCount.Count = RowsCount.Count + 1
                End If
                Application.DoEvents()
            Next

            If RowsCount.Total = RowsCount.Count Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        Finally

        End Try
        Return result
    End Function

#End Region

End Class
