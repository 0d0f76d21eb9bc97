Namespace Global.SELVINIA.License
    ''' <summary>
    ''' The kind of document fetched from the invoice portal, as the start screen passes it: 1
    ''' purchase invoices, 2 sales invoices, 3 internet banking files, 4 UBL invoices (go2UBL).
    ''' </summary>
    Public Enum FileTypeEnum
        FileTypeUBL = 4
    End Enum
End Namespace
