' Yes/no dialog confirming a delete: the delete button sets Delete and DialogResult to True, the
' cancel button sets both to False, and each closes the window.
Imports System.Windows
Imports System.Windows.Controls

Public Class dlgVerifyDelete

    Private mDelete As Boolean
    Dim mSt As Boolean

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        mSt = False
    End Sub

    ''' <summary>
    ''' Holds False until a button is clicked, as Boolean fields default to False.
    ''' </summary>
    Public Property Delete() As Boolean
        Get
            Return mDelete
        End Get
        Set(ByVal value As Boolean)
            mDelete = value
        End Set
    End Property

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
