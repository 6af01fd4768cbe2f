''' <summary>
''' End of day for the special-target free items.
''' </summary>
Public Class EndDailyBO
    ''' <summary>What an end-of-day step did.</summary>
    Public Class ResultInfo
        Public Success As Boolean
        Public Message As String = ""
    End Class

    ''' <summary>
    ''' Ends the day for the free items of special targets: flags the posted invoices not yet ended
    ''' (Transac.Update_EndDaily), so their free quantities no longer count as open.
    ''' </summary>
    Public Shared Sub End_Free_SpecialTarget(ByRef Result As ResultInfo, ByVal progress As ProgressBar)
        progress.Maximum = 1
        progress.Value = 0
        Result.Success = New Transac().Update_EndDaily()
        Result.Message = If(Result.Success, "Invoices ended for the day.", "No invoice to end.")
        progress.Value = 1
    End Sub
End Class
