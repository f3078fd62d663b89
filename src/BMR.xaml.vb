' Shows the explanation for one of three energy figures and highlights its panel. Set_Level picks
' the text from a 1-based array. For the chosen level it gives one of b1–b3 a bisque background
' and gray border and clears the other two. It also adjusts the edges of b4–b6 so the highlight
' joins the matching lower panel.
Imports System.Windows
Imports System.Windows.Media

Public Class BMR

    Sub Set_Level(intLevel As Integer)

        Dim br = New SolidColorBrush(Colors.Bisque)
        Dim br2 = New SolidColorBrush(Colors.Gray)
        ' Bounds are 0 to 3 and slot 0 stays Nothing, so level 0 blanks the text. Values outside
        ' 0–3 throw IndexOutOfRangeException before any styling changes.
        Dim arrDetails(3) As String
        arrDetails(1) = "Basal metabolic rate (BMR) is the amount of energy required to maintain the body's normal metabolic activity at rest. It is based on factors such as your age, gender, height and weight."
        arrDetails(2) = "Total Daily Energy Expenditure (TDEE) is the total number of calories you need each day to maintain your current boday weight. It is based on your BMR and your daily activity level."
        arrDetails(3) = "This is the recommended maximum daily calories to meet your diet plan goals. This is only a guideline and you should adjust this number accordingly."

        txtDetails.Text = arrDetails(intLevel)

        ' Each case rewrites all six borders, so the previous selection's styling is fully
        ' overwritten. Values other than 1–3 leave the styling as it was.
        Select Case intLevel
            Case 1
                b1.Background = br
                b2.Background = Nothing
                b3.Background = Nothing
                b1.BorderBrush = br2
                b2.BorderBrush = Nothing
                b3.BorderBrush = Nothing
                ' Thickness runs left, top, right, bottom. The partner of the selected level (b4
                ' for 1) gets a zero left edge, while the other two keep a 1-pixel one.
                b4.BorderThickness = New Thickness(0, 1, 1, 0)
                b5.BorderThickness = New Thickness(1, 0, 1, 0)
                b6.BorderThickness = New Thickness(1, 0, 1, 1)
            Case 2
                b1.Background = Nothing
                b2.Background = br
                b3.Background = Nothing
                b1.BorderBrush = Nothing
                b2.BorderBrush = br2
                b3.BorderBrush = Nothing
                b4.BorderThickness = New Thickness(1, 1, 1, 0)
                b5.BorderThickness = New Thickness(0, 0, 1, 0)
                b6.BorderThickness = New Thickness(1, 0, 1, 1)
            Case 3
                b1.Background = Nothing
                b2.Background = Nothing
                b3.Background = br
                b1.BorderBrush = Nothing
                b2.BorderBrush = Nothing
                b3.BorderBrush = br2
                b4.BorderThickness = New Thickness(1, 1, 1, 0)
                b5.BorderThickness = New Thickness(1, 0, 1, 0)
                b6.BorderThickness = New Thickness(0, 0, 1, 1)
        End Select
    End Sub

End Class
