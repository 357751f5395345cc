' Stands in for the Extended WPF Toolkit's ColorPicker, written from what the dialogs in src call.
' It shows a swatch and the color as text ("#AARRGGBB" or a color name can be typed), and a button
' that drops down red, green and blue sliders.

Namespace Xceed.Wpf.Toolkit

    Public Class ColorPicker
        Inherits Control

        Public Shared ReadOnly SelectedColorProperty As DependencyProperty = DependencyProperty.Register(
            "SelectedColor", GetType(Color?), GetType(ColorPicker),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                          AddressOf OnSelectedColorPropertyChanged))

        Public Shared ReadOnly SelectedColorChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent(
            "SelectedColorChanged", RoutingStrategy.Bubble, GetType(RoutedPropertyChangedEventHandler(Of Color?)),
            GetType(ColorPicker))

        Private mSwatch As Border
        Private mText As TextBox
        Private ReadOnly mSliders(2) As Slider
        Private mShowing As Boolean

        Shared Sub New()
            FocusableProperty.OverrideMetadata(GetType(ColorPicker), New FrameworkPropertyMetadata(False))
        End Sub

        Public Sub New()
            Template = Primitives.RootTemplate()
        End Sub

        ''' <summary>The color, or Nothing. Setting it from code to a different color raises
        ''' SelectedColorChanged; a color set by the XAML while the control initializes does not.</summary>
        Public Property SelectedColor As Color?
            Get
                Return CType(GetValue(SelectedColorProperty), Color?)
            End Get
            Set
                SetValue(SelectedColorProperty, Value)
            End Set
        End Property

        Public Custom Event SelectedColorChanged As RoutedPropertyChangedEventHandler(Of Color?)
            AddHandler(handler As RoutedPropertyChangedEventHandler(Of Color?))
                Me.AddHandler(SelectedColorChangedEvent, handler)
            End AddHandler
            RemoveHandler(handler As RoutedPropertyChangedEventHandler(Of Color?))
                Me.RemoveHandler(SelectedColorChangedEvent, handler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedPropertyChangedEventArgs(Of Color?))
                Me.RaiseEvent(e)
            End RaiseEvent
        End Event

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim root = TryCast(GetTemplateChild(Primitives.RootName), Border)
            If root Is Nothing Then Return

            mSwatch = New Border With {.Width = 20, .Margin = New Thickness(2),
                                       .BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(1)}
            mText = New TextBox With {.BorderThickness = New Thickness(0), .Background = Brushes.Transparent,
                                      .VerticalContentAlignment = VerticalAlignment.Center}
            AddHandler mText.LostKeyboardFocus, Sub(s, e) CommitText()
            AddHandler mText.PreviewKeyDown, Sub(s, e) If e.Key = Key.Enter Then CommitText()

            Dim sliders As New StackPanel With {.Width = 200, .Margin = New Thickness(4)}
            Dim names = {"R", "G", "B"}
            For i = 0 To 2
                mSliders(i) = New Slider With {.Minimum = 0, .Maximum = 255, .SmallChange = 1, .LargeChange = 16,
                                               .IsSnapToTickEnabled = True, .TickFrequency = 1}
                AddHandler mSliders(i).ValueChanged, Sub(s, e) OnSliderChanged()
                Dim row As New DockPanel
                Dim caption As New TextBlock With {.Text = names(i), .Width = 14, .VerticalAlignment = VerticalAlignment.Center}
                DockPanel.SetDock(caption, Dock.Left)
                row.Children.Add(caption)
                row.Children.Add(mSliders(i))
                sliders.Children.Add(row)
            Next

            Dim drop As New ToggleButton With {.Content = ChrW(&H25BC), .FontSize = 8, .Width = 18, .Focusable = False}
            Dim dropDown As New Popup With {.PlacementTarget = Me, .Placement = PlacementMode.Bottom, .StaysOpen = False,
                .Child = New Border With {.Child = sliders, .Background = SystemColors.WindowBrush,
                                          .BorderBrush = SystemColors.ControlDarkBrush, .BorderThickness = New Thickness(1)}}
            dropDown.SetBinding(Popup.IsOpenProperty, New Binding("IsChecked") With {.Source = drop, .Mode = BindingMode.TwoWay})
            ' While open, a click on the button only closes the popup (it must not reopen it at once).
            AddHandler dropDown.Opened, Sub(s, e) drop.IsHitTestVisible = False
            AddHandler dropDown.Closed, Sub(s, e) drop.IsHitTestVisible = True

            DockPanel.SetDock(drop, Dock.Right)
            DockPanel.SetDock(mSwatch, Dock.Left)
            DockPanel.SetDock(dropDown, Dock.Left)
            Dim panel As New DockPanel
            panel.Children.Add(drop)
            panel.Children.Add(mSwatch)
            panel.Children.Add(dropDown)
            panel.Children.Add(mText)
            root.Child = panel
            ShowColor()
        End Sub

        Private Sub OnSliderChanged()
            If mShowing Then Return
            ' Only red, green and blue have sliders here, so alpha is carried over from the
            ' current color, or 255 when there is none; the toolkit's picker can also edit alpha
            ' through its color canvas when UsingAlphaChannel is set.
            Dim a = If(SelectedColor.HasValue, SelectedColor.Value.A, CByte(255))
            SetCurrentValue(SelectedColorProperty, Color.FromArgb(a, CByte(mSliders(0).Value),
                                                                  CByte(mSliders(1).Value), CByte(mSliders(2).Value)))
        End Sub

        ''' <summary>Sets SelectedColor from the typed text ("" clears it); text that is no color reverts.</summary>
        Private Sub CommitText()
            Dim s = mText.Text.Trim()
            If s.Length = 0 Then
                SetCurrentValue(SelectedColorProperty, Nothing)
            Else
                Try
                    SetCurrentValue(SelectedColorProperty, CType(ColorConverter.ConvertFromString(s), Color))
                Catch ex As FormatException
                End Try
            End If
            ShowColor()
        End Sub

        Private Sub ShowColor()
            If mText Is Nothing Then Return
            Dim c = SelectedColor
            mShowing = True
            mSwatch.Background = If(c.HasValue, New SolidColorBrush(c.Value), Nothing)
            mText.Text = If(c.HasValue, c.Value.ToString(), String.Empty)
            If c.HasValue Then
                mSliders(0).Value = c.Value.R
                mSliders(1).Value = c.Value.G
                mSliders(2).Value = c.Value.B
            End If
            mShowing = False
        End Sub

        Private Shared Sub OnSelectedColorPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim c = DirectCast(d, ColorPicker)
            c.ShowColor()
            If c.IsInitialized Then
                c.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Color?)(
                    CType(e.OldValue, Color?), CType(e.NewValue, Color?), SelectedColorChangedEvent))
            End If
        End Sub
    End Class

End Namespace
