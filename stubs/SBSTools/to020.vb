' Replaces the maker's SBSTools library (not to be had): the public session constants.

''' <summary>
''' Constanten öffentlich: angemeldeter Benutzer und Firma
''' </summary>
Public Class to020
    Public Shared G_User As New CLA_User
    Public Shared G_Comp As New CLA_Comp
End Class

Public Class CLA_User
    Public BenRecht As Integer
    Public BenGruppe As String
    Public UserId As String
End Class

Public Class CLA_Comp
    Public Nr As String
End Class
