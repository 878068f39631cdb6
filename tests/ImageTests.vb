''' <summary>
''' Person photos (C910) and session images (DP01) stored as JPEG bytes and deleted again.
''' </summary>
Public Class ImageTests
    ''' <summary>
    ''' Draws a white bitmap with a red ellipse set 2 pixels in from each edge. Each test gives
    ''' every write its own size, so the dimensions that Rows reports show which image ended up in
    ''' the row.
    ''' </summary>
    Private Shared Function Drawn(ByVal AWidth As Integer, ByVal AHeight As Integer) As Bitmap
        Dim lo_Bmp As New Bitmap(AWidth, AHeight)
        Using lo_Gr As Graphics = Graphics.FromImage(lo_Bmp)
            lo_Gr.Clear(Color.White)
            lo_Gr.FillEllipse(Brushes.Red, 2, 2, AWidth - 4, AHeight - 4)
        End Using
        Return lo_Bmp
    End Function

    ''' <summary>
    ''' The rows of ASql, fields joined by "|", rows by ";"; a byte array shows as the size of the
    ''' JPEG it decodes to.
    ''' </summary>
    Private Shared Function Rows(ByVal ASql As String) As String
        ' Builds one string per row, so a whole result set can be checked with a single
        ' Assert.Equal.
        Dim ls_Rows As New List(Of String)
        Using lo_Cmd As IDbCommand = SysVar.DBCon.CreateCommand
            lo_Cmd.CommandText = ASql
            Using lo_Rdr As IDataReader = lo_Cmd.ExecuteReader
                While lo_Rdr.Read
                    Dim ls_Fields As New List(Of String)
                    For li_i = 0 To lo_Rdr.FieldCount - 1
                        ' Blob columns are decoded instead of printed. The field becomes whether
                        ' the format is JPEG followed by width x height: Boolean True and 20 and
                        ' "x" and 10 concatenate to "True20x10".
                        If TypeOf lo_Rdr(li_i) Is Byte() Then
                            Using lo_Img As Image = Image.FromStream(New MemoryStream(CType(lo_Rdr(li_i), Byte())))
                                ls_Fields.Add(lo_Img.RawFormat.Equals(Imaging.ImageFormat.Jpeg) & lo_Img.Width & "x" & lo_Img.Height)
                            End Using
                        Else
                            ls_Fields.Add(lo_Rdr(li_i).ToString)
                        End If
                    Next
                    ls_Rows.Add(String.Join("|", ls_Fields))
                End While
            End Using
        End Using
        Return String.Join(";", ls_Rows)
    End Function

    <Fact>
    Public Sub C910WriteFile_InsertsThenUpdatesTheRowOfItsCompany()
        Using lo_Con = TestDb.Open("")
            MenuTree.C910WriteFile(7, "a.jpg", Drawn(20, 10))
            ' The company "01" and the user "tester" come from the session values that TestDb.Open
            ' sets, not from the call's arguments.
            Assert.Equal("01|7|a.jpg|tester|True20x10", Rows("select C910_FirmaNr, C910_Nr, C910_File, C910_User, C910_Bild from C910_PersBild"))
            MenuTree.C910WriteFile(7, "b.jpg", Drawn(30, 15))
            ' A second write for the same person and company replaces the file name and the image
            ' in place. The single-row result proves that no second row was added.
            Assert.Equal("7|b.jpg|True30x15", Rows("select C910_Nr, C910_File, C910_Bild from C910_PersBild"))
            ' Changing the session company makes the next write for person 7 a new row. The
            ' ordered query shows that company 01's row keeps b.jpg.
            G_Comp.Nr = "02"
            MenuTree.C910WriteFile(7, "c.jpg", Drawn(40, 20))
            Assert.Equal("01|b.jpg|True30x15;02|c.jpg|True40x20", Rows("select C910_FirmaNr, C910_File, C910_Bild from C910_PersBild order by C910_FirmaNr"))
        End Using
    End Sub

    <Fact>
    Public Sub C910Delete_RemovesOnlyThatPerson()
        Using lo_Con = TestDb.Open("")
            MenuTree.C910WriteFile(7, "a.jpg", Drawn(20, 10))
            MenuTree.C910WriteFile(8, "b.jpg", Drawn(20, 10))
            MenuTree.C910Delete(7)
            ' Person 8's row survives the delete of person 7.
            Assert.Equal("8", Rows("select C910_Nr from C910_PersBild"))
        End Using
    End Sub

    <Fact>
    Public Sub DP01Insert_InsertsThenUpdatesTheRow()
        Using lo_Con = TestDb.Open("")
            MenuTree.DP01Insert("01", "S1", Drawn(20, 10))
            ' The same company and session id are written twice. The one row left carries the
            ' second image's 30x15 size.
            MenuTree.DP01Insert("01", "S1", Drawn(30, 15))
            Assert.Equal("01|S1|True30x15", Rows("select * from DP01_Img"))
        End Using
    End Sub

    <Fact>
    Public Sub DP01Delete_RemovesOnlyThatSession()
        Using lo_Con = TestDb.Open("")
            MenuTree.DP01Insert("01", "S1", Drawn(20, 10))
            MenuTree.DP01Insert("01", "S2", Drawn(20, 10))
            MenuTree.DP01Delete("01", "S1")
            ' Only S2 remains, so the delete matched on the session id and not on the company
            ' alone.
            Assert.Equal("S2", Rows("select DP01_SID from DP01_Img"))
        End Using
    End Sub

    <Fact>
    Public Sub Delete_OnClosedConnection_RaisesOnLog()
        Dim ls_Log As New List(Of String)
        ' Joins sender, log type and text with spaces, so the asserts below can match a fixed
        ' prefix.
        Dim lo_Handler As MenuTree.OnLogEventHandler = Sub(ASender, ALogType, ALogText) ls_Log.Add(ASender & " " & ALogType & " " & ALogText)

        Using lo_Con = TestDb.Open("")
            ' With the connection closed, both deletes fail. The Try has no Catch, so the test
            ' passes only if the failures are reported through OnLog instead of being thrown.
            lo_Con.Close()
            AddHandler MenuTree.OnLog, lo_Handler
            Try
                MenuTree.C910Delete(7)
                MenuTree.DP01Delete("01", "S1")
            Finally
                RemoveHandler MenuTree.OnLog, lo_Handler
            End Try
        End Using
        ' Exactly one entry per delete, in call order. Each entry names the method and carries the
        ' failed delete statement.
        Assert.Equal(2, ls_Log.Count)
        Assert.StartsWith("ks001.C910Delete IztErrLog ", ls_Log(0))
        Assert.Contains("Delete from C910_PersBild where", ls_Log(0))
        Assert.StartsWith("ks001.DP01Delete IztErrLog ", ls_Log(1))
        Assert.Contains("Delete from DP01_Img where", ls_Log(1))
    End Sub
End Class
