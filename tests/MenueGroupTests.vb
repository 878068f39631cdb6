''' <summary>
''' Saving a MenueGroup appends one MenueGroup element, titled with the group's caption, under the
''' given element. It holds one MenueItem per entry, in the order the entries were added, carrying
''' the entry key and the node's Name and Text.
''' </summary>
Public Class MenueGroupTests
    <Fact>
    Public Sub Save_AppendsGroupWithItsEntries()
        Dim lo_Doc As New XmlDocument
        Dim lo_Group As New MenuTree.MenueGroup("Stammdaten")

        lo_Doc.LoadXml("<Menue/>")
        lo_Group.MenueItem.Add("K1", New TreeNode("Kunden") With {.Name = "TN_P_KUNDE"})
        lo_Group.MenueItem.Add("A1", New TreeNode("Artikel") With {.Name = "TN_P_ARTIKEL"})
        lo_Group.Save(lo_Doc.DocumentElement)
        Assert.Equal("<Menue><MenueGroup Title=""Stammdaten"">" & _
                     "<MenueItem Key=""K1"" Name=""TN_P_KUNDE"" Text=""Kunden"" />" & _
                     "<MenueItem Key=""A1"" Name=""TN_P_ARTIKEL"" Text=""Artikel"" /></MenueGroup></Menue>", lo_Doc.OuterXml)
    End Sub
End Class
