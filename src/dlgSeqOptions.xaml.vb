' Dialog for adding or modifying a sequence output state: the user picks a relative or absolute
' mode, cyclic on or off, and a power or play/input trigger, and the selection handlers show only
' the time controls that fit those choices. The caller switches it to modify mode with
' setModeUpdate before showing it, then reads DialogResult and Delete to tell a confirmed add or
' update from a delete request.
Imports System.Windows
Imports System.Windows.Controls

Public Class dlgSeqOptions

    Private mDelete As Boolean
    Dim mSt As Boolean

    Public Sub New()
        InitializeComponent()
        ' Item order matters: the handlers test SelectedIndex 0 for RELATIVO and ACTIVADO.
        lstModeOption.Items.Add("RELATIVO")
        lstModeOption.Items.Add("ABSOLUTO")
        lstCiclicOption.Items.Add("ACTIVADO")
        lstCiclicOption.Items.Add("DESACTIVADO")
        lstModoAlim.Items.Add("ALIMENTACION")
        lstModoAlim.Items.Add("PLAY/ENTRADA")
        mSt = False
    End Sub


    ''' <summary>
    ''' Confirms without touching mDelete, so Delete stays False after setModeUpdate and the caller
    ''' treats the result as an add or update.
    ''' </summary>
    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdDelete.Click
        Me.mDelete = True
        Me.DialogResult = True
        Me.Close()
    End Sub


    Public Property Delete() As Boolean
        Get
            Return mDelete
        End Get
        Set(ByVal value As Boolean)
            mDelete = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the add dialog into an edit dialog by exposing the delete button and clearing any
    ''' earlier delete choice.
    ''' </summary>
    Public Sub setModeUpdate()
        Me.cmdDelete.Visibility = System.Windows.Visibility.Visible
        Me.cmdAdd.Content = "Modificar estado"
        Me.Title = "Modificar estado de salida"
        mDelete = False
    End Sub

    Private Sub lstModeOption_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstModeOption.SelectionChanged
        ' Index 0 is RELATIVO; any other index, including -1 when nothing is selected, takes the
        ' absolute layout with start and end times.
        If lstModeOption.SelectedIndex = 0 Then
            Me.LblCiclico.Visibility = System.Windows.Visibility.Visible
            Me.LblHoraFin.Visibility = System.Windows.Visibility.Hidden
            Me.LblHoraInicio.Visibility = System.Windows.Visibility.Hidden
            Me.TimePickerHoraFin.Visibility = System.Windows.Visibility.Hidden
            Me.TimePickerHoraInicio.Visibility = System.Windows.Visibility.Hidden
            Me.lstCiclicOption.Visibility = System.Windows.Visibility.Visible
            Me.lstModoAlim.Visibility = System.Windows.Visibility.Visible
            Me.LblModoAlim.Visibility = System.Windows.Visibility.Visible
            ' Delay controls appear only if cyclic is ACTIVADO; otherwise they keep their current
            ' visibility.
            If lstCiclicOption.SelectedIndex = 0 Then
                Me.LblDelay.Visibility = System.Windows.Visibility.Visible
                Me.TimePickerDelay.Visibility = System.Windows.Visibility.Visible
            End If
        Else
            Me.LblDelay.Visibility = System.Windows.Visibility.Hidden
            Me.LblCiclico.Visibility = System.Windows.Visibility.Hidden
            Me.LblHoraFin.Visibility = System.Windows.Visibility.Visible
            Me.LblHoraInicio.Visibility = System.Windows.Visibility.Visible
            Me.TimePickerHoraFin.Visibility = System.Windows.Visibility.Visible
            Me.TimePickerHoraInicio.Visibility = System.Windows.Visibility.Visible
            Me.TimePickerDelay.Visibility = System.Windows.Visibility.Hidden
            Me.lstCiclicOption.Visibility = System.Windows.Visibility.Hidden
            Me.lstModoAlim.Visibility = System.Windows.Visibility.Hidden
            Me.LblModoAlim.Visibility = System.Windows.Visibility.Hidden
            Me.LblDelay.Visibility = System.Windows.Visibility.Hidden
            Me.TimePickerDelay.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub lstCiclicOption_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstCiclicOption.SelectionChanged
        ' Index 0 is ACTIVADO, the only case that shows a delay.
        If lstCiclicOption.SelectedIndex = 0 Then
            Me.LblDelay.Visibility = System.Windows.Visibility.Visible
            Me.TimePickerDelay.Visibility = System.Windows.Visibility.Visible
        Else
            Me.LblDelay.Visibility = System.Windows.Visibility.Hidden
            Me.TimePickerDelay.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub
End Class
