' Lets the user edit a cyclic delay kept in tenths of a second and choose an interface language
' saved in the application settings. The delay is shown in a time picker as hours, minutes and
' seconds on a fixed date. Setting CyclicDelayTenths writes to the picker, and the picker's
' ValueChanged handler converts back into the backing field that the getter returns. The
' loadFinish flag stops the language handler from saving while Window_Loaded sets the starting
' selection.
Imports System.Windows
Imports System.Data.SQLite
Imports Xceed.Wpf

Public Class dlgPrefs
    Structure TiempoEnHMS
        Dim Horas As Integer
        Dim minutos As Integer
        Dim segundos As Integer
    End Structure
    Private LastTimeCaption As String = "00:00:00"
    Private loadFinish As Boolean = False

    Public Sub New()
        InitializeComponent()
        comboLanguage.Items.Add("Español")
        comboLanguage.Items.Add("English")
        comboLanguage.Items.Add("Italiano")
    End Sub

    Private Sub cmdAdd_Click() Handles cmdAdd.Click
        DialogResult = True
        Close()
    End Sub
    ''' <summary>
    ''' Written only by the picker's ValueChanged handler, so it always matches what the picker
    ''' shows.
    ''' </summary>
    Private mCyclicDelayTenths As Int64
    Property CyclicDelayTenths() As Int64
        Get
            Return mCyclicDelayTenths
        End Get
        Set(ByVal value As Int64)
            ' The backing field is not set here; it is filled when the picker raises ValueChanged.
            Dim DelayTime As TiempoEnHMS = TenthsToTime(value)
            TimePickerDelayCiclic.Value = New Date(2016, 11, 22, DelayTime.Horas, DelayTime.minutos, DelayTime.segundos)
        End Set
    End Property
    Property Hour() As String
        Get
            Return TimePickerDelayCiclic.Value.Value.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Get
        Set(ByVal value As String)
            ' Only the first eight characters are parsed, so the value must be at least that long,
            ' such as "01:16:07".
            TimePickerDelayCiclic.Value = CType(value.Substring(0, 8), Date)
        End Set
    End Property
    Private Sub TimePickerDelayCiclic_Spinned(sender As Object, e As Xceed.Wpf.Toolkit.SpinEventArgs) Handles TimePickerDelayCiclic.Spinned
        ' Keeps the last spun value so ValueChanged can put it back if the picker is cleared.
        LastTimeCaption = TimePickerDelayCiclic.Value.Value
    End Sub

    Private Sub TimePickerDelayCiclic_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TimePickerDelayCiclic.ValueChanged
        If Not TimePickerDelayCiclic.Value.HasValue Then
            ' Putting the value back raises ValueChanged again, and that call does the conversion.
            TimePickerDelayCiclic.Value = CType(LastTimeCaption, Date)
        End If
        Dim Time As TiempoEnHMS
        ' If conversion fails, the error is ignored and mCyclicDelayTenths keeps its previous
        ' value.
        Try
            Dim Tim As Date = TimePickerDelayCiclic.Value.Value
            Time.Horas = Tim.Hour
            Time.minutos = Tim.Minute
            Time.segundos = Tim.Second
            mCyclicDelayTenths = CType(TimeToTenths(Time), Int64)
        Catch
        End Try
    End Sub
    Private Function TenthsToTime(Tenths As Int64) As Object
        Dim TimeIn As TiempoEnHMS
        ' Integer division drops leftovers. For 45670 tenths: 1 hour, then 9670\600 = 16 minutes,
        ' then 70\10 = 7 seconds, and the last tenth is lost.
        TimeIn.Horas = CInt(Tenths \ 36000)
        TimeIn.minutos = CInt((Tenths - TimeIn.Horas * 36000) \ 600)
        TimeIn.segundos = CInt((Tenths - TimeIn.Horas * 36000 - TimeIn.minutos * 600) \ 10)
        Return TimeIn
    End Function

    Private Function TimeToTenths(Time As TiempoEnHMS) As Object
        ' For 1:16:07 the result is 36000 + 9600 + 70 = 45670.
        Dim rtorno As Int64 = Time.Horas * 36000 + Time.minutos * 600 + Time.segundos * 10
        Return rtorno
    End Function
    Private Sub comboLanguage_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles comboLanguage.SelectionChanged
        If loadFinish Then
            Select Case comboLanguage.SelectedIndex
                Case 0
                    My.Settings.language = "ES"
                Case 1
                    My.Settings.language = "EN"
                Case 2
                    My.Settings.language = "IT"
                Case 3
                    My.Settings.language = "DE"
            End Select
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        If My.Settings.language = "ES" Then
            comboLanguage.SelectedIndex = 0
        ElseIf My.Settings.language = "EN" Then
            comboLanguage.SelectedIndex = 1
        ElseIf My.Settings.language = "IT" Then
            comboLanguage.SelectedIndex = 2
        ElseIf My.Settings.language = "DE" Then
            ' If the stored code matches none of these, the selection is left unchanged.
            comboLanguage.SelectedIndex = 3
        End If
        ' Set last, so the selections made above do not write the setting back.
        loadFinish = True
    End Sub
End Class
