Imports Microsoft.Win32

' The settings the database wizard records for the SQL Server stand-in of the tests (127.0.0.1, sa).
Module TestDatabase

    Public Sub UseTestDatabase()
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB")
        Key.SetValue("DBServer", "127.0.0.1")
        Key.SetValue("ConnectStringType", "SQL Authenication")
        Key.SetValue("SQLUserName", "sa")
        Key.SetValue("SQLPassword", "AssetDB1!")
        GetConnectionString()
    End Sub

End Module
