''' <summary>
''' S901CreateMenue on a real TreeView over a small menu: three MENU folders at the root, PROGRAM
''' entries and a sub-folder below them.
''' </summary>
Public Class MenuTreeTests
    ''' <summary>
    ''' Menu rows hang off root master '00000' and are inserted out of lfnr order (A2 comes before
    ''' A1), so the tree order has to come from S901_lfnr. M_ADMIN and P_LIEF need BenRecht 500,
    ''' while TestDb sets 100. Only group G1 has rights rows.
    ''' </summary>
    Private Const Menu As String = "
INSERT INTO S901_TreeMenue (S901_Master, S901_lfnr, S901_Slave, S901_TextId, S901_Rufname, S901_Icon, S901_Typ, S901_BenRecht, S901_AktionPar01) VALUES
 ('00000', 1, 'A', 'M_STAMM', 'ST', 'folder', 'MENU', 0, NULL),
 ('00000', 2, 'B', 'M_BELEG', NULL, 'folder', 'MENU', 0, NULL),
 ('00000', 3, 'C', 'M_ADMIN', NULL, 'folder', 'MENU', 500, NULL),
 ('A', 2, 'A2', 'M_SUB', NULL, 'folder', 'MENU', 0, NULL),
 ('A', 1, 'A1', 'P_KUNDE', 'KD', 'kunde', 'PROGRAM', 0, 'frmKunde'),
 ('A', 3, 'A3', 'P_LIEF', NULL, 'prog', 'PROGRAM', 500, NULL),
 ('A2', 1, 'A21', 'P_ARTIKEL', NULL, 'prog', 'PROGRAM', 0, NULL),
 ('B', 1, 'B1', 'M_LEER', NULL, 'folder', 'MENU', 0, NULL),
 ('B', 2, 'B2', 'P_RECHNUNG', NULL, 'prog', 'PROGRAM', 0, NULL),
 ('C', 1, 'C1', 'P_USER', NULL, 'prog', 'PROGRAM', 0, NULL);
INSERT INTO S903_Text VALUES ('DE', 'MENUE', 'M_STAMM', 'Stammdaten'), ('DE', 'MENUE', 'M_BELEG', 'Belege'),
 ('DE', 'MENUE', 'M_SUB', 'Artikelstamm'), ('DE', 'MENUE', 'P_KUNDE', 'Kunden'), ('DE', 'MENUE', 'P_ARTIKEL', 'Artikel'),
 ('DE', 'MENUE', 'P_RECHNUNG', 'Rechnungen'), ('EN', 'MENUE', 'M_STAMM', 'Master data');
INSERT INTO S902_BenGrp VALUES ('G1', 'P_KUNDE', 1), ('G1', 'P_ARTIKEL', -1);
"

    ''' <summary>
    ''' Builds a fresh TreeView on the connection that TestDb.Open placed in SysVar.DBCon.
    ''' </summary>
    Private Shared Function CreateMenue() As TreeView
        Dim lo_TV As New TreeView
        MenuTree.S901CreateMenue(lo_TV)
        Return lo_TV
    End Function

    ''' <summary>
    ''' The tree as text: one entry a node, its children in braces.
    ''' </summary>
    Private Shared Function Dump(ByVal ANodes As TreeNodeCollection, ByVal AEntry As Func(Of TreeNode, String)) As String
        ' Recurses into each node's children. A root with two leaves dumps as "A{B,C}", and leaves
        ' get no braces.
        Return String.Join(",", ANodes.Cast(Of TreeNode).Select( _
            Function(ATN) AEntry(ATN) & If(ATN.Nodes.Count = 0, "", "{" & Dump(ATN.Nodes, AEntry) & "}")))
    End Function

    <Fact>
    Public Sub CreateMenue_FillsTreeInOrderWithTexts()
        Using lo_Con = TestDb.Open(Menu)
            Dim lo_TV As TreeView = CreateMenue()
            ' The first child of the first root is the Kunden entry. Its Tag carries the row it
            ' was built from.
            Dim lo_Obj As MenuTree.TreeObject = lo_TV.Nodes(0).Nodes(0).Tag

            ' M_ADMIN and P_LIEF need BenRecht 500; M_LEER is an empty MENU.
            Assert.Equal("TN_M_STAMM=Stammdaten{TN_P_KUNDE=Kunden,TN_M_SUB=Artikelstamm{TN_P_ARTIKEL=Artikel}}," & _
                         "TN_M_BELEG=Belege{TN_P_RECHNUNG=Rechnungen}", Dump(lo_TV.Nodes, Function(ATN) ATN.Name & "=" & ATN.Text))
            ' The image key is taken from S901_Icon.
            Assert.Equal("kunde", lo_TV.Nodes(0).Nodes(0).ImageKey)
            ' The TreeObject mirrors row ('A', 1, 'A1', 'P_KUNDE', 'PROGRAM', 'frmKunde'). That
            ' row has lfnr 1, and it sorts ahead of M_SUB (lfnr 2) even though it was inserted
            ' later.
            Assert.Equal({"A", 1, "A1", "P_KUNDE", "PROGRAM", "frmKunde"}, _
                         {lo_Obj.Master, lo_Obj.SequenceNumber, lo_Obj.Slave, lo_Obj.STextId, lo_Obj.SNodeType, lo_Obj.SActionPar1})
        End Using
    End Sub

    <Fact>
    Public Sub CreateMenue_GroupRightsHideProgramsAndEmptyFoldersGo()
        ' Adds a right of 0 for P_USER, so the admin folder has one visible entry for group G1.
        Using lo_Con = TestDb.Open(Menu & "INSERT INTO S902_BenGrp VALUES ('G1', 'P_USER', 0);")
            ' BenRecht 500 clears the level needed by M_ADMIN, so only group G1's rights decide
            ' what is hidden.
            G_User.BenRecht = 500
            G_User.BenGruppe = "G1"
            Dim lo_TV As TreeView = CreateMenue()

            ' P_ARTIKEL (-1), P_LIEF and P_RECHNUNG (no row) are hidden, so M_SUB and M_BELEG are empty.
            Assert.Equal("TN_M_STAMM{TN_P_KUNDE},TN_M_ADMIN{TN_P_USER}", Dump(lo_TV.Nodes, Function(ATN) ATN.Name))
            ' SBenRecht holds the group's right for P_KUNDE (1), not the row's S901_BenRecht (0).
            Assert.Equal(1, CType(lo_TV.Nodes(0).Nodes(0).Tag, MenuTree.TreeObject).SBenRecht)
        End Using
    End Sub

    ''' <summary>
    ''' Only value "1" with Par01 950 and BenRecht 950 appends the bracketed text id. Matching Par01
    ''' 800 with BenRecht 800 does not. The call name in parentheses comes from S901_Rufname in
    ''' every case because G_CallName is True.
    ''' </summary>
    <Theory>
    <InlineData("1", "950", 950, "Stammdaten (ST)[M_STAMM]|Kunden (KD)[P_KUNDE]")>
    <InlineData("1", "950", 999, "Stammdaten (ST)|Kunden (KD)")>
    <InlineData("1", "800", 800, "Stammdaten (ST)|Kunden (KD)")>
    <InlineData("0", "950", 950, "Stammdaten (ST)|Kunden (KD)")>
    Public Sub CreateMenue_CallNameAndProgIdInCaption(ByVal AValue As String, ByVal APar01 As String, ByVal ABenRecht As Integer, ByVal AExpected As String)
        ' The row's columns are name, value and Par01 of the ShowProgId parameter.
        Using lo_Con = TestDb.Open(Menu & "INSERT INTO T900_GlobalPar VALUES ('ShowProgId', '" & AValue & "', '" & APar01 & "');")
            G_User.BenRecht = ABenRecht
            SysVar.G_CallName = True
            Dim lo_TV As TreeView = CreateMenue()

            Assert.Equal(AExpected, lo_TV.Nodes(0).Text & "|" & lo_TV.Nodes(0).Nodes(0).Text)
        End Using
    End Sub
End Class
