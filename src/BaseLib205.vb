''' <summary>
''' The program's helper library: text, date, number, path and file rules.
''' </summary>
Partial Module BaseLib205
End Module
