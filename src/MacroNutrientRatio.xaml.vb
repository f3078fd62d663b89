' Code-behind for a WPF control that shows the calorie share of carbohydrate, protein, fat and
' alcohol as four progress bars with percentage labels, plus optional ratio markers. The four
' properties read and write the bars' values directly. UpdateGraph recomputes all four bars from
' gram amounts each time it is called.
Imports System.Windows

Public Class MacroNutrientRatio
    ''' <summary>
    ''' Reads and writes progCarbs.Value with no conversion, so a later UpdateGraph call overwrites
    ''' a value set here.
    ''' </summary>
    Public Property CarbsProg As Double
        Get
            Return progCarbs.Value
        End Get
        Set(value As Double)
            progCarbs.Value = value
        End Set
    End Property

    Public Property ProteinProg As Double
        Get
            Return progProtein.Value
        End Get
        Set(value As Double)
            progProtein.Value = value
        End Set
    End Property


    Public Property FatProg As Double
        Get
            Return progFat.Value
        End Get
        Set(value As Double)
            progFat.Value = value
        End Set
    End Property


    Public Property AlcoholProg As Double
        Get
            Return progAlcohol.Value
        End Get
        Set(value As Double)
            progAlcohol.Value = value
        End Set
    End Property

    Public Sub UpdateGraph(gCarbs As Double, gProtein As Double, gFat As Double, gAlcohol As Double, Optional ratioCarbs As Double = 0, Optional ratioProtein As Double = 0, Optional ratioFat As Double = 0, Optional ratioAlcohol As Double = 0)
        ' Grams become calories at 4, 4, 9 and 7 per gram; e.g. 50 g carbs, 20 g protein and 10 g
        ' fat give 200 + 80 + 90 = 370.
        Dim total As Double = (gCarbs * 4) + (gProtein * 4) + (gFat * 9) + (gAlcohol * 7)

        ' With no calories, dividing by 1 gives 0% for every bar instead of NaN.
        If total = 0 Then total = 1

        ' Each share is rounded on its own, so the four shares may not add to exactly 100; e.g.
        ' 200/370*100 = 54.05 rounds to 54.
        Dim cals_c As Double = Math.Round((gCarbs * 4) / total * 100)
        Dim cals_p As Double = Math.Round((gProtein * 4) / total * 100)
        Dim cals_f As Double = Math.Round((gFat * 9) / total * 100)
        Dim cals_a As Double = Math.Round((gAlcohol * 7) / total * 100)

        progCarbs.Value = cals_c
        progProtein.Value = cals_p
        progFat.Value = cals_f
        progAlcohol.Value = cals_a

        lblPerCarbs.Content = cals_c & "%"
        lblPerProtein.Content = cals_p & "%"
        lblPerFat.Content = cals_f & "%"
        lblPerAlcohol.Content = cals_a & "%"

        '-- Compute ratio by distance in pixels.
        Me.ratioCarbs.Margin = New Thickness(((ratioCarbs / 100) * 72) + 1, 0, 0, 0)
        Me.ratioProtein.Margin = New Thickness(((ratioProtein / 100) * 72) + 1, 0, 0, 0)
        Me.ratioFat.Margin = New Thickness(((ratioFat / 100) * 72) + 1, 0, 0, 0)
        Me.ratioAlcohol.Margin = New Thickness(((ratioAlcohol / 100) * 72) + 1, 0, 0, 0)

        ' A ratio of 0, which is the default when it is omitted, hides its marker. Any other value
        ' shows it, e.g. ratio 50 sits at 50/100*72+1 = 37 px.
        If ratioCarbs = 0 Then
            Me.ratioCarbs.Visibility = Visibility.Hidden
        Else
            Me.ratioCarbs.Visibility = Visibility.Visible
        End If

        If ratioProtein = 0 Then
            Me.ratioProtein.Visibility = Visibility.Hidden
        Else
            Me.ratioProtein.Visibility = Visibility.Visible
        End If


        If ratioFat = 0 Then
            Me.ratioFat.Visibility = Visibility.Hidden
        Else
            Me.ratioFat.Visibility = Visibility.Visible
        End If

        If ratioAlcohol = 0 Then
            Me.ratioAlcohol.Visibility = Visibility.Hidden
        Else
            Me.ratioAlcohol.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Its signature matches a PropertyChangedCallback, and it shows the new value in a message
    ''' box.
    ''' </summary>
    Public Shared Sub OnPropCarbsPerChanged(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        MsgBox(e.NewValue)
    End Sub

End Class
