''' <summary>
''' The program's shared objects, for the life of the process.
''' </summary>
Module mDeclaration
    ''' <summary>
    ''' The program's one Database object: frmSmartGenerate creates and opens it at start and closes
    ''' it when the form closes. The connection itself is Database's shared one.
    ''' </summary>
    Friend DBObj As Database
End Module
