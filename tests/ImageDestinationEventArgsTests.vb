''' <summary>
''' Pins the rules of clsMsPlugin.ImageDestinationEventArgs. The constructor strips one leading dot,
''' so "..png" becomes ".png", and it leaves HasChanged False. Setting Base64 or FilePath clears the
''' other, and any set, even Cancel to False, marks HasChanged, which StandInHost reads to decide
''' whether to rewrite an image's src.
''' </summary>
Public Class ImageDestinationEventArgsTests

    <Fact>
    Public Sub ConstructorStripsOneLeadingDotAndLeavesHasChangedFalse()
        Dim e As New clsMsPlugin.ImageDestinationEventArgs(2, 3, False, "..png", "", "a.png")
        Assert.Equal(".png", e.Extension)
        Assert.Equal("a.png", e.FilePath)
        Assert.False(e.HasChanged)
    End Sub

    <Fact>
    Public Sub Base64AndFilePathClearEachOtherAndEverySetMarksHasChanged()
        Dim e As New clsMsPlugin.ImageDestinationEventArgs(1, 0, True, "png", "", "a.png")
        e.Base64 = "AAAA"
        Assert.Equal("", e.FilePath)
        Assert.True(e.HasChanged)

        e = New clsMsPlugin.ImageDestinationEventArgs(1, 0, True, "png", "AAAA", "")
        e.FilePath = "b.png"
        Assert.Equal("", e.Base64)
        Assert.True(e.HasChanged)

        e = New clsMsPlugin.ImageDestinationEventArgs(1, 0, True, "png", "", "a.png")
        e.Cancel = False
        Assert.True(e.HasChanged)
    End Sub

End Class
