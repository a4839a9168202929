Imports ARDOP_Win1

''' <summary>
''' Each test drives the default Main instance through its button and answers the modal AddNoise
''' dialog from a timer, checking what the dialog shows when it opens and what Main holds after it
''' closes.
''' </summary>
Public Class AddNoiseTests

    <Fact>
    Public Sub AddNoiseKeepsItsSettingInTheMainWindow()
        Dim objMain As Main = ARDOP_Win1.My.MyProject.Forms.Main
        Dim blnEnabledAtOpen As Boolean, decStoNAtOpen As Decimal

        objMain.Show()
        Try
            ' The handler is queued before the click because PerformClick opens the dialog modally
            ' and does not return until the dialog closes.
            WhenShown(Of AddNoise)(Sub(dlgNoise)
                                       blnEnabledAtOpen = dlgNoise.chkEnableNoise.Checked
                                       dlgNoise.chkEnableNoise.Checked = True
                                       dlgNoise.nudStoN.Value = 10
                                       dlgNoise.Close()
                                   End Sub)
            objMain.btnAddNoise.PerformClick()
            Assert.False(blnEnabledAtOpen)
            Assert.Equal(10, objMain.intStoNdB)

            WhenShown(Of AddNoise)(Sub(dlgNoise)
                                       blnEnabledAtOpen = dlgNoise.chkEnableNoise.Checked
                                       decStoNAtOpen = dlgNoise.nudStoN.Value
                                       dlgNoise.chkEnableNoise.Checked = False
                                       dlgNoise.Close()
                                   End Sub)
            objMain.btnAddNoise.PerformClick()
            ' The dialog reopens with noise on and the 10 dB chosen before, so it reads its
            ' starting state back from Main.
            Assert.True(blnEnabledAtOpen)
            Assert.Equal(10D, decStoNAtOpen)
            ' Turning noise off sets intStoNdB to 100 rather than keeping the 10 dB still shown in
            ' the dialog.
            Assert.Equal(100, objMain.intStoNdB)
        Finally
            objMain.Close()
        End Try
    End Sub
End Class
