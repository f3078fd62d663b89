' Stand-in for the Extended WPF Toolkit's DateTimeFormat: the display formats a DateTimePicker
' accepts in its Format property (the program's XAML uses ShortDate).

Namespace Xceed.Wpf.Toolkit

    Public Enum DateTimeFormat
        Custom
        FullDateTime
        LongDate
        LongTime
        ShortDate
        ShortTime
    End Enum

End Namespace
