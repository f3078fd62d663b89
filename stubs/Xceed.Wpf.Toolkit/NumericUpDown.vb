' Stand-in for the Extended WPF Toolkit's numeric up-down base: a WPF TextBox with a nullable
' Value that stays in step with its Text, is kept at or above Minimum, and is announced through
' the ValueChanged routed event.

Imports System.Windows
Imports System.Windows.Controls

Namespace Xceed.Wpf.Toolkit

    Public MustInherit Class NumericUpDown(Of T As {Structure, IComparable(Of T)})
        Inherits TextBox

        ' Set while Value is written from Text or Text from Value, so neither echoes back.
        Private _syncing As Boolean

        ''' <summary>Reads a number from the text; False when the text is no number.</summary>
        Protected MustOverride Function TryParseValue(text As String, ByRef result As T) As Boolean

        Public Shared ReadOnly ValueProperty As DependencyProperty =
            DependencyProperty.Register("Value", GetType(Nullable(Of T)), GetType(NumericUpDown(Of T)),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              AddressOf OnValuePropertyChanged, AddressOf CoerceValueProperty))

        Public Property Value As Nullable(Of T)
            Get
                Return CType(GetValue(ValueProperty), Nullable(Of T))
            End Get
            Set(value As Nullable(Of T))
                SetValue(ValueProperty, value)
            End Set
        End Property

        Private Shared Sub OnValuePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim upDown = CType(d, NumericUpDown(Of T))
            If Not upDown._syncing Then
                upDown._syncing = True
                upDown.Text = If(e.NewValue Is Nothing, "", e.NewValue.ToString())
                upDown._syncing = False
            End If
            upDown.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Object)(e.OldValue, e.NewValue, ValueChangedEvent))
        End Sub

        ' A value below Minimum becomes Minimum.
        Private Shared Function CoerceValueProperty(d As DependencyObject, baseValue As Object) As Object
            Dim lowest = CType(d, NumericUpDown(Of T)).Minimum
            If baseValue IsNot Nothing AndAlso lowest.HasValue AndAlso CType(baseValue, T).CompareTo(lowest.Value) < 0 Then Return lowest.Value
            Return baseValue
        End Function

        Public Shared ReadOnly ValueChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
                GetType(RoutedPropertyChangedEventHandler(Of Object)), GetType(NumericUpDown(Of T)))

        Public Custom Event ValueChanged As RoutedPropertyChangedEventHandler(Of Object)
            AddHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                [AddHandler](ValueChangedEvent, handler)
            End AddHandler
            RemoveHandler(handler As RoutedPropertyChangedEventHandler(Of Object))
                [RemoveHandler](ValueChangedEvent, handler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
                CType(sender, UIElement).RaiseEvent(e)
            End RaiseEvent
        End Event

        Public Shared ReadOnly MinimumProperty As DependencyProperty =
            DependencyProperty.Register("Minimum", GetType(Nullable(Of T)), GetType(NumericUpDown(Of T)),
                New FrameworkPropertyMetadata(Nothing, Sub(d, e) d.CoerceValue(ValueProperty)))

        Public Property Minimum As Nullable(Of T)
            Get
                Return CType(GetValue(MinimumProperty), Nullable(Of T))
            End Get
            Set(value As Nullable(Of T))
                SetValue(MinimumProperty, value)
            End Set
        End Property

        ' Typing updates Value at once: empty text clears it, a number sets it, anything else
        ' leaves it as it was.
        Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
            MyBase.OnTextChanged(e)
            If _syncing Then Return

            Dim number As T = Nothing
            _syncing = True
            If String.IsNullOrWhiteSpace(Text) Then
                Value = Nothing
            ElseIf TryParseValue(Text.Trim(), number) Then
                Value = number
            End If
            _syncing = False
        End Sub

    End Class

End Namespace
