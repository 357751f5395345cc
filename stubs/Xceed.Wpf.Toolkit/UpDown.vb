' Stands in for the Extended WPF Toolkit's spinner controls (TimePicker, ByteUpDown, DecimalUpDown,
' DoubleUpDown, with SpinEventArgs and DateTimeFormat), written from what the dialogs in src call.
' Each control shows a text box with two repeat buttons, built in code. Typing and leaving the box
' (or pressing Enter) sets Value. The buttons, the Up/Down keys and the mouse wheel spin it.

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit.Primitives

    ''' <summary>The plain look that every control here uses: a bordered box named PART_Root.
    ''' The control fills the box with its parts in OnApplyTemplate.</summary>
    Friend Module Look
        Friend Const RootName As String = "PART_Root"

        Friend Function RootTemplate() As ControlTemplate
            Dim root As New FrameworkElementFactory(GetType(Border), RootName)
            root.SetBinding(Border.BackgroundProperty, New Binding("Background") With {
                .RelativeSource = RelativeSource.TemplatedParent, .TargetNullValue = SystemColors.WindowBrush})
            root.SetValue(Border.BorderBrushProperty, SystemColors.ControlDarkBrush)
            root.SetValue(Border.BorderThicknessProperty, New Thickness(1))
            Return New ControlTemplate(GetType(Control)) With {.VisualTree = root}
        End Function
    End Module

    ''' <summary>Base of the spinner controls: a nullable Value kept between Minimum and Maximum.</summary>
    Public MustInherit Class UpDownBase(Of T As {Structure, IComparable(Of T)})
        Inherits Control

        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register(
            "Value", GetType(T?), GetType(UpDownBase(Of T)),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                          AddressOf OnValuePropertyChanged, AddressOf CoerceValueProperty))
        Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register(
            "Minimum", GetType(T?), GetType(UpDownBase(Of T)),
            New PropertyMetadata(Nothing, AddressOf OnLimitChanged, AddressOf CoerceLimit))
        Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register(
            "Maximum", GetType(T?), GetType(UpDownBase(Of T)),
            New PropertyMetadata(Nothing, AddressOf OnLimitChanged, AddressOf CoerceLimit))
        Public Shared ReadOnly FormatStringProperty As DependencyProperty = DependencyProperty.Register(
            "FormatString", GetType(String), GetType(UpDownBase(Of T)),
            New PropertyMetadata(String.Empty, AddressOf OnLookChanged))
        Public Shared ReadOnly ShowButtonSpinnerProperty As DependencyProperty = DependencyProperty.Register(
            "ShowButtonSpinner", GetType(Boolean), GetType(UpDownBase(Of T)),
            New PropertyMetadata(True, AddressOf OnLookChanged))
        Public Shared ReadOnly ClipValueToMinMaxProperty As DependencyProperty = DependencyProperty.Register(
            "ClipValueToMinMax", GetType(Boolean), GetType(UpDownBase(Of T)), New PropertyMetadata(False))

        Public Shared ReadOnly ValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent(
            "ValueChanged", RoutingStrategy.Bubble, GetType(RoutedPropertyChangedEventHandler(Of Object)),
            GetType(UpDownBase(Of T)))
        Public Shared ReadOnly SpinnedEvent As RoutedEvent = EventManager.RegisterRoutedEvent(
            "Spinned", RoutingStrategy.Bubble, GetType(EventHandler(Of SpinEventArgs)), GetType(UpDownBase(Of T)))

        Private mBox As TextBox
        Private mSpinner As UIElement
        Private mShown As String = String.Empty

        Shared Sub New()
            FocusableProperty.OverrideMetadata(GetType(UpDownBase(Of T)), New FrameworkPropertyMetadata(False))
        End Sub

        Protected Sub New()
            Template = RootTemplate()
        End Sub

        ''' <summary>The value, or Nothing when the box is empty. Setting it from code to a different
        ''' value raises ValueChanged; values set by the XAML while the control initializes do not.</summary>
        Public Property Value As T?
            Get
                Return CType(GetValue(ValueProperty), T?)
            End Get
            Set
                SetValue(ValueProperty, Value)
            End Set
        End Property

        Public Property Minimum As T?
            Get
                Return CType(GetValue(MinimumProperty), T?)
            End Get
            Set
                SetValue(MinimumProperty, Value)
            End Set
        End Property

        Public Property Maximum As T?
            Get
                Return CType(GetValue(MaximumProperty), T?)
            End Get
            Set
                SetValue(MaximumProperty, Value)
            End Set
        End Property

        ''' <summary>.NET format string for the text shown in the box.</summary>
        Public Property FormatString As String
            Get
                Return CStr(GetValue(FormatStringProperty))
            End Get
            Set
                SetValue(FormatStringProperty, Value)
            End Set
        End Property

        Public Property ShowButtonSpinner As Boolean
            Get
                Return CBool(GetValue(ShowButtonSpinnerProperty))
            End Get
            Set
                SetValue(ShowButtonSpinnerProperty, Value)
            End Set
        End Property

        ''' <summary>Values set from code are always kept between Minimum and Maximum. A typed value
        ''' out of range is clipped when this is True and refused (the box reverts) when False.</summary>
        Public Property ClipValueToMinMax As Boolean
            Get
                Return CBool(GetValue(ClipValueToMinMaxProperty))
            End Get
            Set
                SetValue(ClipValueToMinMaxProperty, Value)
            End Set
        End Property

        Public Custom Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)
            AddHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                Me.AddHandler(ValueChangedEvent, handler)
            End AddHandler
            RemoveHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                Me.RemoveHandler(ValueChangedEvent, handler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
                Me.RaiseEvent(e)
            End RaiseEvent
        End Event

        ''' <summary>Raised after each spin (button, arrow key or wheel), once Value holds the new value.</summary>
        Public Custom Event Spinned As EventHandler(Of SpinEventArgs)
            AddHandler(handler As EventHandler(Of SpinEventArgs))
                Me.AddHandler(SpinnedEvent, handler)
            End AddHandler
            RemoveHandler(handler As EventHandler(Of SpinEventArgs))
                Me.RemoveHandler(SpinnedEvent, handler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As SpinEventArgs)
                Me.RaiseEvent(e)
            End RaiseEvent
        End Event

        ''' <summary>The text box part, once the template is applied.</summary>
        Friend ReadOnly Property EditBox As TextBox
            Get
                Return mBox
            End Get
        End Property

        Protected MustOverride Function FormatValue(v As T) As String
        Protected MustOverride Function TryParseValue(s As String, ByRef v As T) As Boolean
        ''' <summary>The value one step up or down from v (v is Nothing when the box is empty).</summary>
        Protected MustOverride Function SpinValue(v As T?, up As Boolean) As T

        ''' <summary>Maps a value to the form the control keeps (TimePicker drops the date).</summary>
        Protected Overridable Function Normalize(v As T) As T
            Return v
        End Function

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim root = TryCast(GetTemplateChild(RootName), Border)
            If root Is Nothing Then Return

            mBox = New TextBox With {.BorderThickness = New Thickness(0), .Background = Brushes.Transparent,
                                     .VerticalContentAlignment = VerticalAlignment.Center}
            AddHandler mBox.LostKeyboardFocus, Sub(s, e) CommitText()
            AddHandler mBox.PreviewKeyDown, AddressOf OnBoxKeyDown
            AddHandler mBox.PreviewMouseWheel,
                Sub(s, e)
                    If mBox.IsKeyboardFocused Then
                        Spin(e.Delta > 0)
                        e.Handled = True
                    End If
                End Sub

            Dim buttons As New UniformGrid With {.Rows = 2, .Columns = 1}
            buttons.Children.Add(SpinButton(ChrW(&H25B2), True))
            buttons.Children.Add(SpinButton(ChrW(&H25BC), False))
            DockPanel.SetDock(buttons, Dock.Right)
            mSpinner = buttons

            Dim panel As New DockPanel
            panel.Children.Add(buttons)
            panel.Children.Add(mBox)
            root.Child = panel
            RefreshLook()
        End Sub

        Private Function SpinButton(glyph As String, up As Boolean) As RepeatButton
            Dim b As New RepeatButton With {.Content = glyph, .FontSize = 6, .Width = 16,
                                            .Padding = New Thickness(0), .Focusable = False}
            AddHandler b.Click, Sub(s, e) Spin(up)
            Return b
        End Function

        Private Sub OnBoxKeyDown(sender As Object, e As KeyEventArgs)
            Select Case e.Key
                Case Key.Up, Key.Down
                    Spin(e.Key = Key.Up)
                    e.Handled = True
                Case Key.Enter
                    CommitText() ' not handled, so a default button still gets the Enter
            End Select
        End Sub

        ''' <summary>Steps the value (pending typed text first), keeps it in range, raises Spinned.</summary>
        Private Sub Spin(up As Boolean)
            CommitText()
            SetCurrentValue(ValueProperty, SpinValue(Value, up))
            RefreshLook()
            Me.RaiseEvent(New SpinEventArgs(SpinnedEvent))
        End Sub

        ''' <summary>Sets Value from the text box when the user changed its text.</summary>
        Private Sub CommitText()
            If mBox Is Nothing OrElse mBox.Text = mShown Then Return
            Dim s = mBox.Text.Trim()
            Dim v As T = Nothing
            If s.Length = 0 Then
                SetCurrentValue(ValueProperty, Nothing)
            ElseIf TryParseValue(s, v) AndAlso (ClipValueToMinMax OrElse InRange(Normalize(v))) Then
                SetCurrentValue(ValueProperty, v)
            End If
            RefreshLook()
        End Sub

        Private Function InRange(v As T) As Boolean
            Return Not (Minimum.HasValue AndAlso v.CompareTo(Minimum.Value) < 0) AndAlso
                   Not (Maximum.HasValue AndAlso v.CompareTo(Maximum.Value) > 0)
        End Function

        ''' <summary>Shows Value in the box (keeping the caret) and the spinner as ShowButtonSpinner says.</summary>
        Protected Sub RefreshLook()
            If mBox Is Nothing Then Return
            mSpinner.Visibility = If(ShowButtonSpinner, Visibility.Visible, Visibility.Collapsed)
            Dim v = Value
            mShown = If(v.HasValue, FormatValue(v.Value), String.Empty)
            Dim caret = mBox.CaretIndex
            mBox.Text = mShown
            mBox.CaretIndex = Math.Min(caret, mShown.Length)
        End Sub

        Private Shared Function CoerceValueProperty(d As DependencyObject, baseValue As Object) As Object
            If baseValue Is Nothing Then Return Nothing
            Dim c = DirectCast(d, UpDownBase(Of T))
            Dim v = c.Normalize(DirectCast(baseValue, T))
            Dim min = c.Minimum, max = c.Maximum
            If min.HasValue AndAlso v.CompareTo(min.Value) < 0 Then v = min.Value
            If max.HasValue AndAlso v.CompareTo(max.Value) > 0 Then v = max.Value
            Return v
        End Function

        Private Shared Function CoerceLimit(d As DependencyObject, baseValue As Object) As Object
            If baseValue Is Nothing Then Return Nothing
            Return DirectCast(d, UpDownBase(Of T)).Normalize(DirectCast(baseValue, T))
        End Function

        Private Shared Sub OnLimitChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            d.CoerceValue(ValueProperty)
        End Sub

        Private Shared Sub OnLookChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            DirectCast(d, UpDownBase(Of T)).RefreshLook()
        End Sub

        Private Shared Sub OnValuePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim c = DirectCast(d, UpDownBase(Of T))
            c.RefreshLook()
            If c.IsInitialized Then
                c.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Object)(e.OldValue, e.NewValue, ValueChangedEvent))
            End If
        End Sub
    End Class

    ''' <summary>Base of the numeric spinners: adds Increment (1 when not set).</summary>
    Public MustInherit Class NumericUpDownBase(Of T As {Structure, IComparable(Of T), IFormattable})
        Inherits UpDownBase(Of T)

        Public Shared ReadOnly IncrementProperty As DependencyProperty = DependencyProperty.Register(
            "Increment", GetType(T?), GetType(NumericUpDownBase(Of T)))

        Public Property Increment As T?
            Get
                Return CType(GetValue(IncrementProperty), T?)
            End Get
            Set
                SetValue(IncrementProperty, Value)
            End Set
        End Property

        Protected Overrides Function FormatValue(v As T) As String
            Try
                Return v.ToString(FormatString, CultureInfo.CurrentCulture)
            Catch ex As FormatException
                Return v.ToString(Nothing, CultureInfo.CurrentCulture)
            End Try
        End Function
    End Class

End Namespace

Namespace Xceed.Wpf.Toolkit

    ''' <summary>What a TimePicker shows: the culture's long time, or FormatString.</summary>
    Public Enum DateTimeFormat
        LongTime
        Custom
    End Enum

    ''' <summary>Arguments of the Spinned event.</summary>
    Public Class SpinEventArgs
        Inherits RoutedEventArgs

        Friend Sub New(routedEvent As RoutedEvent)
            MyBase.New(routedEvent)
        End Sub

        Protected Overrides Sub InvokeEventHandler(genericHandler As [Delegate], genericTarget As Object)
            DirectCast(genericHandler, EventHandler(Of SpinEventArgs)).Invoke(genericTarget, Me)
        End Sub
    End Class

    Public Class ByteUpDown
        Inherits Primitives.NumericUpDownBase(Of Byte)

        Protected Overrides Function TryParseValue(s As String, ByRef v As Byte) As Boolean
            Return Byte.TryParse(s, NumberStyles.Number, CultureInfo.CurrentCulture, v)
        End Function

        Protected Overrides Function SpinValue(v As Byte?, up As Boolean) As Byte
            Dim n = CInt(If(v, CByte(0))) + If(up, 1, -1) * CInt(If(Increment, CByte(1)))
            Return CByte(Math.Max(0, Math.Min(255, n)))
        End Function
    End Class

    Public Class DecimalUpDown
        Inherits Primitives.NumericUpDownBase(Of Decimal)

        Protected Overrides Function TryParseValue(s As String, ByRef v As Decimal) As Boolean
            Return Decimal.TryParse(s, NumberStyles.Number, CultureInfo.CurrentCulture, v)
        End Function

        Protected Overrides Function SpinValue(v As Decimal?, up As Boolean) As Decimal
            Return If(v, 0D) + If(up, 1D, -1D) * If(Increment, 1D)
        End Function
    End Class

    Public Class DoubleUpDown
        Inherits Primitives.NumericUpDownBase(Of Double)

        Protected Overrides Function TryParseValue(s As String, ByRef v As Double) As Boolean
            Return Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, v)
        End Function

        Protected Overrides Function SpinValue(v As Double?, up As Boolean) As Double
            Return If(v, 0.0) + If(up, 1.0, -1.0) * If(Increment, 1.0)
        End Function
    End Class

    ''' <summary>A time of day. Value always has the date 0001-01-01, so Value.Value.Ticks is the
    ''' time of day; Minimum and Maximum likewise compare times of day only. Spinning steps the
    ''' hours, minutes or seconds field that holds the caret (seconds when the box is not focused),
    ''' wrapping round midnight.</summary>
    Public Class TimePicker
        Inherits Primitives.UpDownBase(Of DateTime)

        Public Shared ReadOnly FormatProperty As DependencyProperty = DependencyProperty.Register(
            "Format", GetType(DateTimeFormat), GetType(TimePicker),
            New PropertyMetadata(DateTimeFormat.LongTime, Sub(d, e) DirectCast(d, TimePicker).RefreshLook()))
        Public Shared ReadOnly ShowDropDownButtonProperty As DependencyProperty = DependencyProperty.Register(
            "ShowDropDownButton", GetType(Boolean), GetType(TimePicker), New PropertyMetadata(True))

        Public Property Format As DateTimeFormat
            Get
                Return CType(GetValue(FormatProperty), DateTimeFormat)
            End Get
            Set
                SetValue(FormatProperty, Value)
            End Set
        End Property

        ''' <summary>Accepted for the markup; this stand-in has no drop-down list of times.</summary>
        Public Property ShowDropDownButton As Boolean
            Get
                Return CBool(GetValue(ShowDropDownButtonProperty))
            End Get
            Set
                SetValue(ShowDropDownButtonProperty, Value)
            End Set
        End Property

        ''' <summary>Value as "HH:mm:ss" ("" when empty). Setting it parses the text ("" clears
        ''' Value); text that is not a time leaves Value as it was.</summary>
        Public Property Text As String
            Get
                Dim v = Me.Value
                Return If(v.HasValue, v.Value.ToString("HH:mm:ss", CultureInfo.InvariantCulture), String.Empty)
            End Get
            Set(newText As String)
                Dim d As DateTime
                If String.IsNullOrWhiteSpace(newText) Then
                    Me.Value = Nothing
                ElseIf TryParseValue(newText.Trim(), d) Then
                    Me.Value = d
                End If
            End Set
        End Property

        Private ReadOnly Property ShownFormat As String
            Get
                Return If(Format = DateTimeFormat.Custom AndAlso Not String.IsNullOrEmpty(FormatString), FormatString, "T")
            End Get
        End Property

        Protected Overrides Function Normalize(v As DateTime) As DateTime
            Return New DateTime(v.TimeOfDay.Ticks)
        End Function

        Protected Overrides Function FormatValue(v As DateTime) As String
            Try
                Return v.ToString(ShownFormat, CultureInfo.CurrentCulture)
            Catch ex As FormatException
                Return v.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
            End Try
        End Function

        Protected Overrides Function TryParseValue(s As String, ByRef v As DateTime) As Boolean
            Dim formats = {ShownFormat, "HH:mm:ss", "H:mm:ss", "H:mm"}
            Return DateTime.TryParseExact(s, formats, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, v) OrElse
                   DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, v)
        End Function

        Protected Overrides Function SpinValue(v As DateTime?, up As Boolean) As DateTime
            Dim field = 2
            Dim box = EditBox
            If box IsNot Nothing AndAlso box.IsKeyboardFocused Then
                field = Math.Min(2, box.Text.Substring(0, Math.Min(box.CaretIndex, box.Text.Length)).Split(":"c).Length - 1)
            End If
            Dim stepTicks = {TimeSpan.TicksPerHour, TimeSpan.TicksPerMinute, TimeSpan.TicksPerSecond}(field)
            Dim ticks = (If(v, DateTime.MinValue).TimeOfDay.Ticks + If(up, stepTicks, -stepTicks)) Mod TimeSpan.TicksPerDay
            If ticks < 0 Then ticks += TimeSpan.TicksPerDay
            Return New DateTime(ticks)
        End Function
    End Class

End Namespace
