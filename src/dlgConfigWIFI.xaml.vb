' Shows a dialog that lists nearby Wi-Fi networks found by running netsh when it is built, then
' sends the chosen network name and key over a TcpComunications link. The caller must pass that
' link through SetConnection before the send button is pressed, because cmdSend_Click reads it.
' After the dialog closes, the caller reads returnValue to learn the outcome.
Imports System
Imports System.Resources
Imports CSCore
Imports CSCore.Codecs.WAV
Imports CSCore.SoundOut
Imports System.Windows
Imports System.Windows.Threading
Imports System.Data
Imports System.IO.Ports
Imports MELMELIX.TcpComunications


''' <summary>
''' Lógica de interacción para dlgConfigWIFI.xaml
''' </summary>
Partial Public Class dlgConfigWIFI
    Dim mComunication As TcpComunications
    ''' <summary>
    ''' Set to 1 when the device accepted the configuration and 2 when sending failed; both cases
    ''' close the dialog with DialogResult True.
    ''' </summary>
    Public returnValue As Integer
    Public Sub New()

        ' Llamada necesaria para el diseñador
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        SearchNetworks()
    End Sub
    Public Sub SetConnection(ByVal Comunication As TcpComunications)
        mComunication = Comunication
    End Sub
    Public Property PASSWORD() As String
        Get
            Return TextPASSWORD.Text
        End Get
        Set(ByVal value As String)
            TextPASSWORD.Text = value
        End Set
    End Property
    Public Property Channel() As Integer
        Get
            Return CInt(lstChannels.SelectedValue)
        End Get
        Set(ByVal value As Integer)
            lstChannels.SelectedValue = value
        End Set
    End Property
    Private Sub cmdSend_Click(sender As Object, e As RoutedEventArgs) Handles cmdSend.Click
        ' The key needs at least 8 characters and a network must be selected.
        If TextPASSWORD.Text.Length > 7 And lstChannels.SelectedIndex <> -1 Then
            If mComunication.ConnectionState = True Then
                If mComunication.SendWIFIconfiguration(lstChannels.SelectedItem.ToString(), TextPASSWORD.Text) Then
                    returnValue = 1
                Else
                    returnValue = 2
                End If
                Me.DialogResult = True
                Me.Close()
            Else
                ' The key and network were checked above, so this branch means the link is down.
                MessageBox.Show(lang.rm.GetString("msgBoxText9_1") & vbNewLine & lang.rm.GetString("msgBoxText9_2"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Else
            MessageBox.Show(lang.rm.GetString("msgBoxText10"), lang.rm.GetString("msgBoxTitle1"), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
    End Sub
    Private Sub SearchNetworks()
        Dim processone As New Process
        processone.StartInfo.CreateNoWindow = True
        processone.StartInfo.FileName = "netsh"
        processone.StartInfo.Arguments = "wlan show networks"
        processone.StartInfo.RedirectStandardOutput = True
        If Environment.OSVersion.Version.Major >= 6 Then
            '' Windows Vista or higher
            processone.StartInfo.Verb = "runas"
        Else
            '' No need to prompt for Admin
        End If
        processone.StartInfo.UseShellExecute = False
        processone.Start()
        ' Reading all of the output before WaitForExit keeps the child process from blocking on a
        ' full output pipe.
        Dim TXTFROMBAT As String = processone.StandardOutput.ReadToEnd
        Console.WriteLine(TXTFROMBAT)
        processone.WaitForExit()
        processone.Dispose()
        ' Each pass takes one SSID and then cuts the text after it, so the loop ends when little
        ' text is left or no SSID remains.
        While TXTFROMBAT.Length > 20
            Dim i As Integer = TXTFROMBAT.IndexOf("SSID")
            If i <> -1 Then
                Dim k As Integer = TXTFROMBAT.IndexOf(":", i)
                If k = -1 Then Exit While
                i = k
                ' j is the distance from the colon to the line end; for "SSID 1 : Home", j counts
                ' ": Home" (6), so Substring(i + 2, 4) gives "Home".
                Dim j As Integer = TXTFROMBAT.Substring(i, TXTFROMBAT.Length - i).IndexOf(vbNewLine)
                Console.WriteLine("RED WIFI DISPONIBLE: " & TXTFROMBAT.Substring(i + 2, j - 2))
                lstChannels.Items.Add(TXTFROMBAT.Substring(i + 2, j - 2))
                lstChannels.SelectedIndex = 0
                TXTFROMBAT = TXTFROMBAT.Substring(j + i, TXTFROMBAT.Length - (j + i))
            Else
                TXTFROMBAT = ""
            End If
        End While
    End Sub
End Class
