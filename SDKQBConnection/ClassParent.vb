''' <summary>
''' Base class of the handler classes that inherit it (Estimates).
''' </summary>
Public Class ClassParent

End Class
