' Builds a WinForms TreeView menu from the S901 menu table, and stores or deletes person and
' session images in the database. S901CreateMenue loads the root rows for key "00000" and keeps
' those within the current user's BenRecht. AddNode then fetches each node's children recursively,
' using the node's Slave value as the next key and checking PROGRAM rows against the user group's
' S902 table. S901_ReduceNode afterwards removes non-PROGRAM nodes left without descendants. Each
' node carries a TreeObject in its Tag, and the image routines all encode a JPEG, ensure a key row
' by INSERT, then reselect it and write the bytes through ks000.UpdateData.
Imports System.Data
Imports System.Xml
Imports Microsoft.VisualBasic
Imports SBSTools
Imports SBSTools.ks001
Imports SBSTools.to005      'Umwandlung Zeichenketten, Datum Zeit
Imports SBSTools.to006      'Umwandlung Zeichenketten, Datum Zeit
Imports SBSTools.to020      'Constanten öffentlich
Imports System.IO

Public Class MenuTree
    Public Shared GSS_Main As StatusStrip
    Public Shared HP_Main As New HelpProvider
    Public Shared WinState As FormWindowState = FormWindowState.Maximized

    ''' <summary>
    ''' Raised by C910Delete and DP01Delete when a DELETE fails, with the method name as Sender,
    ''' "IztErrLog" as log type and a text holding the time, the key and the SQL. Because the event
    ''' is Shared, one handler receives it for all callers.
    ''' </summary>
    Public Shared Event OnLog(Sender As Object, ALogType As String, ALogText As String)

    ''' <summary>
    ''' Visual Basic Treelist - Daten in das Treeview initialisieren und aus der DB selektieren
    ''' </summary>
    ''' <param name="ATV"></param>
    ''' <remarks></remarks>
    Public Shared Sub S901CreateMenue(ByRef ATV As TreeView)
        Dim lb_ShowProgId As Boolean = False
        Dim lTN As TreeNode
        Dim lTN_CALL As TreeNode

        '--- Objekte  -------------------------------- 
        Dim lto_Get As Object = Nothing
        Dim lds_Ret As DataSet
        Dim ldt_Ret As DataTable
        Dim ldr_Row As DataRow
        Dim ls_Master As String = ""
        Dim ls_SAktionPar1 As String = ""
        Dim lo_Cols As New Collection
        Dim li_lfNr As Integer
        Dim lto_Obj As MenuTree.TreeObject
        Dim li_BenRecht As Integer
        Dim ldt_S902 As DataTable
        '----------------------------------------------
        Dim lb_Ok As Boolean = False
        Dim lo_CPar As SBSTools.CLA_GlobalPar = Nothing
        Dim lo_CParBen As Object
        Dim li_Ben As Integer = 999

        ' The ShowProgId parameter decides whether every node text gets its TextId appended in
        ' brackets. Value is read as a boolean, and Par01 replaces the default rights level 999
        ' when it is numeric.
        lo_CPar = ks001.T900Get("ShowProgId")
        lo_CParBen = ks001.T900GetValue("ShowProgId")
        If Not lo_CPar Is Nothing Then
            lb_ShowProgId = to005.StrToBool(lo_CPar.Value)
            If IsNumeric(lo_CPar.Par01) Then
                li_Ben = CInt(lo_CPar.Par01)
            End If
            ' Ids stay visible only for a user whose BenRecht equals li_Ben, and only when li_Ben
            ' is at least 900. For example, an empty Par01 keeps 999, so a user with 999 sees ids
            ' and a user with 500 does not, while Par01 = 850 hides them for everyone.
            If lb_ShowProgId And (Not (G_User.BenRecht = li_Ben) Or li_Ben < 900) Then
                lb_ShowProgId = False
            End If
        End If
        ' The group's S902 table is handed down to AddNode, where it filters PROGRAM entries; root
        ' rows here are not checked against it.
        ldt_S902 = ks001.S902_GetTable(G_User.BenGruppe)
        ' The single key value passed to the S901P query selects the rows that become root nodes.
        lo_Cols.Add("00000")
        lds_Ret = ks000.GetData( _
                       "S901_TreeMenue" _
                     , "S901P" _
                     , "S901" _
                     , lo_Cols _
                     , Nothing _
                     , lto_Get)
        ' A missing DataSet or table adds no roots. ATV is not cleared first, so nodes already
        ' present are kept and are also passed to AddNode below.
        If Not lds_Ret Is Nothing Then
            ldt_Ret = lds_Ret.Tables("S901_TreeMenue")
            If Not ldt_Ret Is Nothing Then
                For li_i = 0 To ldt_Ret.Rows.Count - 1
                    ldr_Row = ldt_Ret.Rows(li_i)
                    '-------------------------------------------------------------------------------------------------------
                    '--- Node Eigenschaften setzen --------------------------------
                    li_BenRecht = ldr_Row("S901_BenRecht")
                    ' Rows above the user's rights level are skipped and an equal level is
                    ' allowed, e.g. a row with 500 is shown to a user with 500.
                    If li_BenRecht <= G_User.BenRecht Then
                        lTN = New TreeNode
                        lto_Obj = New TreeObject
                        lto_Obj.Master = ldr_Row("S901_Master")
                        lto_Obj.SequenceNumber = ldr_Row("S901_lfnr")
                        lto_Obj.Slave = ldr_Row("S901_Slave")
                        If ldr_Row("S901_HilfeNr") IsNot DBNull.Value Then
                            lto_Obj.HilfeNr = ldr_Row("S901_HilfeNr")
                        Else
                            lto_Obj.HilfeNr = ""
                        End If
                        ' Node names are "TN_" plus the TextId, so two rows with the same TextId
                        ' produce nodes with equal names.
                        lTN.Name = "TN_" + ldr_Row("S901_TextId")
                        lto_Obj.STextId = ldr_Row("S901_TextId")
                        ' Display text comes from the MENUE text group in the session language
                        ' SysVar.Gs_LANG.
                        lTN.Text = ks001.GetText(SysVar.Gs_LANG, "MENUE", lto_Obj.STextId)
                        ' With G_CallName set, a non-empty Rufname is appended in parentheses,
                        ' e.g. text "Customers" with Rufname "K1" gives "Customers (K1)".
                        If SysVar.G_CallName Then
                            If ldr_Row("S901_Rufname") IsNot DBNull.Value Then
                                If ldr_Row("S901_Rufname").length > 0 Then
                                    lTN.Text = lTN.Text + " (" + ldr_Row("S901_Rufname") + ")"
                                End If
                            End If
                        End If
                        If lb_ShowProgId Then
                            lTN.Text = lTN.Text & "[" & lto_Obj.STextId & "]"
                        End If
                        ' The icon column is used as both normal and selected image key, so the
                        ' picture does not change when the node is selected.
                        lTN.ImageKey = ldr_Row("S901_Icon")
                        lTN.SelectedImageKey = ldr_Row("S901_Icon")
                        lto_Obj.SNodeType = ldr_Row("S901_Typ")
                        lto_Obj.SBenRecht = li_BenRecht
                        lto_Obj.SActionPar1 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar01")
                        lto_Obj.SActionPar2 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar02")
                        lto_Obj.SActionPar3 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar03")
                        lto_Obj.SActionPar4 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar04")
                        lto_Obj.SActionPar5 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar05")
                        lto_Obj.SActionPar6 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar06")
                        ' Root nodes clear parameters 7 to 9 and copy the icon into SIcon. AddNode
                        ' sets neither, so on child nodes these fields remain Nothing.
                        lto_Obj.SActionPar7 = ""
                        lto_Obj.SActionPar8 = ""
                        lto_Obj.SActionPar9 = ""
                        lto_Obj.SIcon = ks001.GetFieldRow(ldr_Row, "S901_Icon")

                        lTN.Tag = lto_Obj
                        ' Rows with a rights level above 999 are drawn on a light gray background.
                        If li_BenRecht > 999 Then
                            lTN.BackColor = Color.LightGray
                        End If
                        ATV.Nodes.Add(lTN)
                    End If
                    '-------------------------------------------------------------------------------------------------------
                Next
            End If
        End If

        ' Children are built only after all roots exist. AddNode then recurses to any depth along
        ' the Slave keys.
        For li_i = 0 To ATV.Nodes.Count - 1
            lTN = ATV.Nodes(li_i)
            AddNode(lTN, lb_ShowProgId, ldt_S902)
        Next

        Dim ltn_save As TreeNode
        ' Pruning runs bottom-up: descendants are reduced first, so a folder whose subfolders were
        ' all empty ends up with no descendants and is removed as well.
        If ATV.Nodes.Count > 0 Then
            lTN = ATV.Nodes(0)
            While Not lTN Is Nothing
                lto_Obj = lTN.Tag
                If lTN.GetNodeCount(True) > 0 Then
                    S901_ReduceNode(lTN)
                End If
                ' The next sibling is taken before Remove, because a removed node is detached and
                ' its NextNode no longer leads to the remaining siblings.
                ltn_save = lTN
                lTN = lTN.NextNode
                ' Only PROGRAM nodes survive without children. This comparison is case-sensitive,
                ' while AddNode upper-cases the type before its S902 check.
                If lto_Obj.SNodeType <> "PROGRAM" Then
                    If ltn_save.GetNodeCount(True) = 0 Then
                        ltn_save.Remove()
                    End If
                End If
            End While
        End If

    End Sub

    ''' <summary>
    ''' Loads the children of ATN by querying S901 with ATN's Slave value as key, adds the rows the
    ''' user may see, then recurses into each child. adt_S902 is passed unchanged through the whole
    ''' recursion.
    ''' </summary>
    Private Shared Sub AddNode(ByVal ATN As TreeNode, ByVal AbShowProgId As Boolean, ByRef adt_S902 As DataTable)
        Dim lTN_SLV As New TreeNode
        Dim lto_Obj As TreeObject
        Dim lto_Get As Object = Nothing
        Dim lds_Ret As DataSet
        Dim ldt_Ret As DataTable
        Dim ldr_Row As DataRow

        Dim lo_Cols As New Collection
        ' The Tag must hold a TreeObject, because its Slave is the key of the child query.
        lto_Obj = ATN.Tag
        lo_Cols.Add(lto_Obj.Slave)
        Dim li_i, li_BenRecht, li_Check As Integer
        lds_Ret = ks000.GetData( _
                           "S901_TreeMenue" _
                           , "S901P" _
                           , "S901" _
                           , lo_Cols _
                           , Nothing _
                           , lto_Get)
        ldt_Ret = lds_Ret.Tables("S901_TreeMenue")
        For li_i = 0 To ldt_Ret.Rows.Count - 1
            ldr_Row = ldt_Ret.Rows(li_i)
            '-------------------------------------------------------------------------------------------------------
            '--- Node Eigenschaften setzen --------------------------------
            li_BenRecht = ldr_Row("S901_BenRecht")
            If li_BenRecht <= G_User.BenRecht Then
                ' Non-PROGRAM rows use their own rights level as check value, and PROGRAM rows
                ' take the S902 result. Any negative value drops the row, e.g. a folder row with
                ' BenRecht -1 is skipped.
                li_Check = ldr_Row("S901_BenRecht")
                ' Because the type is upper-cased, "program" and "PROGRAM" are both checked. And
                ' evaluates both sides, so the type column is read even when no S902 table exists.
                If Not adt_S902 Is Nothing _
                    And ldr_Row("S901_Typ").toupper = "PROGRAM" Then
                    li_Check = S902_CheckBenGrp(ldr_Row("S901_TextId"), adt_S902)
                End If
                If li_Check >= 0 Then
                    lTN_SLV = New TreeNode
                    lto_Obj = New TreeObject
                    lto_Obj.Master = ldr_Row("S901_Master")
                    lto_Obj.SequenceNumber = ldr_Row("S901_lfnr")
                    lto_Obj.Slave = ldr_Row("S901_Slave")
                    lTN_SLV.Name = "TN_" + ldr_Row("S901_TextId")
                    lto_Obj.STextId = ldr_Row("S901_TextId")
                    If ldr_Row("S901_HilfeNr") IsNot DBNull.Value Then
                        lto_Obj.HilfeNr = ldr_Row("S901_HilfeNr")
                    Else
                        lto_Obj.HilfeNr = ""
                    End If


                    lTN_SLV.Text = ks001.GetText(SysVar.Gs_LANG, "MENUE", lto_Obj.STextId)
                    If SysVar.G_CallName Then
                        If ldr_Row("S901_Rufname") IsNot DBNull.Value Then
                            If ldr_Row("S901_Rufname").length > 0 Then
                                lTN_SLV.Text = lTN_SLV.Text + " (" + ldr_Row("S901_Rufname") + ")"
                            End If
                        End If
                    End If
                    If AbShowProgId Then
                        lTN_SLV.Text = lTN_SLV.Text & "[" & lto_Obj.STextId & "]"
                    End If
                    lTN_SLV.ImageKey = ldr_Row("S901_Icon")
                    lTN_SLV.SelectedImageKey = ldr_Row("S901_Icon")
                    lto_Obj.SNodeType = ldr_Row("S901_Typ")
                    ' Unlike on root nodes, SBenRecht holds the check value here, which for
                    ' PROGRAM rows is the S902 result rather than the row's level.
                    lto_Obj.SBenRecht = li_Check
                    lto_Obj.SActionPar1 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar01")
                    lto_Obj.SActionPar2 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar02")
                    lto_Obj.SActionPar3 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar03")
                    lto_Obj.SActionPar4 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar04")
                    lto_Obj.SActionPar5 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar05")
                    lto_Obj.SActionPar6 = ks001.GetFieldRow(ldr_Row, "S901_AktionPar06")

                    lTN_SLV.Tag = lto_Obj
                    ' The gray mark still follows the row's own level, not the S902 result.
                    If li_BenRecht > 999 Then
                        lTN_SLV.BackColor = Color.LightGray
                    End If
                    ATN.Nodes.Add(lTN_SLV)
                End If
            End If
            '-------------------------------------------------------------------------------------------------------
        Next

        ' Children are expanded depth-first, only after all siblings at this level are added. A
        ' Slave with no matching rows ends the recursion on that branch.
        For li_i = 0 To ATN.Nodes.Count - 1
            lTN_SLV = ATN.Nodes(li_i)
            AddNode(lTN_SLV, AbShowProgId, adt_S902)
        Next

    End Sub

    ''' <summary>
    ''' Überprüft alle Knotenpunkte ob Daten vorhanden sind, wenn nein dann lösche den Slave Node
    ''' </summary>
    ''' <param name="ATN"></param>
    ''' <remarks></remarks>
    Private Shared Sub S901_ReduceNode(ByRef ATN As TreeNode)
        Dim lTN_SLV As New TreeNode
        Dim lTN_OBJ As New TreeNode
        Dim lo_Cols As New Collection

        ' Same bottom-up walk as in S901CreateMenue, one level down: each child is reduced first,
        ' the next sibling is saved before removal, and non-PROGRAM children left without
        ' descendants are removed.
        lTN_SLV = ATN.FirstNode
        While Not lTN_SLV Is Nothing
            Dim lto_Obj As TreeObject = lTN_SLV.Tag
            If lTN_SLV.GetNodeCount(True) > 0 Then
                S901_ReduceNode(lTN_SLV)
            End If
            lTN_OBJ = lTN_SLV
            lTN_SLV = lTN_SLV.NextNode
            If lto_Obj.SNodeType <> "PROGRAM" Then
                If lTN_OBJ.GetNodeCount(True) = 0 Then
                    lTN_OBJ.Remove()
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' Textwert für SQL maskieren (Hochkomma verdoppeln)
    ''' </summary>
    Private Shared Function SqlStr(ByVal AValue As String) As String
        ' Example: "O'Neil" becomes "O''Neil", so the value stays inside a single quoted SQL
        ' literal.
        Return Replace(AValue, "'", "''")
    End Function

#Region "Kunde Foto (alt mit Firma)"

    ''' <summary>
    ''' Personenbild in der Datenbank speichern
    ''' </summary>
    ''' <param name="APersNr"></param>
    ''' <param name="AFileName"></param>
    ''' <param name="AImage"></param>
    ''' <remarks></remarks>
    Public Shared Sub C910WriteFile(ByVal APersNr As Long, ByVal AFileName As String, AImage As Bitmap)

        Dim ls_SQL As String
        Dim lCMD As IDbCommand                          'ADO.NET Database Kommando
        Dim llto_WhereVal As Object                     'String Array
        Dim llds_Data As DataSet                        'Dataset
        Dim lldt_Table As DataTable                     'Tabelle
        Dim lldr_Row As DataRow                         'Zeile
        Dim ls_Aenderung As String
        Dim lb_Insert As Boolean = True
        Dim lb_Neu As Boolean = True

        '--- Bild ins Memorystream übertragen -------------------------------------------------
        Dim lo_Stream As IO.MemoryStream = New MemoryStream
        Dim lb_Error As Boolean = False
        ' A Bitmap that cannot be encoded as JPEG ends the method silently, before any database
        ' access.
        Try
            AImage.Save(lo_Stream, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            lb_Error = True
        End Try
        If lb_Error Then Exit Sub
        '---------------------------------------------------------------------------------------------

        ls_SQL = "Select * from C910_PersBild"
        ' Looks up the row for the current company G_Comp.Nr and the person number. Finding a row
        ' switches the INSERT below off.
        ls_SQL = ls_SQL + " where "
        ls_SQL = ls_SQL + " C910_FirmaNr = '" + SqlStr(G_Comp.Nr) + "' and "
        ls_SQL = ls_SQL + " C910_nr = " + APersNr.ToString
        llds_Data = ks000.GetDataSql("C910_PersBild", ls_SQL, llto_WhereVal)
        If Not llds_Data Is Nothing Then
            lldt_Table = llds_Data.Tables("C910_PersBild")
            If Not lldt_Table Is Nothing Then
                If lldt_Table.Rows.Count > 0 Then
                    lb_Insert = False
                End If
            End If
        End If
        ' One timestamp string fills both C910_Anlage and C910_Aenderung of a new row. For an
        ' existing row, this method changes neither of them nor C910_User.
        ls_Aenderung = to006.GetDate(3, Now(), SysVar.G_SepDate, SysVar.G_SepTime, True)
        ' The INSERT creates only the key row with file name, timestamps and user. The image bytes
        ' are not part of this SQL; they are written afterwards through the DataSet.
        If lb_Insert Then
            ls_SQL = "INSERT INTO C910_PersBild( "
            ls_SQL = ls_SQL + " C910_FirmaNr,"
            ls_SQL = ls_SQL + " C910_Nr,"
            ls_SQL = ls_SQL + " C910_File,"
            ls_SQL = ls_SQL + " C910_Anlage,"
            ls_SQL = ls_SQL + " C910_Aenderung,"
            ls_SQL = ls_SQL + " C910_User"
            ls_SQL = ls_SQL + " ) VALUES ("
            ls_SQL = ls_SQL + "'" + SqlStr(G_Comp.Nr) + "',"    'Mandant
            ls_SQL = ls_SQL + APersNr.ToString + ","    'HerrenNr
            ls_SQL = ls_SQL + "'" + SqlStr(AFileName) + "',"    'Original Filenamen des Bildes
            ls_SQL = ls_SQL + "'" + SqlStr(ls_Aenderung) + "', "
            ls_SQL = ls_SQL + "'" + SqlStr(ls_Aenderung) + "', "
            ls_SQL = ls_SQL + "'" + SqlStr(G_User.UserId) + "'"
            ls_SQL = ls_SQL + ");"
            Try
                lCMD = SysVar.DBCon.CreateCommand
                lCMD.CommandText = ls_SQL
                lCMD.ExecuteNonQuery()
            Catch ex As Exception
                ' A failed INSERT shows a message box and the method carries on. The reselect then
                ' finds no row, and no image is written.
                MsgBox("Fehler bei Bild speichern " & vbCr & ex.Message)
                lb_Error = True
            End Try
            lCMD.Dispose()
        End If

        ' The row is read again so that either the new or the existing row can be edited in the
        ' DataTable and saved by ks000.UpdateData with the same llto_WhereVal.
        ls_SQL = "Select * from C910_PersBild"
        ls_SQL = ls_SQL + " where "
        ls_SQL = ls_SQL + " C910_FirmaNr = '" + SqlStr(G_Comp.Nr) + "' and "
        ls_SQL = ls_SQL + " C910_nr = " + APersNr.ToString
        llds_Data = ks000.GetDataSql("C910_PersBild", ls_SQL, llto_WhereVal)
        If Not llds_Data Is Nothing Then
            lldt_Table = llds_Data.Tables("C910_PersBild")
            If Not lldt_Table Is Nothing Then
                If lldt_Table.Rows.Count > 0 Then
                    lldr_Row = lldt_Table.Rows(0)

                    lldr_Row("C910_File") = AFileName
                    '--- Bytes aus dem Buffer holen -------------------------------------
                    Dim lb_Bytes() As Byte 'Byte Array erzeugen

                    ' ReDim takes the upper bound, so Length - 1 gives exactly Length bytes, e.g.
                    ' 2048 bytes use indices 0 to 2047.
                    ReDim lb_Bytes(lo_Stream.Length - 1) 'Größe des Arrays festlegen
                    ' Save leaves the position at the end of the stream, so without rewinding,
                    ' Read would copy nothing.
                    lo_Stream.Position = 0 'Position im Buffer auf Anfang setzen
                    lo_Stream.Read(lb_Bytes, 0, lo_Stream.Length) 'Bytes aus dem Buffer holen
                    lldr_Row("C910_Bild") = lb_Bytes
                End If
                ' UpdateData runs whenever the table exists, also when no row was found and
                ' nothing was edited.
                ks000.UpdateData(lldt_Table, llto_WhereVal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the picture rows of the current company for the given person number. A failure is
    ''' not shown to the user but raised as OnLog together with the SQL text.
    ''' </summary>
    Public Shared Sub C910Delete(ByVal APersNr As Long)

        Dim lb_Ok As Boolean = True
        Dim ls_SQL As String
        Dim lo_Cmd As IDbCommand                          'ADO.NET Database Kommando

        ls_SQL = "Delete from C910_PersBild where "
        ls_SQL = ls_SQL + " C910_FirmaNr = '" + SqlStr(G_Comp.Nr) + "' and "
        ls_SQL = ls_SQL + " C910_Nr = " + APersNr.ToString
        Try
            lo_Cmd = SysVar.DBCon.CreateCommand
            lo_Cmd.CommandText = ls_SQL
            lo_Cmd.ExecuteNonQuery()
        Catch ex As Exception
            RaiseEvent OnLog("ks001.C910Delete", "IztErrLog", _
                             Now.ToString + "  --  Fehler bei Löschen von Bilddaten " + _
                                " Nr>" + APersNr.ToString + "  " + ls_SQL)
            lb_Ok = False
        End Try
        lo_Cmd.Dispose()
    End Sub

#End Region

#Region "Kunde Foto (NEU ohne Firma)"

    ''' <summary>
    ''' Bild zur Sitzung in der Datenbank speichern
    ''' </summary>
    ''' <param name="AFirmaNr"></param>
    ''' <param name="ASessionID"></param>
    ''' <param name="AImage"></param>
    ''' <remarks></remarks>
    Public Shared Sub DP01Insert(ByVal AFirmaNr As String, ByVal ASessionID As String, AImage As Bitmap)

        Dim ls_SQL As String
        Dim lCMD As IDbCommand                          'ADO.NET Database Kommando
        ' Follows the same flow as C910WriteFile, keyed by company and session id instead of
        ' person number, with the bytes going to DP01_Img01.
        Dim lTab_Name As String = "DP01_Img"            'Datenbankfeld
        Dim llto_WhereVal As Object                     'String Array
        Dim llds_Data As DataSet                        'Dataset
        Dim lldt_Table As DataTable                     'Tabelle
        Dim lldr_Row As DataRow                         'Zeile
        Dim lb_Insert As Boolean = True
        Dim lb_Neu As Boolean = True

        '--- Bild ins Memorystream übertragen -------------------------------------------------
        Dim lo_Stream As IO.MemoryStream = New MemoryStream
        Dim lb_Error As Boolean = False
        Try
            AImage.Save(lo_Stream, System.Drawing.Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            lb_Error = True
        End Try
        If lb_Error Then Exit Sub
        '---------------------------------------------------------------------------------------------

        ls_SQL = "Select * from " + lTab_Name
        ls_SQL = ls_SQL + " where "
        ' The company comes from G_Comp.Nr, and the session id is compared as quoted text.
        ls_SQL = ls_SQL + " DP01_FirmaNr = '" & SqlStr(G_Comp.Nr) & "'"
        ls_SQL = ls_SQL + " and DP01_SID = '" & SqlStr(ASessionID) & "'"
        llds_Data = ks000.GetDataSql(lTab_Name, ls_SQL, llto_WhereVal)
        If Not llds_Data Is Nothing Then
            lldt_Table = llds_Data.Tables(lTab_Name)
            If Not lldt_Table Is Nothing Then
                If lldt_Table.Rows.Count > 0 Then
                    lb_Insert = False
                End If
            End If
        End If
        If lb_Insert Then
            ' The new row holds only the two key columns; no file name, timestamps or user are
            ' stored for session images.
            ls_SQL = "INSERT INTO " + lTab_Name + "( "
            ls_SQL = ls_SQL + " DP01_FirmaNr,"
            ls_SQL = ls_SQL + " DP01_SID"
            ls_SQL = ls_SQL + " ) VALUES ("
            ls_SQL = ls_SQL + "'" + SqlStr(G_Comp.Nr) + "',"    'Mandant
            ls_SQL = ls_SQL + "'" + SqlStr(ASessionID) + "'"
            ls_SQL = ls_SQL + ");"
            Try
                lCMD = SysVar.DBCon.CreateCommand
                lCMD.CommandText = ls_SQL
                lCMD.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox("Fehler bei Bild speichern " & vbCr & ex.Message)
                lb_Error = True
            End Try
            lCMD.Dispose()
        End If

        ls_SQL = "Select * from " + lTab_Name
        ls_SQL = ls_SQL + " where "
        ls_SQL = ls_SQL + " DP01_FirmaNr = '" & SqlStr(G_Comp.Nr) & "'"
        ls_SQL = ls_SQL + " and DP01_SID = '" & SqlStr(ASessionID) & "'"
        llds_Data = ks000.GetDataSql(lTab_Name, ls_SQL, llto_WhereVal)
        If Not llds_Data Is Nothing Then
            lldt_Table = llds_Data.Tables(lTab_Name)
            If Not lldt_Table Is Nothing Then
                If lldt_Table.Rows.Count > 0 Then
                    lldr_Row = lldt_Table.Rows(0)

                    '--- Bytes aus dem Buffer holen -------------------------------------
                    Dim lb_Bytes() As Byte 'Byte Array erzeugen

                    ReDim lb_Bytes(lo_Stream.Length - 1) 'Größe des Arrays festlegen
                    lo_Stream.Position = 0 'Position im Buffer auf Anfang setzen
                    lo_Stream.Read(lb_Bytes, 0, lo_Stream.Length) 'Bytes aus dem Buffer holen
                    ' The JPEG bytes replace any earlier image of this session, since an existing
                    ' row is reused rather than a second one inserted.
                    lldr_Row("DP01_Img01") = lb_Bytes
                End If
                ks000.UpdateData(lldt_Table, llto_WhereVal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the image row of the session for the current company. Errors go to OnLog, as in
    ''' C910Delete.
    ''' </summary>
    Public Shared Sub DP01Delete(ByVal AFirmaNr As String, ByVal ASessionID As String)

        Dim lb_Ok As Boolean = True
        Dim ls_SQL As String
        Dim lo_Cmd As IDbCommand                          'ADO.NET Database Kommando
        Const lTab_Name As String = "DP01_Img"            'Datenbankfeld

        ls_SQL = "Delete from " + lTab_Name + " where "
        ls_SQL = ls_SQL + " DP01_FirmaNr = '" + SqlStr(G_Comp.Nr) + "'"
        ls_SQL = ls_SQL + " and DP01_SID = '" + SqlStr(ASessionID) + "'"
        Try
            lo_Cmd = SysVar.DBCon.CreateCommand
            lo_Cmd.CommandText = ls_SQL
            lo_Cmd.ExecuteNonQuery()
        Catch ex As Exception
            RaiseEvent OnLog("ks001.DP01Delete", "IztErrLog", _
                             Now.ToString + "  --  Fehler bei Löschen von Bilddaten " + lTab_Name + _
                                ">" + ASessionID + "  " + ls_SQL)
            lb_Ok = False
        End Try
        lo_Cmd.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Carries the S901 row data of one menu node in TreeNode.Tag. The tree building and the
    ''' pruning read Slave and SNodeType from it.
    ''' </summary>
    Public Class TreeObject
        Public Master As String
        Public SequenceNumber As Integer
        ''' <summary>
        ''' Key that AddNode uses to query this node's children.
        ''' </summary>
        Public Slave As String
        Public STextId As String
        ''' <summary>
        ''' Compared with "PROGRAM" to decide whether a node without children is kept.
        ''' </summary>
        Public SNodeType As String
        ''' <summary>
        ''' Rights level: the row's S901_BenRecht for roots, and the check value, which is the S902
        ''' result for PROGRAM rows, for children.
        ''' </summary>
        Public SBenRecht As Integer
        Public ApplRecht As Integer
        Public SActionPar1 As String
        Public SActionPar2 As String
        Public SActionPar3 As String
        Public SActionPar4 As String
        Public SActionPar5 As String
        Public SActionPar6 As String
        Public SActionPar7 As String
        Public SActionPar8 As String
        Public SActionPar9 As String
        Public SIcon As String
        ''' <summary>
        ''' Empty string when S901_HilfeNr is DBNull.
        ''' </summary>
        Public HilfeNr As String
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Plain holder that pairs a tree node with status, type, job and document numbers and
    ''' arbitrary data. All fields start empty or Nothing.
    ''' </summary>
    Public Class TreeFA
        Public Status As String = ""
        Public Data As Object = Nothing
        Public Type As String = ""
        Public JobNumber As String = ""
        Public BelegNr As String = ""
        Public Node As TreeNode = Nothing
    End Class

    ''' <summary>
    ''' Named group of tree nodes indexed by a string key, which Save writes out as XML.
    ''' </summary>
    Public Class MenueGroup
        Private FTitle As String
        Private FMenueItem As Dictionary(Of String, TreeNode)
        Public Sub New(ByVal AMenueName As String)
            FTitle = AMenueName
            FMenueItem = New Dictionary(Of String, TreeNode)
        End Sub
        Public Property Title() As String
            Get
                Return FTitle
            End Get
            Set(ByVal AValue As String)
                FTitle = AValue
            End Set
        End Property

        Public Property MenueItem() As Dictionary(Of String, TreeNode)
            Get
                Return FMenueItem
            End Get
            Set(ByVal Value As Dictionary(Of String, TreeNode))
                FMenueItem = Value
            End Set
        End Property
        ''' <summary>
        ''' Hängt die Gruppe mit ihrem Titel an rootNode an, darunter je Eintrag den Schlüssel sowie
        ''' Name und Text des TreeNode.
        ''' </summary>
        Public Sub Save(rootNode As XmlNode)
            ' rootNode must belong to a document. For an XmlDocument itself, OwnerDocument is
            ' Nothing, so the document element or another node inside it has to be passed.
            Dim lo_Group As XmlElement = rootNode.OwnerDocument.CreateElement("MenueGroup")
            Dim lo_Item As XmlElement

            lo_Group.SetAttribute("Title", FTitle)
            ' Writes one MenueItem element per entry with Key and the node's Name and Text, in the
            ' dictionary's enumeration order. The node's Tag is not written.
            For Each lo_Entry As KeyValuePair(Of String, TreeNode) In FMenueItem
                lo_Item = rootNode.OwnerDocument.CreateElement("MenueItem")
                lo_Item.SetAttribute("Key", lo_Entry.Key)
                lo_Item.SetAttribute("Name", lo_Entry.Value.Name)
                lo_Item.SetAttribute("Text", lo_Entry.Value.Text)
                lo_Group.AppendChild(lo_Item)
            Next
            ' The finished group is appended as the last child of rootNode.
            rootNode.AppendChild(lo_Group)
        End Sub

    End Class
    ''' <summary>
    ''' Holds a name, a description and nine text parameters for a menu entry; only Param1 to Param5
    ''' are exposed as properties.
    ''' </summary>
    Public Class MenueItem
        Private FName As String
        Private FDescription As String
        Private FParam1 As String
        Private FParam2 As String
        Private FParam3 As String
        Private FParam4 As String
        Private FParam5 As String
        Private FParam6 As String
        Private FParam7 As String
        Private FParam8 As String
        Private FParam9 As String

        Public Sub New(ByVal AName As String, ByVal ADescription As String, ByVal AP1 As String, ByVal AP2 As String, _
                        ByVal AP3 As String, ByVal AP4 As String, ByVal AP5 As String, ByVal AP6 As String, _
                        ByVal AP7 As String, ByVal AP8 As String, ByVal AP9 As String)
            ' The short constructor forwards to the full one with False as its last argument.
            Me.New(AName, ADescription, AP1, AP2, AP3, AP4, AP5, AP6, AP7, AP8, AP9, False)
        End Sub

        Public Sub New(ByVal AName As String, ByVal ADescription As String, ByVal AP1 As String, ByVal AP2 As String, _
                        ByVal AP3 As String, ByVal AP4 As String, ByVal AP5 As String, ByVal AP6 As String, _
                        ByVal AP7 As String, ByVal AP8 As String, ByVal AP9 As String, ByVal ATueWas As Boolean)
            FName = AName
            FDescription = ADescription
            FParam1 = AP1
            FParam2 = AP2
            FParam3 = AP3
            FParam4 = AP4
            FParam5 = AP5
            FParam6 = AP6
            FParam7 = AP7
            FParam8 = AP8
            FParam9 = AP9
        End Sub
        Public Property Name() As String
            Get
                Return FName
            End Get
            Set(ByVal AValue As String)
                FName = AValue
            End Set
        End Property
        Public Property Description() As String
            Get
                Return FDescription
            End Get
            Set(ByVal AValue As String)
                FDescription = AValue
            End Set
        End Property
        Public Property Param1() As String
            Get
                Return FParam1
            End Get
            Set(ByVal AValue As String)
                FParam1 = AValue
            End Set
        End Property
        Public Property Param2() As String
            Get
                Return FParam2
            End Get
            Set(ByVal AValue As String)
                FParam2 = AValue
            End Set
        End Property
        Public Property Param3() As String
            Get
                Return FParam3
            End Get
            Set(ByVal AValue As String)
                FParam3 = AValue
            End Set
        End Property
        Public Property Param4() As String
            Get
                Return FParam4
            End Get
            Set(ByVal AValue As String)
                FParam4 = AValue
            End Set
        End Property
        Public Property Param5() As String
            Get
                Return FParam5
            End Get
            Set(ByVal AValue As String)
                FParam5 = AValue
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Splits a rule text into space-separated words and tests them for keywords. IP_Tree is
    ''' cleared at the start of each run.
    ''' </summary>
    Public Class to900_Parser
        Private FCL_VExt As Collection
        Private Cl_Vars As SBSTools.CollectionVars
        Private IP_Tree As New TreeNode

        Public Function Interprete(ByRef ARule As String, ByRef AReturnType As String) As Object
            Dim llo_Ret As Object = Nothing
            Call MCreateTree(ARule)
            Return llo_Ret

        End Function

        Private Sub MCreateTree(ByVal AMethod As String)
            IP_Tree.Nodes.Clear()
            ' CreateRoot trims AMethod by reference and returns a text; the loop repeats while
            ' that returned text is non-empty.
            Do While AMethod.Length > 0
                AMethod = CreateRoot(AMethod)
            Loop
        End Sub
        Private Function CreateRoot(ByRef AFunction As String) As String
            Dim ls_DoWork As String = ""
            Dim ls_Word As String
            Dim lb_End As Boolean = False
            Dim lb_Method As Boolean = False

            ' Leading spaces are removed so that the next space found ends a real word rather than
            ' an empty prefix.
            AFunction = Microsoft.VisualBasic.LTrim(AFunction)
            Do While lb_End = False
                ' Example: "function Calc x" yields "function", then "Calc" after trimming. Then
                ' no space remains in "x", so an empty word ends the loop with "x" left in
                ' AFunction.
                ls_Word = GetWordDel(AFunction)
                ' Without a further space no word is split off, so the rule is done.
                lb_End = (ls_Word.Length = 0)
                AFunction = Microsoft.VisualBasic.LTrim(AFunction)
                lb_Method = CheckMethod(ls_Word)
                If lb_Method Then
                Else
                End If
            Loop
            Return ls_DoWork
        End Function
        '------------------------------------------------------------------------------------------
        Private Function CheckMethod(ByRef AMethod As String) As Boolean
            ' Lower-casing makes the test case-insensitive. Words other than procedure or function
            ' fall through the Select and return the default False.
            Select Case AMethod.ToLower
                Case "procedure"
                    Return True
                Case "function"
                    Return True
            End Select
        End Function
        '------------------------------------------------------------------------------------------
        Private Function CheckLogic(ByRef ALogic As String) As Boolean
            ' Same pattern for "if"; every other word returns False.
            Select Case ALogic.ToLower
                Case "if"
                    Return True
            End Select
        End Function
        '------------------------------------------------------------------------------------------
        Private Function AddMethod(ByRef AMethod As String, ByRef ASource As String) As String

        End Function
        '------------------------------------------------------------------------------------------
        Private Function GetWordDel(ByRef ASource As String) As String
            Dim lPos As Integer
            Dim ls_Word As String = ""

            ' InStr is 1-based and returns 0 when there is no space. In that case ASource is left
            ' unchanged and an empty word is returned.
            lPos = InStr(ASource, " ")
            If lPos > 0 Then
                ls_Word = Mid(ASource, 1, lPos - 1)
                ' The remainder starts at the space itself, e.g. "if x" leaves " x", which the
                ' caller trims.
                ASource = Mid(ASource, lPos, ASource.Length - lPos + 1)
            End If
            Return ls_Word

        End Function
        '------------------------------------------------------------------------------------------
    End Class

End Class
