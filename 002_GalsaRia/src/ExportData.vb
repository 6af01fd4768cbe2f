' Declares a tally structure holding result and process flags, per-action row counts, a verified
' count and error text, with no behaviour.
Option Compare Text

Public Class ExportData

#Region "Declaration Structure Class"

    Public Structure AffectRow
        Dim Result As Boolean
        Dim ProcessName As Boolean

        Dim Total As Integer
        Dim Inserted As Integer
        Dim Updated As Integer
        Dim Deleted As Integer
        Dim Count As Integer

        Dim Verified As Integer
        Dim ERR As String

    End Structure

#End Region

End Class
