''' <summary>
''' Checks that clicking the ribbon's btnShowHide toggles the application's document action task
''' pane, which starts hidden, and that the button label ends with (Hide) while the pane is shown
''' and (Show) while it is hidden.
''' </summary>
Public Class DocumentActionTests

    <Fact>
    Public Sub ShowHideFlipsThePaneAndTheLabel()
        Using t As New TestHost()
            Assert.False(t.Host.Application.DisplayDocumentActionTaskPane)
            t.Click("btnShowHide")
            Assert.True(t.Host.Application.DisplayDocumentActionTaskPane)
            Assert.EndsWith("(Hide)", t.Ribbon.btnShowHide.Label)
            t.Click("btnShowHide")
            Assert.False(t.Host.Application.DisplayDocumentActionTaskPane)
            Assert.EndsWith("(Show)", t.Ribbon.btnShowHide.Label)
        End Using
    End Sub

End Class
