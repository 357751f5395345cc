' Holds a channel's output states and a current-state index. Clone is a memberwise copy, so a
' clone shares the same States array.
Partial Public MustInherit Class cVirtualChannel
    Inherits cBaseChannel
    Implements ICloneable

#Region "Propiedades"
    Property States() As cOutputState()
    Private _currstateidx As Integer = 0
    Public Property currStateIdx() As Integer
        Get
            ' Reports -1 while States is Nothing, whatever index is stored.
            If Me.States Is Nothing Then Return -1
            Return _currstateidx
        End Get
        Set(ByVal value As Integer)
            _currstateidx = value
        End Set
    End Property
#End Region
#Region "Metodos"
    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
    Public Sub SortStates()

    End Sub
    ''' <summary>
    ''' Sets the index to the first state whose ETime equals tenths exactly, and leaves it unchanged
    ''' if none matches.
    ''' </summary>
    Friend Sub GetIndexFromETime(ByVal tenths As Integer)
        If States Is Nothing Then Exit Sub
        For i As Integer = 0 To States.Length - 1
            If States(i).ETime = tenths Then
                currStateIdx = i
                Exit For
            End If
        Next
    End Sub
#End Region
End Class
