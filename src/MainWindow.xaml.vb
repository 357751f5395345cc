' Holds the main window's shared state as fields: the current program plus an array of copies for
' undo and redo, undo and zoom limits and counters, channel drawing sizes, playback slider values,
' timers, background threads, and connection and file status, all visible to every member of this
' partial class.
Imports System
Imports System.Net.NetworkInformation
Imports System.IO.Ports
Imports MELMELIX.TransferDataProtocol
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports System.Data.SQLite
Imports System.Windows.Ink
Imports System.Windows.Threading
Imports System.Windows.Media.Effects
Imports CSCore.Streams


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Declared without As, so the field is typed Object.
    ''' </summary>
    Dim SoftwafreVersion
    Dim MAX_UNDO As Int16    ' Máximo número de acciones que se almacenara
    Dim MAX_ZOOM As Int16
    Dim SavedUndoCount As Int16 ' Contador de acciones a deshacer
    Dim CurrentUndo As Int16 ' Contador de acciones
    Dim boolInitialized As Boolean
    Dim IsUndoRedo As Boolean


    'Variables globales

    Dim prog As cProgram
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is sized with ReDim.
    ''' </summary>
    Dim CopyOfprog() As cProgram
    Dim UndoSeq() As Integer ' The day each undo snapshot was taken from
    Dim Comunication As TcpComunications

    Dim tmpb As Byte

    Dim mChannelHeight As Double
    Dim mChannelSeparation As Double
    Dim mChannelTextTopMargin As Double
    Dim bRelativeMode As Boolean
    Dim bCurrLanguage As Integer
    ''' <summary>
    ''' As a Byte it holds 0 to 255, and going past 255 raises an OverflowException under default
    ''' checking.
    ''' </summary>
    Dim ContadorDobleClick As Byte
    Dim PointToMove() As Integer
    ''' <summary>
    ''' A DispatcherTimer raises Tick on the window's UI thread, so its handlers can reach controls
    ''' directly.
    ''' </summary>
    Dim dt As DispatcherTimer
    Dim dt_1 As DispatcherTimer
    Dim ValorMaxSlider As Long
    Dim ValorSlider As Long
    Dim Reproduciendo As Boolean
    Dim CanvasChannelListHeight As Long
    Dim CanvasMouseRightPressed As Boolean
    Dim th As System.Threading.Thread
    Dim ConectionStatusTh As System.Threading.Thread
    Dim ConnectionStatusIsRunning As Boolean
    Dim ExitProgram As Boolean
    Dim ProgramChanged As Boolean
    Dim IPAddres As String
    Dim LastSavedFileName As String
    Dim WaitAfterPlayerAction As Boolean
    Dim ZoomValue As Integer
    Dim ChannelToPrintState() As Boolean
    Dim LastVideo As cVideo
    Dim LastAudio As cAudio
    Dim ctrlKeyIsDown As Boolean

End Class
