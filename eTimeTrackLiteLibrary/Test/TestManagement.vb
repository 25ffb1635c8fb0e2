Namespace Test
''' <summary>
''' Declares a class in the Test namespace that has no members.
''' </summary>
Public Class TestManagement

End Class
End Namespace
