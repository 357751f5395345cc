Friend Class MyComputer
    Inherits Microsoft.VisualBasic.Devices.Computer

    ''' <summary>
    ''' All behaviour comes from the base Devices.Computer class.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
