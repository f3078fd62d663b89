Public Class TrialVersionTests

    <Fact>
    Public Sub ActivationIDIsTheSameSixCharactersOnEveryCall()
        Dim strID As String = TrialVersion.GetActivationID()
        Assert.Equal(6, strID.Length)
        Assert.Equal(strID, TrialVersion.GetActivationID())
    End Sub

End Class
