' Ordered collection of EMFPage objects, adding nothing to List.
Option Compare Text
Public Class EMFPages
    Inherits List(Of EMFPage)

End Class
