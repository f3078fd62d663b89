Public Class TrialVersionTests
    Inherits EmptyDataFolderTest

    <Fact>
    Public Sub ActivationIDIsTheSameSixCharactersOnEveryCall()
        Dim strID As String = TrialVersion.GetActivationID()
        Assert.Equal(6, strID.Length)
        ' Compared without printing: the ID is not shown in the test output.
        Assert.True(strID = TrialVersion.GetActivationID())
    End Sub

    ''' <summary>
    ''' With no activation code the program runs as a trial of 30 days from the first run, and a
    ''' last run after today (the clock set back) leaves no days.
    ''' </summary>
    <Fact>
    Public Sub TrialCountsThirtyDaysFromTheFirstRun()
        Data_Plans.Initialize()
        belsavex.My.Settings.FirstRun = Date.Today.AddDays(-10).ToBinary
        belsavex.My.Settings.LastRun = Date.Today.AddDays(-1).ToBinary
        TrialVersion.CheckTrial()
        Assert.True(TrialVersion.IsTrial)
        Assert.Equal(20, TrialVersion.DaysLeft)
        Assert.Equal(Date.Today, DateTime.FromBinary(belsavex.My.Settings.LastRun))

        belsavex.My.Settings.FirstRun = Date.Today.AddDays(-40).ToBinary
        TrialVersion.CheckTrial()
        Assert.Equal(0, TrialVersion.DaysLeft)

        belsavex.My.Settings.FirstRun = Date.Today.ToBinary
        belsavex.My.Settings.LastRun = Date.Today.AddDays(1).ToBinary
        TrialVersion.CheckTrial()
        Assert.True(TrialVersion.IsTrial)
        Assert.Equal(0, TrialVersion.DaysLeft)
    End Sub

End Class
