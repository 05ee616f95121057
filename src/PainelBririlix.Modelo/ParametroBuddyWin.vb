''' <summary>
''' Two Boolean settings, Opt and Remoto, both False until set.
''' </summary>
Public Class ParametroBuddyWin
    Public Property Opt As Boolean
    Public Property Remoto As Boolean = False
End Class
