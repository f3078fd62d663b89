' Stand-in for the Extended WPF Toolkit's DateTimePicker: a WPF DatePicker whose nullable Value
' stays in step with the picked date and raises ValueChanged. There is no time part to pick;
' TimePickerVisibility is only held, and a time of day already in Value survives a new date.

Imports System.Windows
Imports System.Windows.Controls

Namespace Xceed.Wpf.Toolkit

    ''' <summary>
    ''' Unlike the toolkit's DateTimePicker, this class derives from the WPF DatePicker. It
    ''' therefore offers only date picking and the DatePicker's own text parsing.
    ''' </summary>
    Public Class DateTimePicker
        Inherits DatePicker

        ' Set while one of Value and SelectedDate is being copied to the other.
        Private _syncing As Boolean

#Region "Value"

        Public Shared ReadOnly ValueProperty As DependencyProperty =
            DependencyProperty.Register("Value", GetType(Nullable(Of DateTime)), GetType(DateTimePicker),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                                              AddressOf OnValuePropertyChanged))

        Public Property Value As Nullable(Of DateTime)
            Get
                Return CType(GetValue(ValueProperty), Nullable(Of DateTime))
            End Get
            Set(value As Nullable(Of DateTime))
                SetValue(ValueProperty, value)
            End Set
        End Property

        Private Shared Sub OnValuePropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim picker = CType(d, DateTimePicker)
            Dim newValue = CType(e.NewValue, Nullable(Of DateTime))

            If Not picker._syncing Then
                picker._syncing = True
                Try
                    picker.SelectedDate = newValue
                Finally
                    picker._syncing = False
                End Try
            End If

            picker.RaiseEvent(New RoutedPropertyChangedEventArgs(Of Object)(e.OldValue, e.NewValue, ValueChangedEvent))
        End Sub

        Protected Overrides Sub OnSelectedDateChanged(e As SelectionChangedEventArgs)
            MyBase.OnSelectedDateChanged(e)
            If _syncing Then Return

            Dim picked = SelectedDate
            Dim current = Value
            ' Picking a date keeps the time of day the value had.
            If picked.HasValue AndAlso current.HasValue Then picked = picked.Value.Date + current.Value.TimeOfDay
            If Nullable.Equals(picked, current) Then Return

            _syncing = True
            Try
                Value = picked
            Finally
                _syncing = False
            End Try
        End Sub

        Public Shared ReadOnly ValueChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("ValueChanged", RoutingStrategy.Bubble,
                GetType(RoutedPropertyChangedEventHandler(Of Object)), GetType(DateTimePicker))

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

#End Region

#Region "Format"

        ''' <summary>
        ''' The default is FullDateTime, as in the toolkit, but there FullDateTime displays the time
        ''' of day as well. Here every format other than LongDate shows only the short date.
        ''' </summary>
        Public Shared ReadOnly FormatProperty As DependencyProperty =
            DependencyProperty.Register("Format", GetType(DateTimeFormat), GetType(DateTimePicker),
                New FrameworkPropertyMetadata(DateTimeFormat.FullDateTime, AddressOf OnFormatPropertyChanged))

        ''' <summary>
        ''' LongDate shows the long date; every other format shows the short date.
        ''' </summary>
        Public Property Format As DateTimeFormat
            Get
                Return CType(GetValue(FormatProperty), DateTimeFormat)
            End Get
            Set(value As DateTimeFormat)
                SetValue(FormatProperty, value)
            End Set
        End Property

        Private Shared Sub OnFormatPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim picker = CType(d, DateTimePicker)
            If CType(e.NewValue, DateTimeFormat) = DateTimeFormat.LongDate Then
                picker.SelectedDateFormat = DatePickerFormat.Long
            Else
                picker.SelectedDateFormat = DatePickerFormat.Short
            End If
        End Sub

        Public Shared ReadOnly TimePickerVisibilityProperty As DependencyProperty =
            DependencyProperty.Register("TimePickerVisibility", GetType(Visibility), GetType(DateTimePicker),
                New FrameworkPropertyMetadata(Visibility.Visible))

        Public Property TimePickerVisibility As Visibility
            Get
                Return CType(GetValue(TimePickerVisibilityProperty), Visibility)
            End Get
            Set(value As Visibility)
                SetValue(TimePickerVisibilityProperty, value)
            End Set
        End Property

#End Region

    End Class

End Namespace
