''' <summary>
''' Declares an empty window class with no members or behavior.
''' </summary>
Public Class SingleLineWindow
End Class
