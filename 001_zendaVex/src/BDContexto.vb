''' <summary>
''' Declares the BDContexto class with no members in this part.
''' </summary>
Public Class BDContexto
End Class
