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
    ''' With no As clause this field is typed Object, so every use of it is late-bound.
    ''' </summary>
    Dim SoftwafreVersion
    ''' <summary>
    ''' Int16 caps these counters at 32767. With the default overflow checking, going past that
    ''' throws OverflowException instead of wrapping.
    ''' </summary>
    Dim MAX_UNDO As Int16    ' Máximo número de acciones que se almacenara
    Dim MAX_ZOOM As Int16
    Dim SavedUndoCount As Int16 ' Contador de acciones a deshacer
    Dim CurrentUndo As Int16 ' Contador de acciones
    ''' <summary>
    ''' Boolean fields start as False until code sets them.
    ''' </summary>
    Dim boolInitialized As Boolean
    Dim IsUndoRedo As Boolean


    'Variables globales

    Dim prog As cProgram
    ''' <summary>
    ''' This array is Nothing until it is ReDim'd, so it must be sized before any element is read or
    ''' written.
    ''' </summary>
    Dim CopyOfprog() As cProgram
    Dim Comunication As TcpComunications

    ''' <summary>
    ''' A Byte only holds 0 to 255.
    ''' </summary>
    Dim tmpb As Byte

    Dim mChannelHeight As Double
    Dim mChannelSeparation As Double
    Dim mChannelTextTopMargin As Double
    Dim bRelativeMode As Boolean
    Dim bCurrLanguage As Integer
    ''' <summary>
    ''' This is a Byte, so counting past 255 throws OverflowException under default overflow
    ''' checking.
    ''' </summary>
    Dim ContadorDobleClick As Byte
    ''' <summary>
    ''' Like the other unsized arrays here, this is Nothing until ReDim gives it a length.
    ''' </summary>
    Dim PointToMove() As Integer
    ''' <summary>
    ''' DispatcherTimer raises Tick on the UI thread, so its handlers can update controls directly.
    ''' </summary>
    Dim dt As DispatcherTimer
    Dim dt_1 As DispatcherTimer
    Dim ValorMaxSlider As Long
    Dim ValorSlider As Long
    Dim Reproduciendo As Boolean
    Dim CanvasChannelListHeight As Long
    Dim CanvasMouseRightPressed As Boolean
    ''' <summary>
    ''' These threads run off the UI thread. Any access to WPF controls from them must go through
    ''' the Dispatcher, or WPF throws InvalidOperationException.
    ''' </summary>
    Dim th As System.Threading.Thread
    Dim ConectionStatusTh As System.Threading.Thread
    Dim ConnectionStatusIsRunning As Boolean
    Dim ExitProgram As Boolean
    Dim ProgramChanged As Boolean
    Dim IPAddres As String
    Dim LastSavedFileName As String
    Dim WaitAfterPlayerAction As Boolean
    Dim ZoomValue As Integer
    ''' <summary>
    ''' This is Nothing until sized, like the other unsized arrays.
    ''' </summary>
    Dim ChannelToPrintState() As Boolean
    Dim LastVideo As cVideo
    Dim LastAudio As cAudio
    Dim ctrlKeyIsDown As Boolean

    ''' <summary>
    ''' Declaring these WithEvents lets handlers attach through Handles clauses. Assigning a new
    ''' object to one of these fields moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents mainWindow As MainWindow
    Friend WithEvents menuRow As System.Windows.Controls.RowDefinition
    Friend WithEvents topRow As System.Windows.Controls.RowDefinition
    Friend WithEvents controlRow As System.Windows.Controls.RowDefinition
    Friend WithEvents bottomRow As System.Windows.Controls.RowDefinition
    Friend WithEvents mainMenu As System.Windows.Controls.Menu
    Friend WithEvents Archivo As System.Windows.Controls.MenuItem
    Friend WithEvents Guardar_como As System.Windows.Controls.MenuItem
    Friend WithEvents Edición As System.Windows.Controls.MenuItem
    Friend WithEvents btnDeshacer As System.Windows.Controls.MenuItem
    Friend WithEvents btnRehacer As System.Windows.Controls.MenuItem
    Friend WithEvents menuEditClearChannel As System.Windows.Controls.MenuItem
    Friend WithEvents menuEditDelaySequece As System.Windows.Controls.MenuItem
    Friend WithEvents Ver As System.Windows.Controls.MenuItem
    Friend WithEvents ZoomIn As System.Windows.Controls.MenuItem
    Friend WithEvents ZoomOut As System.Windows.Controls.MenuItem
    Friend WithEvents Conexiones As System.Windows.Controls.MenuItem
    Friend WithEvents Conectar As System.Windows.Controls.MenuItem
    Friend WithEvents ConfigurarRedWIFI As System.Windows.Controls.MenuItem
    Friend WithEvents ConexectarWifi As System.Windows.Controls.MenuItem
    Friend WithEvents Desconectar As System.Windows.Controls.MenuItem
    Friend WithEvents Ayuda As System.Windows.Controls.MenuItem
    Friend WithEvents Version As System.Windows.Controls.MenuItem
    Friend WithEvents VersionNumber As System.Windows.Controls.MenuItem
    Friend WithEvents ConctarAequipo As System.Windows.Controls.MenuItem
    Friend WithEvents EstadoConexion As System.Windows.Controls.MenuItem
    Friend WithEvents Actualizar As System.Windows.Controls.MenuItem
    Friend WithEvents ScrolChannelList As System.Windows.Controls.ScrollViewer
    Friend WithEvents canvasChannelList As System.Windows.Controls.Canvas
    Friend WithEvents GirdMain As System.Windows.Controls.Grid
    Friend WithEvents StackPanel2 As System.Windows.Controls.StackPanel
    Friend WithEvents mediaFrame As System.Windows.Controls.MediaElement
    Friend WithEvents canvasAudio As System.Windows.Controls.Canvas
    Friend WithEvents txtBegin1 As System.Windows.Controls.TextBox
    Friend WithEvents txtEnd1 As System.Windows.Controls.TextBox
    Friend WithEvents txtBegin2 As System.Windows.Controls.TextBox
    Friend WithEvents txtEnd2 As System.Windows.Controls.TextBox
    Friend WithEvents txtBegin3 As System.Windows.Controls.TextBox
    Friend WithEvents txtEnd3 As System.Windows.Controls.TextBox
    Friend WithEvents txtBegin4 As System.Windows.Controls.TextBox
    Friend WithEvents txtEnd4 As System.Windows.Controls.TextBox
    Friend WithEvents cmdMonday As System.Windows.Controls.Button
    Friend WithEvents cmdTuesday As System.Windows.Controls.Button
    Friend WithEvents cmdWednesday As System.Windows.Controls.Button
    Friend WithEvents cmdThursday As System.Windows.Controls.Button
    Friend WithEvents cmdFriday As System.Windows.Controls.Button
    Friend WithEvents cmdSaturday As System.Windows.Controls.Button
    Friend WithEvents cmdSunday As System.Windows.Controls.Button
    Friend WithEvents stackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents lblChannelCaption As System.Windows.Controls.Label
    Friend WithEvents ScrolChannelGraph As System.Windows.Controls.ScrollViewer
    Friend WithEvents canvasChannelGraph As System.Windows.Controls.Canvas
    Friend WithEvents cmdPrevPoint As System.Windows.Controls.Button
    Friend WithEvents ButtonPREVpoint As System.Windows.Controls.Image
    Friend WithEvents cmdNextPoint As System.Windows.Controls.Button
    Friend WithEvents ButtonNEXTpoint As System.Windows.Controls.Image
    Friend WithEvents lblChannelCursor As System.Windows.Controls.Label
    Friend WithEvents imageZoomMinus As System.Windows.Controls.Button
    Friend WithEvents imageZoomMinusI As System.Windows.Controls.Image
    Friend WithEvents sliderZoom As Slider
    Friend WithEvents imageZoomPlus As System.Windows.Controls.Button
    Friend WithEvents imageZoomPlusI As System.Windows.Controls.Image
    Friend WithEvents StackPanelLabelEnd As System.Windows.Controls.StackPanel
    Friend WithEvents lblSliderEnd As System.Windows.Controls.Label
    Friend WithEvents midStack As System.Windows.Controls.StackPanel
    Friend WithEvents wrapButtons As WrapPanel
    Friend WithEvents cmdAddMedia As Button
    Friend WithEvents AddMediaButton As Image
    Friend WithEvents cmdAddPWM As Button
    Friend WithEvents cmdAddRGB As Button
    Friend WithEvents cmdAddRGBW As Button
    Friend WithEvents cmdAddOutput As Button
    Friend WithEvents cmdAddInput As Button
    Friend WithEvents cmdChannelDelete As Button
    Friend WithEvents cmdUndoBtn As Button
    Friend WithEvents cmdRedoBtn As Button
    Friend WithEvents cmdImport As Button
    Friend WithEvents sliderStack As StackPanel
    Friend WithEvents sliderTimeStack As StackPanel
    Friend WithEvents lblSliderBegin As Label
    Friend WithEvents StackPanelSliderTime As StackPanel
    Friend WithEvents sliderTime As Slider
    Friend WithEvents midStackLeft As StackPanel
    Friend WithEvents cmdMediaEnd As Button
    Friend WithEvents ButtonEND As Image
    Friend WithEvents cmdMediaPrev As Button
    Friend WithEvents ButtonPREV As Image
    Friend WithEvents cmdMediaStop As Button
    Friend WithEvents ButtonSTOP As Image
    Friend WithEvents cmdMediaPause As Button
    Friend WithEvents ButtonPAUSE As Image
    Friend WithEvents cmdMediaPlay As Button
    Friend WithEvents ButtonPLAY As Image
    Friend WithEvents midStackLeftTime As StackPanel
    Friend WithEvents lblSliderCurrent As Label
End Class
