''' <summary>
''' Holds one string property, the file name of a Claudia image.
''' </summary>
Public Class ClaudiaInfo

    Public Property ClaudiaImage As String

End Class
