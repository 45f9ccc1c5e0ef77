''' <summary>
''' Settings shared by the modules; DB_Connection loads them from the program's settings file.
''' </summary>
Module Globals
    Public sConnectionString_edoka As String
    Public SqlTimeOut As Integer
    Public CDMUTER As String
End Module
