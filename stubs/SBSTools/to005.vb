' Replaces the maker's SBSTools library (not to be had): string conversion.

''' <summary>
''' Umwandlung Zeichenketten
''' </summary>
Public Class to005
    ''' <summary>
    ''' True für "1", "true", "j", "ja", "y" und "yes" in beliebiger Schreibweise, sonst False
    ''' </summary>
    Public Shared Function StrToBool(ByVal AValue As String) As Boolean
        Select Case LCase(AValue)
            Case "1", "true", "j", "ja", "y", "yes"
                Return True
        End Select
        Return False
    End Function
End Class
