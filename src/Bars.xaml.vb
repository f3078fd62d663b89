' Draws up to eight clickable bars, r1–r8, as a level picker. BarsCount decides how many are
' visible when the control loads. BarsChecked is a dependency property whose change callback
' paints bars 1..N yellow and the rest white. Clicking a bar sets the value to that bar's number,
' or to one less if it is already the value, so the top bar can be toggled off.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class Bars
    Dim intBarsCount As Integer

    Public Property BarsCount() As Integer
        Set(ByVal value As Integer)
            intBarsCount = value
        End Set
        Get
            Return intBarsCount
        End Get
    End Property

    ''' <summary>
    ''' The callback runs on every change of the value, whether set from code or through the
    ''' property system.
    ''' </summary>
    Public Shared ReadOnly MyPropValue As DependencyProperty =
    DependencyProperty.Register("BarsChecked", GetType(Integer), GetType(Bars), New FrameworkPropertyMetadata(AddressOf Value_ChangedCallBack))

    Public Property BarsChecked() As Integer
        Get
            Return GetValue(MyPropValue)
        End Get

        Set(ByVal value As Integer)
            SetValue(MyPropValue, value)
        End Set
    End Property


    Private Shared Sub Value_ChangedCallBack(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ctlBars As Bars = d
        For i = 1 To e.NewValue
            ' Right(Str(i), 1) keeps the last character, dropping the leading space Str adds for
            ' positives, so i = 3 finds r3. This only works for single-digit names.
            ctlBars.FindName("r" & Right(Str(i), 1)).Fill = New SolidColorBrush(Colors.Yellow)
        Next
        ' For a new value of 3 this whitens r4 to r8. For 8 the loop doesn't run.
        For i = e.NewValue + 1 To 8
            ctlBars.FindName("r" & Right(Str(i), 1)).Fill = New SolidColorBrush(Colors.White)
        Next
    End Sub

    Private Sub r1_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r1.MouseDown
        Change_Bar(1)
    End Sub

    Private Sub r2_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r2.MouseDown
        Change_Bar(2)
    End Sub

    Private Sub r3_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r3.MouseDown
        Change_Bar(3)
    End Sub

    Private Sub r4_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r4.MouseDown
        Change_Bar(4)
    End Sub

    Private Sub r5_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r5.MouseDown
        Change_Bar(5)
    End Sub

    Private Sub r6_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r6.MouseDown
        Change_Bar(6)
    End Sub

    Private Sub r7_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r7.MouseDown
        Change_Bar(7)
    End Sub

    Private Sub r8_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles r8.MouseDown
        Change_Bar(8)
    End Sub

    Sub Change_Bar(intBar As Integer)
        ' Example: with 3 checked, clicking r3 gives 2 and clicking r5 gives 5. Clicking r1 when 1
        ' is checked gives 0, so every bar turns white.
        If BarsChecked = intBar Then
            BarsChecked = intBar - 1
        Else
            BarsChecked = intBar
        End If
    End Sub

    Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' This runs only on load, so BarsCount must be set before then. Changing it later doesn't
        ' alter which bars are visible.
        For i = 1 To intBarsCount
            Me.FindName("r" & Right(Str(i), 1)).Visibility = Visibility.Visible
        Next
        ' Hidden keeps the unused bars' layout space, unlike Collapsed.
        For i = intBarsCount + 1 To 8
            Me.FindName("r" & Right(Str(i), 1)).Visibility = Visibility.Hidden
        Next
    End Sub
End Class
