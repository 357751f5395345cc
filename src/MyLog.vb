''' <summary>
''' Subclasses the Visual Basic Log class unchanged, with an empty parameterless constructor.
''' </summary>
Friend Class MyLog
    Inherits Microsoft.VisualBasic.Logging.Log

    Public Sub New()
    End Sub
End Class
