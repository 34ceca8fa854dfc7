''' <summary>
''' Shows frmSplash through ShowSplash and pumps events until the fades finish. One test reads the
''' page held by its WebBrowser. The other closes the splash and expects the backdrop gone and both
''' windows at zero opacity.
''' </summary>
Public Class PageTests

    <Fact>
    Sub ShownWritesPageAndFadesInBothWindows()
        Dim splash As New frmSplash
        Try
            Dim backdrop As Form = ShowSplash(splash)
            ' PumpUntil gives up after 30 seconds without failing, so a fade that never finishes
            ' shows up in the opacity asserts below.
            PumpUntil(Function() splash.Opacity = 1 AndAlso backdrop.Opacity = 1)

            Dim browser As WebBrowser = splash.Controls.OfType(Of WebBrowser).Single()
            Assert.Equal(DockStyle.Fill, browser.Dock)
            Assert.Contains("loop=""loop"" autoplay=""autoplay""", browser.DocumentText)
            Assert.Contains("<source src='" & DataDir & "vidSplash' type='video/mp4' />", browser.DocumentText)
            Assert.Contains("<img src='" & DataDir & "imgSplash'", browser.DocumentText)
            Assert.Equal(1.0, splash.Opacity)
            Assert.Equal(1.0, backdrop.Opacity)
        Finally
            DisposeForms()
        End Try
    End Sub

    <Fact>
    Sub ClosingFadesOutThenClosesBackdropAndSplash()
        Dim splash As New frmSplash
        Dim backdrop As Form = ShowSplash(splash)
        PumpUntil(Function() backdrop.Opacity = 1)

        ' Under Mono a disabled form ignores Close (.NET closes it), so both windows are enabled
        ' before the splash's own Close.
        splash.Enabled = True
        backdrop.Enabled = True
        splash.Close()
        ' Close does not remove the splash at once; it stays open while the fade-out runs.
        Assert.Contains(splash, Application.OpenForms.Cast(Of Form))
        PumpUntil(Function() Not Application.OpenForms.Cast(Of Form).Contains(splash))

        Assert.DoesNotContain(backdrop, Application.OpenForms.Cast(Of Form))
        Assert.DoesNotContain(splash, Application.OpenForms.Cast(Of Form))
        Assert.Equal(0.0, backdrop.Opacity, 3)
        Assert.Equal(0.0, splash.Opacity, 3)
    End Sub

End Class
