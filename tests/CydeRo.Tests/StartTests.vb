''' <summary>
''' Checks that the wizard's start depends on its argument. With DL the window stays on the main
''' page, each of the three links swaps it for its own page, and that page's cancel button swaps it
''' back, while CNCLButt finally hides the window. XL, like any other argument, leaves it hidden
''' once it is activated.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub WithDlTheMainPageStaysOpenEachLinkShowsItsPageAndCancelComesBack()
        Using wizard As New Wizard("DL")
            Dim main As TabPage = wizard.Find(Of TabPage)("ActivationMainPage")
            Assert.True(wizard.Window.Visible)
            Assert.True(main.Visible)
            For Each linkPageCancel As String() In {
                    New String() {"LinkLabel1", "OnlineActivationPage", "Button2"},
                    New String() {"LinkLabel2", "OfflineActivationPage", "Button10"},
                    New String() {"LinkLabel3", "EnterActivationCodePage", "Button8"}}
                Dim page As TabPage = wizard.Find(Of TabPage)(linkPageCancel(1))
                wizard.ClickLink(linkPageCancel(0))
                ' The page name is the assertion message, so a failure names the page that broke.
                Assert.True(page.Visible, linkPageCancel(1))
                Assert.False(main.Visible, linkPageCancel(1))
                wizard.Click(linkPageCancel(2))
                Assert.False(page.Visible, linkPageCancel(1))
                Assert.True(main.Visible, linkPageCancel(1))
            Next
            wizard.Click("CNCLButt")
            Assert.False(wizard.Window.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AnyOtherArgumentClosesTheWindow()
        Using wizard As New Wizard("XL")
            Assert.False(wizard.Window.Visible)
        End Using
    End Sub

End Class
