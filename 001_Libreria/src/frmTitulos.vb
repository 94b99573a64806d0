''' <summary>
''' Declares a class with no members of its own: no fields, methods or event handlers.
''' </summary>
Public Class frmTitulos

End Class
