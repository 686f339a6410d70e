' Declares an empty TestManagement class in the Test namespace.
Imports eTimeTrackLiteLibrary.Data.Master

Namespace Test
    Public Class TestManagement
    End Class
End Namespace
