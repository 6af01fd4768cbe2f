''' <summary>
''' A caller of GalsaRia, as the program is one: it connects the library to the galsaria database,
''' adds two provinces, reads them back and prints them.
''' </summary>
Module Program
    Sub Main()
        LANRERO.ConnectionString = "DRIVER={MySQL ODBC 8.0 Unicode Driver};SERVER=localhost;DATABASE=galsaria;UID=galsaria;PWD=galsaria;OPTION=67108866"
        LANRERO.DB_DRIVER = "MySQL ODBC"
        If Not New Database().Open_Connection() Then Return
        mDeclaration.UserLOGObj = New UserLog

        Dim provinces As New Province
        For Each added As String() In {New String() {"EX1", "Example North"}, New String() {"EX2", "Example South"}}
            provinces.DeleteProvince(added(0))
            provinces.AddProvince(New Province.ProvinceType With {.ProvCode = added(0), .ProvDesc = added(1)})
        Next
        For Each code As String In {"EX1", "EX2"}
            Dim row As DataRow = provinces.GetProvince(code).Tables("Province").Rows(0)
            Console.WriteLine(row("ProvCode") & "  " & row("ProvDesc"))
        Next
    End Sub
End Module
