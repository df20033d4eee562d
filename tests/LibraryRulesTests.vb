Public Class LibraryRulesTests

    <Fact>
    Public Sub UserActivityCodeRoundTripsListedKindsOnly()
        Dim act As New UserActivity(UserActivity.ActivityType.PickCompleteSO, 7, "SO1")
        Assert.Equal("PickCompleteSO", act.ActTypeAsCode)
        Dim back As New UserActivity()
        back.SetActType(act.ActTypeAsCode)
        Assert.Equal(UserActivity.ActivityType.PickCompleteSO, back.Activity)
        back.SetActType(Nothing)
        Assert.Equal(UserActivity.ActivityType.Unknown, back.Activity)
    End Sub

End Class
