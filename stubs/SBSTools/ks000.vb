' Replaces the maker's SBSTools library (not to be had): data access on SysVar.DBCon through the
' connection's own ADO.NET provider.

''' <summary>
''' Datenzugriff auf SysVar.DBCon
''' </summary>
Public Class ks000

    ''' <summary>
    ''' Liest die Zeilen von ATable, deren führende Spalten des Index AIndex den Werten in AKeys
    ''' gleichen, sortiert nach dem Index. AWhereVal erhält das Select mit seinen Werten für UpdateData.
    ''' </summary>
    Public Shared Function GetData(ByVal ATable As String, ByVal AIndex As String, ByVal APrefix As String, _
                                   ByVal AKeys As Collection, ByVal AFields As Object, ByRef AWhereVal As Object) As DataSet
        Dim ldt_Cols As DataTable
        Dim ls_Cols As New List(Of String)
        Dim ls_SQL As String = "select * from " & ATable
        Dim lo_Values As New List(Of Object)

        ldt_Cols = CType(SysVar.DBCon, DbConnection).GetSchema("IndexColumns", New String() {Nothing, Nothing, ATable, AIndex})
        For Each ldr_Row As DataRow In ldt_Cols.Select("", "ORDINAL_POSITION")
            ls_Cols.Add(ldr_Row("COLUMN_NAME"))
        Next
        For li_i = 1 To AKeys.Count
            ls_SQL = ls_SQL & IIf(li_i = 1, " where ", " and ") & ls_Cols(li_i - 1) & " = @p" & li_i
            lo_Values.Add(AKeys(li_i))
        Next
        ls_SQL = ls_SQL & " order by " & String.Join(", ", ls_Cols)
        lo_Values.Insert(0, ls_SQL)
        AWhereVal = lo_Values.ToArray
        Return Fill(ATable, CType(AWhereVal, Object())).DataSet
    End Function

    ''' <summary>
    ''' Liest das Ergebnis von ASql in eine Tabelle namens ATable. AWhereVal erhält das Select für
    ''' UpdateData.
    ''' </summary>
    Public Shared Function GetDataSql(ByVal ATable As String, ByVal ASql As String, ByRef AWhereVal As Object) As DataSet
        AWhereVal = New Object() {ASql}
        Return Fill(ATable, ASql).DataSet
    End Function

    ''' <summary>
    ''' Schreibt die Änderungen von ADataTable über einen Command Builder des Providers zurück.
    ''' </summary>
    Public Shared Sub UpdateData(ByVal ADataTable As DataTable, ByVal AWhereVal As Object)
        Using lo_Adapter As DbDataAdapter = CreateAdapter(AWhereVal)
            Using lo_Builder As DbCommandBuilder = DbProviderFactories.GetFactory(CType(SysVar.DBCon, DbConnection)).CreateCommandBuilder
                lo_Builder.DataAdapter = lo_Adapter
                lo_Adapter.Update(ADataTable)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Führt das Select AWhereVal(0) mit den Werten AWhereVal(1..) als @p1.. aus; die Tabelle heißt ATable.
    ''' </summary>
    Friend Shared Function Fill(ByVal ATable As String, ByVal ParamArray AWhereVal() As Object) As DataTable
        Dim lds_Data As New DataSet
        Using lo_Adapter As DbDataAdapter = CreateAdapter(AWhereVal)
            lo_Adapter.Fill(lds_Data, ATable)
        End Using
        Return lds_Data.Tables(ATable)
    End Function

    Private Shared Function CreateAdapter(ByVal AWhereVal() As Object) As DbDataAdapter
        Dim lo_Adapter As DbDataAdapter = DbProviderFactories.GetFactory(CType(SysVar.DBCon, DbConnection)).CreateDataAdapter
        Dim lo_Cmd As DbCommand = SysVar.DBCon.CreateCommand
        Dim lo_Par As DbParameter

        lo_Cmd.CommandText = AWhereVal(0)
        For li_i = 1 To AWhereVal.Length - 1
            lo_Par = lo_Cmd.CreateParameter
            lo_Par.ParameterName = "@p" & li_i
            lo_Par.Value = AWhereVal(li_i)
            lo_Cmd.Parameters.Add(lo_Par)
        Next
        lo_Adapter.SelectCommand = lo_Cmd
        Return lo_Adapter
    End Function
End Class
