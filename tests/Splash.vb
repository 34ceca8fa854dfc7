''' <summary>
''' What the tests share: the data folder, the program's resources and an event pump.
''' </summary>
Module Splash

    ' Where frmSplash_Load unpacks the media: <ApplicationData>\VALTEFEN\FLO\Data\
    Friend ReadOnly DataDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VALTEFEN\FLO\Data\"

    Friend Function Resource(name As String) As Byte()
        Return CType(New Resources.ResourceManager("floSplash.Resources", GetType(frmSplash).Assembly).GetObject(name), Byte())
    End Function

    Friend Sub PumpUntil(done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(30)
        While Not done() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>
    ''' Shows a new splash as the program does, so that its Load and Shown run, and returns its
    ''' backdrop: the other open form.
    ''' </summary>
    Friend Function ShowSplash(splash As frmSplash) As Form
        splash.Show()
        Application.DoEvents()
        Return Application.OpenForms.Cast(Of Form).Single(Function(form) form IsNot splash)
    End Function

    Friend Sub DisposeForms()
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
    End Sub

End Module
