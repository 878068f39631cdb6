''' <summary>
''' The host's part: opens the menu database, sets the session values and shows the menu tree.
''' </summary>
Module Program
    ''' <summary>
    ''' Opens menue.db beside the program; a new file gets db/schema.sql and data.sql first.
    ''' </summary>
    Sub Main()
        Dim ls_Dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim ls_File As String = Path.Combine(ls_Dir, "menue.db")
        Dim lb_New As Boolean = Not File.Exists(ls_File)
        Dim lo_Con As IDbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
        Dim lo_Form As New Form
        Dim lo_TV As New TreeView

        lo_Con.ConnectionString = "Data Source=" & ls_File
        lo_Con.Open()
        If lb_New Then
            Using lo_Cmd As IDbCommand = lo_Con.CreateCommand
                lo_Cmd.CommandText = File.ReadAllText(Path.Combine(ls_Dir, "schema.sql")) & File.ReadAllText(Path.Combine(ls_Dir, "data.sql"))
                lo_Cmd.ExecuteNonQuery()
            End Using
        End If
        SysVar.DBCon = lo_Con
        SysVar.Gs_LANG = "DE"
        SysVar.G_CallName = True
        G_User.BenRecht = 950
        G_User.BenGruppe = "KASSE"
        G_User.UserId = "demo"
        G_Comp.Nr = "01"

        lo_Form.Text = "ks008TreeLV"
        lo_TV.Dock = DockStyle.Fill
        lo_Form.Controls.Add(lo_TV)
        MenuTree.S901CreateMenue(lo_TV)
        lo_TV.ExpandAll()
        Application.Run(lo_Form)
    End Sub
End Module
