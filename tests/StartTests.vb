''' <summary>
''' Checks the menu state a fresh session shows, and that typing the commands of disabled items is
''' refused.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub InitializeLoadsTheLanguageAndTheMenuWithNoCurrentRun()
        Dim out As String = Typed("DUMP")
        Assert.Contains("ID_NewRun_MSG00118 ""New run"" enabled", out)
        Assert.Contains("ID_TapOff_MSG00105 ""Tap-off unit"" disabled", out)
        Assert.Contains("ID_Straight_MSG00103 ""Straight length"" disabled", out)
        Assert.Contains("TB_TapOff_MSG30105 ""Tap-off unit"" TAPOFFD", out)
        Assert.Contains("ID_Help_MSG00122 ""Help"" disabled", out)
        ' No run is current right after start-up.
        Assert.Equal("", CurrentRun(0))
    End Sub

    <Fact>
    Public Sub CommandsOfDisabledItemsAreRefused()
        Dim out As String = Typed("TAPOFF", "DEV", "DUMP")
        ' Splitting on the message text gives one more piece than there are matches, so an upper
        ' bound of 2 means the message appears exactly twice.
        Assert.Equal(2, UBound(Split(out, GetMsg(1910))))
        Assert.DoesNotContain("DIALOG", out)
        Assert.DoesNotContain("ENT ", out)
    End Sub
End Class
