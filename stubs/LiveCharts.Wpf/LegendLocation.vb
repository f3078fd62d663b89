' Stand-in for LiveCharts' LegendLocation: where a chart puts its legend (the program uses None).

Namespace LiveCharts

    Public Enum LegendLocation
        None
        Top
        Bottom
        Left
        Right
    End Enum

End Namespace
