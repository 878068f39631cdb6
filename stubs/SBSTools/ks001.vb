' Replaces the maker's SBSTools library (not to be had): global parameters, group rights and texts
' from the database on SysVar.DBCon.

''' <summary>
''' Globale Parameter, Benutzergruppen, Texte
''' </summary>
Public Class ks001

    ''' <summary>
    ''' Die Zeile AName der globalen Parameter T900_GlobalPar; Nothing, wenn es keine gibt.
    ''' </summary>
    Public Shared Function T900Get(ByVal AName As String) As CLA_GlobalPar
        Dim ldt_Data As DataTable = ks000.Fill("T900_GlobalPar", "select * from T900_GlobalPar where T900_Name = @p1", AName)
        Dim lo_Par As CLA_GlobalPar = Nothing

        If ldt_Data.Rows.Count > 0 Then
            lo_Par = New CLA_GlobalPar
            lo_Par.Value = GetFieldRow(ldt_Data.Rows(0), "T900_Value")
            lo_Par.Par01 = GetFieldRow(ldt_Data.Rows(0), "T900_Par01")
        End If
        Return lo_Par
    End Function

    ''' <summary>
    ''' Der Wert des globalen Parameters AName; Nothing, wenn es ihn nicht gibt.
    ''' </summary>
    Public Shared Function T900GetValue(ByVal AName As String) As String
        Dim lo_Par As CLA_GlobalPar = T900Get(AName)

        If lo_Par Is Nothing Then Return Nothing
        Return lo_Par.Value
    End Function

    ''' <summary>
    ''' Die Rechte der Benutzergruppe ABenGruppe aus S902_BenGrp; Nothing, wenn die Gruppe keine hat.
    ''' </summary>
    Public Shared Function S902_GetTable(ByVal ABenGruppe As String) As DataTable
        Dim ldt_Data As DataTable = ks000.Fill("S902_BenGrp", "select * from S902_BenGrp where S902_BenGruppe = @p1", ABenGruppe)

        If ldt_Data.Rows.Count = 0 Then Return Nothing
        Return ldt_Data
    End Function

    ''' <summary>
    ''' S902_Recht des Programms ATextId in den Gruppenrechten ADataTable; -1, wenn die Gruppe es nicht führt.
    ''' </summary>
    Public Shared Function S902_CheckBenGrp(ByVal ATextId As String, ByVal ADataTable As DataTable) As Integer
        For Each ldr_Row As DataRow In ADataTable.Rows
            If GetFieldRow(ldr_Row, "S902_TextId") = ATextId Then
                Return CInt(ldr_Row("S902_Recht"))
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Der Text ATextId im Abschnitt ASection in der Sprache ALang; die Text Id selbst, wenn keiner da ist.
    ''' </summary>
    Public Shared Function GetText(ByVal ALang As String, ByVal ASection As String, ByVal ATextId As String) As String
        Dim ldt_Data As DataTable = ks000.Fill("S903_Text", _
            "select S903_Text from S903_Text where S903_Lang = @p1 and S903_Section = @p2 and S903_TextId = @p3", _
            ALang, ASection, ATextId)

        If ldt_Data.Rows.Count = 0 Then Return ATextId
        Return GetFieldRow(ldt_Data.Rows(0), "S903_Text")
    End Function

    ''' <summary>
    ''' Das Feld AField der Zeile ARow als Text, "" bei DBNull.
    ''' </summary>
    Public Shared Function GetFieldRow(ByVal ARow As DataRow, ByVal AField As String) As String
        If ARow(AField) Is DBNull.Value Then Return ""
        Return ARow(AField).ToString
    End Function
End Class
