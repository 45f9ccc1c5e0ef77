''' <summary>
''' Loads the database settings from the appSettings of EDKB04GUI.exe.config into Globals.
''' </summary>
Public Class DB_Connection
    Public Sub New()
        sConnectionString_edoka = System.Configuration.ConfigurationManager.AppSettings("sConnectionString_edoka")
        SqlTimeOut = System.Configuration.ConfigurationManager.AppSettings("SqlTimeOut")
        CDMUTER = System.Configuration.ConfigurationManager.AppSettings("CDMUTER")
    End Sub
End Class
