''' <summary>
''' Holds one input channel: its number, an optional display name, an array of actions and an array
''' of tenths at which they activate. The constructor stores the caller's arrays in place of the
''' three-element defaults, so later changes to those arrays show through. Name falls back to INPUT
''' plus the channel number plus one, so channel 0 reads INPUT1. str builds one line from that name,
''' and assigning to it is ignored.
''' </summary>
Public Class cInputChannel


    Dim mChannel As Integer
    Dim mName As String
    Dim mActions(2) As Integer
    Dim mActivateAtTenth(2) As Long
    Public Sub New(channel As Integer, name As String, actions() As Integer, activateAtTenth() As Long)
        mChannel = channel
        mName = name
        mActions = actions
        mActivateAtTenth = activateAtTenth
    End Sub

    Property Actions As Integer()
        Get
            Return mActions
        End Get
        Set(value As Integer())
            mActions = value
        End Set
    End Property

    Property ActivateAtTenth As Long()
        Get
            Return mActivateAtTenth
        End Get
        Set(value As Long())
            mActivateAtTenth = value
        End Set
    End Property

    Public Property Name As String
        Get
            If mName <> "" Then
                Name = mName
            Else
                Name = "INPUT" + (mChannel + 1).ToString
            End If
        End Get
        Set(value As String)
            mName = value
        End Set
    End Property


    Public Property Channel As Integer
        Get
            Return mChannel
        End Get
        Set(value As Integer)
            mChannel = value
        End Set
    End Property

    Public Property str As String
        Get
            Return "Input ch " + mChannel.ToString + ": " + Name + Environment.NewLine
        End Get
        Set(value As String)

        End Set
    End Property
End Class
