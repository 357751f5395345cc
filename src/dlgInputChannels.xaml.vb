Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Dialog for configuring one input channel of the current sequence: its name and two actions, held
''' in comboAction0 and comboAction1. The position of the selected item in each action combo is the
''' action code, so the item order in the constructor must match what the program stores in
''' inChannels(...).Actions.
''' </summary>
Public Class dlgInputChannels
    Inherits Window

    ''' <summary>
    ''' Set through SetProgram; the channel and action handlers index
    ''' mProg(mProg.currSequence).inChannels, so it must be assigned before a channel can be
    ''' selected.
    ''' </summary>
    Private mProg As cProgram
    Private mChannel As cInputChannel
    ''' <summary>
    ''' Becomes True right after InitializeComponent, so selection and text events raised while the
    ''' XAML loads are ignored by the handlers that check it.
    ''' </summary>
    Private mInitialized As Boolean = False
    Private mName As String

    ' Parametros necesarios para la configuracion de los canales digitales
    Private mAtTime As Long
    ''' <summary>
    ''' Three slots (0 to 2); only slots 0 and 1 are written, one per action combo.
    ''' </summary>
    Private mActions(2) As Integer
    ''' <summary>
    ''' Fallback value restored into the picker when its value is cleared; updated on every spin.
    ''' </summary>
    Private LastTimeCaptionFS As String = "00:00:00"
    Private LastTimeCaptionFB As String = "00:00:00"
    Private TiempoMAX As TiempoEnHMS
    ''' <summary>
    ''' Maximum sequence time in tenths of a second, from SetMaxTenth; it caps both time pickers
    ''' when they load.
    ''' </summary>
    Private MaxTimeSecuence As Long

    Sub New()
        InitializeComponent()
        mInitialized = True

        ' Position 5, "Iniciar secuencia desde...", is the one that shows a time picker and is
        ' removed from the other combo.
        comboAction0.Items.Add("Nada")
        comboAction0.Items.Add("Iniciar secuencia")
        comboAction0.Items.Add("Pausar secuencia")
        comboAction0.Items.Add("Finalizar secuencia")
        comboAction0.Items.Add("Iniciar siguiente secuencia")
        comboAction0.Items.Add("Iniciar secuencia desde...")

        comboAction1.Items.Add("Nada")
        comboAction1.Items.Add("Iniciar secuencia")
        comboAction1.Items.Add("Pausar secuencia")
        comboAction1.Items.Add("Finalizar secuencia")
        comboAction1.Items.Add("Iniciar siguiente secuencia")
        comboAction1.Items.Add("Iniciar secuencia desde...")

        ' mInitialized is already True, so these assignments run the SelectionChanged handlers;
        ' the action combos start at 0 and write 0 into mActions.
        comboChannel.SelectedIndex = 0
        comboAction0.SelectedIndex = 0
        comboAction1.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Must be called before the pickers load, because their Loaded handlers read MaxTimeSecuence.
    ''' </summary>
    Public Sub SetMaxTenth(ByVal Maximum As Long)
        Me.MaxTimeSecuence = Maximum
    End Sub

    ''' <summary>
    ''' Each byte is a zero-based channel number shown one-based, e.g. {0, 3} shows "1" and "4". The
    ''' combo position, not the byte value, later indexes inChannels.
    ''' </summary>
    Public Sub setChannels(ByVal lista() As Byte)
        For i As Integer = 0 To lista.Length - 1
            comboChannel.Items.Add((lista(i) + 1).ToString)
        Next
    End Sub

    Public Sub SetProgram(ByVal Prog As cProgram)
        mProg = Prog
    End Sub

    Public Property Name As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the tenths value last computed by either time picker's ValueChanged handler.
    ''' </summary>
    Public Property AtTime As Long
        Get
            Return mAtTime
        End Get
        Set(value As Long)

        End Set
    End Property

    ''' <summary>
    ''' Hours, minutes and seconds; any leftover tenths of a second are dropped.
    ''' </summary>
    Public Structure TiempoEnHMS
        Dim Horas As Integer
        Dim minutos As Integer
        Dim segundos As Integer
    End Structure

    ''' <summary>
    ''' The getter returns the mActions array itself. The setter reloads both combos from the
    ''' program's stored actions for the selected channel and does nothing when no channel is
    ''' selected.
    ''' </summary>
    Public Property Action() As Integer()
        Get
            Return mActions
        End Get
        Set(ByVal value() As Integer)
            If comboChannel.SelectedIndex = -1 Then Return
            comboAction0.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(0)
            comboAction1.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(1)
        End Set
    End Property

    Private Sub cmdOk_Click(sender As Object, e As RoutedEventArgs) Handles cmdOk.Click
        If mChannel IsNot Nothing Then mChannel.Name = txtName.Text
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' One-based channel; a value of 0 sets SelectedIndex to -1, meaning no selection.
    ''' </summary>
    Public Property channel() As Integer
        Get
            Return comboChannel.SelectedIndex + 1
        End Get
        Set(ByVal value As Integer)
            comboChannel.SelectedIndex = value - 1
        End Set
    End Property

    ''' <summary>
    ''' Loads the chosen channel's name and both actions from the current sequence. Setting the
    ''' combo indexes runs the action handlers, which update mActions and the picker visibility.
    ''' </summary>
    Private Sub comboChannel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles comboChannel.SelectionChanged
        If Not mInitialized Or comboChannel.SelectedIndex = -1 Then Return

        txtName.Text = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex).Name
        If mChannel IsNot Nothing Then mChannel.Channel = comboChannel.SelectedIndex + 1

        comboAction0.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(0)
        comboAction1.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(1)
    End Sub

    ''' <summary>
    ''' Keeps "Iniciar secuencia desde..." available to only one action at a time. idx is saved
    ''' first because removing or adding an item in comboAction1 can change its selection, and it is
    ''' then restored.
    ''' </summary>
    Private Sub comboAction0_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles comboAction0.SelectionChanged
        If Not mInitialized Then Return

        mActions(0) = comboAction0.SelectedIndex
        Dim idx As Integer = comboAction1.SelectedIndex

        If comboAction0.SelectedIndex = 5 Then
            TimePickerFlancoSubida.Visibility = Visibility.Visible
            comboAction1.Items.RemoveAt(5)
            comboAction1.SelectedIndex = idx
        Else
            TimePickerFlancoSubida.Visibility = Visibility.Hidden
            ' The count is below 6 only after an earlier removal; Add appends the item at position
            ' 5 again, so positions keep matching the action codes.
            If comboAction1.Items.Count < 6 Then
                comboAction1.Items.Add("Iniciar secuencia desde...")
            End If
            comboAction1.SelectedIndex = idx
        End If
    End Sub

    ''' <summary>
    ''' Mirror of comboAction0_SelectionChanged with the two combos swapped.
    ''' </summary>
    Private Sub comboAction1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles comboAction1.SelectionChanged
        If Not mInitialized Then Return

        mActions(1) = comboAction1.SelectedIndex
        Dim idx As Integer = comboAction0.SelectedIndex

        If comboAction1.SelectedIndex = 5 Then
            TimePickerFlancoBajada.Visibility = Visibility.Visible
            comboAction0.Items.RemoveAt(5)
            comboAction0.SelectedIndex = idx
        Else
            TimePickerFlancoBajada.Visibility = Visibility.Hidden
            If comboAction0.Items.Count < 6 Then
                comboAction0.Items.Add("Iniciar secuencia desde...")
            End If
            comboAction0.SelectedIndex = idx
        End If
    End Sub

    ''' <summary>
    ''' Example: 37265 tenths gives Horas 1 (36000), remainder 1265 gives Minutos 2 (1200),
    ''' remainder 65 gives Segundos 6, and the last 5 tenths are dropped.
    ''' </summary>
    Private Function TenthsToTime(ByVal Tenths As Long)
        Dim Minutos, Horas, Segundos As Integer

        Horas = Tenths \ 36000
        Minutos = (Tenths - Horas * 36000) \ 600
        Segundos = (Tenths - Horas * 36000 - Minutos * 600) \ 10

        Return New TiempoEnHMS With {.Horas = Horas, .minutos = Minutos, .segundos = Segundos}
    End Function

    ''' <summary>
    ''' Inverse of TenthsToTime without tenths: 1 h 2 min 6 s gives 36000 + 1200 + 60 = 37260.
    ''' </summary>
    Private Function TimeToTenths(ByVal Time As TiempoEnHMS)
        Dim Tenths As Long = Time.Horas * 36000 + Time.minutos * 600 + Time.segundos * 10

        Return Tenths
    End Function

    ''' <summary>
    ''' Only the time of day of Maximum matters; the date part is fixed. MaxTimeSecuence must stay
    ''' below 864000 tenths (24 hours), or the Date constructor throws.
    ''' </summary>
    Private Sub TimePickerFlancoSubida_Loaded(sender As Object, e As RoutedEventArgs) Handles TimePickerFlancoSubida.Loaded
        Dim TiempoMAXLocal As TiempoEnHMS = TenthsToTime(Me.MaxTimeSecuence)

        TimePickerFlancoSubida.Maximum = New Date(2016, 11, 22, TiempoMAXLocal.Horas, TiempoMAXLocal.minutos, _
                                                  TiempoMAXLocal.segundos)
    End Sub

    Private Sub TimePickerFlancoBajada_Loaded(sender As Object, e As RoutedEventArgs) Handles TimePickerFlancoBajada.Loaded
        Dim TiempoMAXLocal As TiempoEnHMS = TenthsToTime(Me.MaxTimeSecuence)

        TimePickerFlancoBajada.Maximum = New Date(2016, 11, 22, TiempoMAXLocal.Horas, TiempoMAXLocal.minutos, _
                                                  TiempoMAXLocal.segundos)
    End Sub

    ''' <summary>
    ''' Keeps the bound channel's name in step while typing, in addition to the update on OK.
    ''' </summary>
    Private Sub txtName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtName.TextChanged
        If Not mInitialized Then Return

        If mChannel IsNot Nothing Then mChannel.Name = txtName.Text
    End Sub

    ''' <summary>
    ''' Re-applies the stored action once the combo is loaded, in case the channel was selected
    ''' earlier.
    ''' </summary>
    Private Sub comboAction0_Loaded(sender As Object, e As RoutedEventArgs) Handles comboAction0.Loaded
        If comboChannel.SelectedIndex = -1 Then Return
        comboAction0.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(0)
    End Sub

    Private Sub comboAction1_Loaded(sender As Object, e As RoutedEventArgs) Handles comboAction1.Loaded
        If comboChannel.SelectedIndex = -1 Then Return
        comboAction1.SelectedIndex = mProg(mProg.currSequence).inChannels(comboChannel.SelectedIndex). _
                                                                                                    Actions(1)
    End Sub

    ''' <summary>
    ''' A cleared value is replaced by the last spun value, initially midnight. The time is then
    ''' converted to tenths into mAtTime. Any failure in the conversion is swallowed, and mAtTime
    ''' keeps its previous value.
    ''' </summary>
    Private Sub TimePickerFlancoSubida_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerFlancoSubida.ValueChanged
        If Not TimePickerFlancoSubida.Value.HasValue Then
            TimePickerFlancoSubida.Value = LastTimeCaptionFS
        End If

        Try
            Dim TiempoTemp As Date = TimePickerFlancoSubida.Value.Value

            Dim Time As TiempoEnHMS
            Time.Horas = TiempoTemp.Hour
            Time.minutos = TiempoTemp.Minute
            Time.segundos = TiempoTemp.Second

            ' almacenamos el valor en décimas de segundo
            mAtTime = TimeToTenths(Time)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same mAtTime as the other picker, so the picker changed last decides the value
    ''' AtTime returns.
    ''' </summary>
    Private Sub TimePickerFlancoBajada_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerFlancoBajada.ValueChanged
        If Not TimePickerFlancoBajada.Value.HasValue Then
            TimePickerFlancoBajada.Value = LastTimeCaptionFB
        End If

        Try
            Dim TiempoTemp As Date = TimePickerFlancoBajada.Value.Value

            Dim Time As TiempoEnHMS
            Time.Horas = TiempoTemp.Hour
            Time.minutos = TiempoTemp.Minute
            Time.segundos = TiempoTemp.Second

            mAtTime = TimeToTenths(Time)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Captures the current value on each spin so ValueChanged can restore it if the field is
    ''' cleared.
    ''' </summary>
    Private Sub TimePickerFlancoSubida_Spinned(sender As Object, e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerFlancoSubida.Spinned
        LastTimeCaptionFS = TimePickerFlancoSubida.Value.Value
    End Sub

    Private Sub TimePickerFlancoBajada_Spinned(sender As Object, e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerFlancoBajada.Spinned
        LastTimeCaptionFB = TimePickerFlancoBajada.Value.Value
    End Sub

    ''' <summary>
    ''' Stylus release on OK does the same as cmdOk_Click.
    ''' </summary>
    Private Sub cmdOk_StylusButtonUp(sender As Object, e As Input.StylusButtonEventArgs) Handles cmdOk.StylusButtonUp
        If mChannel IsNot Nothing Then mChannel.Name = txtName.Text
        Me.DialogResult = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes with DialogResult False; nothing is pushed to mChannel here, although
    ''' txtName_TextChanged may already have updated its name.
    ''' </summary>
    Private Sub cmdCancel_StylusButtonUp(sender As Object, e As Input.StylusButtonEventArgs) Handles cmdCancel.StylusButtonUp
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
