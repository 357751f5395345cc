' Confirmation dialog listing a program's flagged channels and recording whether the user chose to
' delete. setProg must run before SetIncoherencias, which reads channel names from that program;
' Delete and DialogResult then report the choice.
Imports System.Windows
Imports System.Windows.Controls

Public Class dlgAlvimexInfo

    Private mDelete As Boolean
    Dim mSt As Boolean
    Dim prog As cProgram

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        mSt = False
    End Sub

    Public Property Delete() As Boolean
        Get
            Return mDelete
        End Get
        Set(ByVal value As Boolean)
            mDelete = value
        End Set
    End Property

    Public Sub setProg(p As cProgram)
        prog = p
    End Sub

    ''' <summary>
    ''' Rows 0, 1 and 2 hold PWM, RGB and RGBW entries; Length / 3 is the column count, so three
    ''' rows are assumed. An entry of 1000 or more names channel index plus 1000, e.g. 1004 lists
    ''' channel 4; others are skipped. Lines are appended to the existing text.
    ''' </summary>
    Public Sub SetIncoherencias(Incoherencia(,) As Integer)
        Dim i As Integer

        For i = 0 To Incoherencia.Length / 3 - 1
            If Incoherencia(0, i) >= 1000 Then
                textBox.Text += "Canal PWM:" & vbTab & prog(0).pwmChannels(Incoherencia(0, i) - 1000).Name & vbCrLf
            End If
        Next

        For i = 0 To Incoherencia.Length / 3 - 1
            If Incoherencia(1, i) >= 1000 Then
                textBox.Text += "Canal RGB:" & vbTab & prog(0).rgbChannels(Incoherencia(1, i) - 1000).Name & vbCrLf
            End If
        Next

        For i = 0 To Incoherencia.Length / 3 - 1
            If Incoherencia(2, i) >= 1000 Then
                textBox.Text += "Canal RGBW:" & vbTab & prog(0).rgbwChannels(Incoherencia(2, i) - 1000).Name & vbCrLf
            End If
        Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDelete.Click
        Me.mDelete = True
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.mDelete = False
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
