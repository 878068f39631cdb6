' Replaces the maker's SBSTools library (not to be had): the session values the calling program sets.

''' <summary>
''' Systemvariablen der Sitzung, vom aufrufenden Programm gesetzt
''' </summary>
Public Class SysVar
    ''' <summary>
    ''' Die offene Datenbankverbindung, auf der alle Zugriffe laufen
    ''' </summary>
    Public Shared DBCon As IDbConnection
    Public Shared Gs_LANG As String
    Public Shared G_CallName As Boolean
    Public Shared G_SepDate As String
    Public Shared G_SepTime As String
End Class

''' <summary>
''' Eine Zeile der globalen Parameter T900_GlobalPar
''' </summary>
Public Class CLA_GlobalPar
    Public Value As String
    Public Par01 As String
End Class

Public Class CollectionVars
End Class
