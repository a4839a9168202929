Public Class Main
    ''' <summary>
    ''' The S:N in dB of the noise added to what is transmitted; 100 means noise off.
    ''' </summary>
    Public intStoNdB As Integer = 100

    Private Sub btnAddNoise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNoise.Click
        Using dlgAddNoise As New AddNoise(Me)
            dlgAddNoise.ShowDialog()
        End Using
    End Sub
End Class
