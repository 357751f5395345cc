''' <summary>
''' Subclasses the Visual Basic ApplicationServices User class unchanged, with an empty
''' parameterless constructor.
''' </summary>
Friend Class MyUser
    Inherits Microsoft.VisualBasic.ApplicationServices.User

    Public Sub New()
    End Sub
End Class
