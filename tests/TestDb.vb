''' <summary>
''' A fresh SQLite database from db/schema.sql, opened as SysVar.DBCon with the session values a
''' calling program sets.
''' </summary>
Friend Module TestDb
    Function Open(ByVal ASql As String) As IDbConnection
        Dim lo_Con As IDbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection

        lo_Con.ConnectionString = "Data Source=:memory:"
        lo_Con.Open()
        Using lo_Cmd As IDbCommand = lo_Con.CreateCommand
            lo_Cmd.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")) & ASql
            lo_Cmd.ExecuteNonQuery()
        End Using
        SysVar.DBCon = lo_Con
        SysVar.Gs_LANG = "DE"
        SysVar.G_CallName = False
        SysVar.G_SepDate = "-"
        SysVar.G_SepTime = ":"
        G_User.BenRecht = 100
        G_User.BenGruppe = "G0"
        G_User.UserId = "tester"
        G_Comp.Nr = "01"
        Return lo_Con
    End Function
End Module
