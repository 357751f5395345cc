' Gives the project lazily built, per-thread shared objects: helpers for the host computer, the
' user and the log, a typed view of the running WPF application, and one cached instance of each
' listed window type. Each module property checks its thread-static field and builds the object on
' first read, so every thread that touches these properties gets its own set. Window properties in
' MyWindows go through Create__Instance__, which builds a window only when its field is empty and
' refuses re-entry from that same window's constructor. Assigning Nothing clears a field so the
' next read builds a fresh window. The block compiles only when the _MyType constant is not
' "Empty".
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific items.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' ThreadStatic fields take no initializer and start as Nothing on every thread, so the
        ''' lazy checks below run once per thread. No locking is needed because no two threads ever
        ''' share one of these fields.
        ''' </summary>
        <Global.System.ThreadStatic()> Private m_computer As MyComputer
        <Global.System.ThreadStatic()> Private m_user As MyUser
        <Global.System.ThreadStatic()> Private m_windows As MyWindows
        ''' <summary>
        ''' m_log follows the same per-thread pattern, so a log created on one thread is not the
        ''' object another thread receives from Log.
        ''' </summary>
        <Global.System.ThreadStatic()> Private m_log As MyLog

        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.MELMELIX.Application
            Get
                ' This value is not cached: each read casts the current WPF Application to the
                ' project's Application class. If Current is Nothing the cast yields Nothing. If
                ' Current is some other Application subclass, CType throws InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Global.MELMELIX.Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' The first read on a thread finds Nothing and builds the object, and later reads
                ' on that thread return the same one. A second thread sees its own empty field and
                ' builds another.
                If m_computer Is Nothing Then
                    m_computer = New MyComputer()
                End If

                Return m_computer
            End Get
        End Property

        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Same per-thread lazy creation as Computer; the object is handed out typed as the
                ' library User class.
                If m_user Is Nothing Then
                    m_user = New MyUser()
                End If

                Return m_user
            End Get
        End Property

        ''' <summary>
        ''' Returns the application log.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' Built on first read like the other module properties, so callers on different
                ' threads write through different log objects.
                If m_log Is Nothing Then
                    m_log = New MyLog()
                End If

                Return m_log
            End Get
        End Property

        ''' <summary>
        ''' Entry point for the window default instances. The MyWindows object is per thread, so
        ''' every window cached in it belongs to the thread that first read it, which matches WPF's
        ''' rule that a window is used only from the thread that created it.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                If m_windows Is Nothing Then
                    m_windows = New MyWindows()
                End If
                Return m_windows
            End Get
        End Property
        ''' <summary>
        ''' Provides access to WPF windows.
        ''' </summary>
        ''' <remarks></remarks>
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' The backing fields are public but hidden from IntelliSense. Code can test
            ''' m_dlgAddMedia IsNot Nothing to learn whether the window was already built, without
            ''' the getter creating one.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddMedia As dlgAddMedia

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddOut As dlgAddOut

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddOutPoint As dlgAddOutPoint

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddPWMChannel As dlgAddPWMChannel

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddPWMPoint As dlgAddPWMPoint

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddRGBChannel As dlgAddRGBChannel

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddRGBPoint As dlgAddRGBPoint

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddRGBWChannel As dlgAddRGBWChannel

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAddRGBWPoint As dlgAddRGBWPoint

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgAlvimexInfo As dlgAlvimexInfo

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgClonarCanal As dlgClonarCanal

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgConfigWIFI As dlgConfigWIFI

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgConWifi As dlgConWifi

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgDelayInitSeq As dlgDelayInitSeq

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgExport As dlgExport

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgGroups As dlgGroups

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgInputChannels As dlgInputChannels

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgInputs As dlgInputs

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgPrefs As dlgPrefs

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgSaveStatus As dlgSaveStatus

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgSeqOptions As dlgSeqOptions

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_dlgVerifyDelete As dlgVerifyDelete

            ''' <summary>
            ''' Filled only by the MainWindow getter below. A MainWindow created elsewhere with New
            ''' is not stored here, so reading the property afterwards builds a second one.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_MainWindow As MainWindow

            ''' <summary>
            ''' Default instance of dlgAddMedia for this thread. Reading builds it on first use and
            ''' returns the cached window afterwards; writing accepts only Nothing or the current
            ''' instance.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddMedia() As dlgAddMedia
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Create__Instance__ returns its argument unchanged when it is not Nothing, so
                    ' after the first read this assignment changes nothing. When the argument is
                    ' Nothing, the new window is stored here.
                    m_dlgAddMedia = Create__Instance__(m_dlgAddMedia)
                    Return m_dlgAddMedia
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddMedia)
                    ' Assigning the same reference, including Nothing to an already empty field,
                    ' returns without any change.
                    If value Is m_dlgAddMedia Then Return
                    ' Any other non-Nothing window is rejected, so the cache can never point at a
                    ' window the getter did not create.
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    ' Only drops the reference; the window object itself is not closed here. The
                    ' next read of dlgAddMedia builds a fresh dialog. This is how a caller gets a
                    ' new one after the old one was closed, since a closed WPF window cannot be
                    ' shown again.
                    Dispose__Instance__(m_dlgAddMedia)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddOut() As dlgAddOut
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Example: the first read finds m_dlgAddOut Nothing, creates a dlgAddOut and
                    ' stores it. A second read passes that instance in and gets it back unchanged.
                    m_dlgAddOut = Create__Instance__(m_dlgAddOut)
                    Return m_dlgAddOut
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddOut)
                    ' Example: with a cached dialog d, assigning d returns here. Assigning Nothing
                    ' falls through and clears the field. Assigning New dlgAddOut() throws on the
                    ' next line.
                    If value Is m_dlgAddOut Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddOut)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddOutPoint() As dlgAddOutPoint
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Read on a thread other than the one that built the window, this getter
                    ' builds a separate dlgAddOutPoint, because the MyWindows object holding the
                    ' field is itself per thread.
                    m_dlgAddOutPoint = Create__Instance__(m_dlgAddOutPoint)
                    Return m_dlgAddOutPoint
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddOutPoint)
                    If value Is m_dlgAddOutPoint Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    ' Clearing works by reference: Dispose__Instance__ takes the field ByRef and
                    ' sets it to Nothing.
                    Dispose__Instance__(m_dlgAddOutPoint)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddPWMChannel() As dlgAddPWMChannel
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' If dlgAddPWMChannel's own constructor reads this property,
                    ' m_dlgAddPWMChannel is still Nothing. Create__Instance__ then throws
                    ' InvalidOperationException instead of recursing.
                    m_dlgAddPWMChannel = Create__Instance__(m_dlgAddPWMChannel)
                    Return m_dlgAddPWMChannel
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddPWMChannel)
                    If value Is m_dlgAddPWMChannel Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddPWMChannel)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddPWMPoint() As dlgAddPWMPoint
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' A constructor that throws leaves the field Nothing, because this assignment
                    ' never runs. A later read tries again from scratch.
                    m_dlgAddPWMPoint = Create__Instance__(m_dlgAddPWMPoint)
                    Return m_dlgAddPWMPoint
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddPWMPoint)
                    If value Is m_dlgAddPWMPoint Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddPWMPoint)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddRGBChannel() As dlgAddRGBChannel
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Reading another window's property from a constructor is allowed. If
                    ' dlgAddRGBChannel's constructor reads dlgAddRGBPoint, both types sit in the
                    ' creation table at once and neither read throws.
                    m_dlgAddRGBChannel = Create__Instance__(m_dlgAddRGBChannel)
                    Return m_dlgAddRGBChannel
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddRGBChannel)
                    If value Is m_dlgAddRGBChannel Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddRGBChannel)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddRGBPoint() As dlgAddRGBPoint
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgAddRGBPoint = Create__Instance__(m_dlgAddRGBPoint)
                    Return m_dlgAddRGBPoint
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddRGBPoint)
                    If value Is m_dlgAddRGBPoint Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddRGBPoint)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddRGBWChannel() As dlgAddRGBWChannel
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgAddRGBWChannel = Create__Instance__(m_dlgAddRGBWChannel)
                    Return m_dlgAddRGBWChannel
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddRGBWChannel)
                    If value Is m_dlgAddRGBWChannel Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddRGBWChannel)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAddRGBWPoint() As dlgAddRGBWPoint
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgAddRGBWPoint = Create__Instance__(m_dlgAddRGBWPoint)
                    Return m_dlgAddRGBWPoint
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAddRGBWPoint)
                    If value Is m_dlgAddRGBWPoint Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAddRGBWPoint)
                End Set
            End Property

            ''' <summary>
            ''' Same rules as dlgAddMedia: one dlgAlvimexInfo per thread, built on first read and
            ''' then reused.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgAlvimexInfo() As dlgAlvimexInfo
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgAlvimexInfo = Create__Instance__(m_dlgAlvimexInfo)
                    Return m_dlgAlvimexInfo
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgAlvimexInfo)
                    If value Is m_dlgAlvimexInfo Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgAlvimexInfo)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgClonarCanal() As dlgClonarCanal
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgClonarCanal = Create__Instance__(m_dlgClonarCanal)
                    Return m_dlgClonarCanal
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgClonarCanal)
                    If value Is m_dlgClonarCanal Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgClonarCanal)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgConfigWIFI() As dlgConfigWIFI
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Every read calls Create__Instance__, even when the window already exists.
                    ' That call only compares the field with Nothing, so repeated reads cost one
                    ' check.
                    m_dlgConfigWIFI = Create__Instance__(m_dlgConfigWIFI)
                    Return m_dlgConfigWIFI
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgConfigWIFI)
                    If value Is m_dlgConfigWIFI Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgConfigWIFI)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgConWifi() As dlgConWifi
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgConWifi = Create__Instance__(m_dlgConWifi)
                    Return m_dlgConWifi
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgConWifi)
                    If value Is m_dlgConWifi Then Return
                    ' A rejected assignment throws before Dispose__Instance__ runs, so the cached
                    ' dlgConWifi survives a failed set.
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgConWifi)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgDelayInitSeq() As dlgDelayInitSeq
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgDelayInitSeq = Create__Instance__(m_dlgDelayInitSeq)
                    Return m_dlgDelayInitSeq
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgDelayInitSeq)
                    If value Is m_dlgDelayInitSeq Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgDelayInitSeq)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgExport() As dlgExport
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgExport = Create__Instance__(m_dlgExport)
                    Return m_dlgExport
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgExport)
                    If value Is m_dlgExport Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgExport)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgGroups() As dlgGroups
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgGroups = Create__Instance__(m_dlgGroups)
                    Return m_dlgGroups
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgGroups)
                    If value Is m_dlgGroups Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgGroups)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgInputChannels() As dlgInputChannels
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgInputChannels = Create__Instance__(m_dlgInputChannels)
                    Return m_dlgInputChannels
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgInputChannels)
                    If value Is m_dlgInputChannels Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    ' Setting dlgInputChannels to Nothing leaves every other window's cache
                    ' untouched, because each property clears only its own field.
                    Dispose__Instance__(m_dlgInputChannels)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgInputs() As dlgInputs
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgInputs = Create__Instance__(m_dlgInputs)
                    Return m_dlgInputs
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgInputs)
                    If value Is m_dlgInputs Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgInputs)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgPrefs() As dlgPrefs
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgPrefs = Create__Instance__(m_dlgPrefs)
                    Return m_dlgPrefs
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgPrefs)
                    If value Is m_dlgPrefs Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgPrefs)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgSaveStatus() As dlgSaveStatus
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgSaveStatus = Create__Instance__(m_dlgSaveStatus)
                    Return m_dlgSaveStatus
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgSaveStatus)
                    If value Is m_dlgSaveStatus Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgSaveStatus)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgSeqOptions() As dlgSeqOptions
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgSeqOptions = Create__Instance__(m_dlgSeqOptions)
                    Return m_dlgSeqOptions
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgSeqOptions)
                    If value Is m_dlgSeqOptions Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgSeqOptions)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property dlgVerifyDelete() As dlgVerifyDelete
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    m_dlgVerifyDelete = Create__Instance__(m_dlgVerifyDelete)
                    Return m_dlgVerifyDelete
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As dlgVerifyDelete)
                    If value Is m_dlgVerifyDelete Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_dlgVerifyDelete)
                End Set
            End Property

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property MainWindow() As MainWindow
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' MainWindow uses the same cache and re-entry guard as the dialogs, so
                    ' MainWindow's constructor must not read this property.
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As MainWindow)
                    If value Is m_MainWindow Then Return
                    If value IsNot Nothing Then Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property

            ''' <summary>
            ''' Shared generic builder used by every window getter. The New constraint permits New
            ''' T(), and the Window constraint limits T to WPF windows. The per-thread table
            ''' m_WindowBeingCreated records which window types are mid-construction, so a
            ''' constructor cannot recursively request its own default instance.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                ' A non-Nothing instance skips all bookkeeping and is returned as is.
                If Instance Is Nothing Then
                    If m_WindowBeingCreated IsNot Nothing Then
                        ' Example: the MainWindow getter adds GetType(MainWindow), then New
                        ' MainWindow() reads the MainWindow property. The field is still Nothing
                        ' and the key is present, so this check throws.
                        If m_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is created on the first window built on each thread and then
                        ' kept; it is empty between creations.
                        m_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' The value is Nothing because only the key matters. The check above ensures
                    ' Add never meets a duplicate key.
                    m_WindowBeingCreated.Add(GetType(T), Nothing)
                    ' The New constraint allows this parameterless call, so a window whose
                    ' constructor needs arguments cannot be a default instance. The entry is
                    ' removed once New T() returns or throws, so T can be created again later.
                    Try
                        Return New T()
                    Finally
                        m_WindowBeingCreated.Remove(GetType(T))
                    End Try
                End If
                ' Reached only when the caller's field already held a window.
                Return Instance
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Because instance is ByRef, this clears the caller's backing field itself;
                ' nothing else is done to the window.
                instance = Nothing
            End Sub

            ''' <summary>
            ''' ThreadStatic and Shared: there is one table per thread, shared by every MyWindows on
            ''' that thread. It starts as Nothing on each thread until Create__Instance__ builds it.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared m_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Only the base constructor runs, so no window exists until its property is read.
            ''' </summary>
            Public Sub New()
                MyBase.New()
            End Sub
        End Class

    End Module

End Namespace

#End If
