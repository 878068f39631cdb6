' Replaces the maker's SBSTools library (not to be had): date conversion.

''' <summary>
''' Umwandlung Datum Zeit
''' </summary>
Public Class to006
    ''' <summary>
    ''' Datum als Text: Jahr, Monat, Tag mit ASepDate verbunden, mit ABTime dazu ein Leerzeichen und
    ''' Stunde, Minute, Sekunde mit ASepTime verbunden. AFormat 3 ist das einzige gerufene Format.
    ''' </summary>
    Public Shared Function GetDate(ByVal AFormat As Integer, ByVal ADate As Date, ByVal ASepDate As String, _
                                   ByVal ASepTime As String, ByVal ABTime As Boolean) As String
        Dim ls_Ret As String = ADate.ToString("yyyy") & ASepDate & ADate.ToString("MM") & ASepDate & ADate.ToString("dd")
        If ABTime Then
            ls_Ret = ls_Ret & " " & ADate.ToString("HH") & ASepTime & ADate.ToString("mm") & ASepTime & ADate.ToString("ss")
        End If
        Return ls_Ret
    End Function
End Class
