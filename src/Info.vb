Public Class ClaudiaInfo
    Public Property ClaudiaImage As String
End Class
Public Class FlowerInfo
    Public Property Flower As String
    ''' <summary>
    ''' Width and height are stored as strings, so numeric use needs parsing.
    ''' </summary>
    Public Property f_Width As String
    Public Property f_Height As String
End Class
