''' <summary>
''' Checks that the splash program unpacks its two media resources into the data folder. The first
''' test runs floSplash.exe under mono as its own process, with XDG_CONFIG_HOME set to a new temp
''' folder so the files land in VALTEFEN/FLO/Data beneath it. The second shows frmSplash in-process
''' against DataDir and proves that Load decides by file length alone.
''' </summary>
Public Class StartTests

    <Fact>
    Sub StartShowsSplashAndUnpacksMedia()
        Dim config As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim data As String = IO.Path.Combine(config, "VALTEFEN", "FLO", "Data")
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "floSplash.exe") & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("XDG_CONFIG_HOME") = config
        ' MONO_IOMAP=all lets the backslash-separated data path resolve as folders on this file
        ' system.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Try
                PumpUntil(Function() IO.File.Exists(IO.Path.Combine(data, "vidSplash")) AndAlso IO.File.Exists(IO.Path.Combine(data, "imgSplash")))
                ' Files that exist may still be mid-write; the pause also checks that the program
                ' keeps running after unpacking.
                Threading.Thread.Sleep(1000)
                Assert.False(program.HasExited)
                Assert.Equal(Resource("vidSplash"), IO.File.ReadAllBytes(IO.Path.Combine(data, "vidSplash")))
                Assert.Equal(Resource("imgSplash"), IO.File.ReadAllBytes(IO.Path.Combine(data, "imgSplash")))
            Finally
                program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Sub LoadWritesMissingOrWrongLengthMediaAndKeepsExpectedLength()
        Dim vid As String = DataDir & "vidSplash"
        Dim img As String = DataDir & "imgSplash"

        ' A missing folder is created and both files are written.
        If IO.Directory.Exists(DataDir) Then IO.Directory.Delete(DataDir, True)
        ShowSplash(New frmSplash)
        DisposeForms()
        Assert.Equal(Resource("vidSplash"), IO.File.ReadAllBytes(vid))
        Assert.Equal(Resource("imgSplash"), IO.File.ReadAllBytes(img))

        ' A file of the expected length is kept, one of another length is rewritten.
        IO.File.WriteAllBytes(vid, New Byte(3124203 - 1) {})
        IO.File.WriteAllBytes(img, New Byte(4) {})
        ShowSplash(New frmSplash)
        DisposeForms()
        ' A zero-filled video of 3124203 bytes survives unchanged while the 5-byte image is
        ' replaced, so only a length mismatch triggers a rewrite.
        Assert.Equal(New Byte(3124203 - 1) {}, IO.File.ReadAllBytes(vid))
        Assert.Equal(Resource("imgSplash"), IO.File.ReadAllBytes(img))

        IO.File.WriteAllBytes(vid, New Byte(4) {})
        IO.File.WriteAllBytes(img, New Byte(98986 - 1) {})
        ShowSplash(New frmSplash)
        DisposeForms()
        Assert.Equal(Resource("vidSplash"), IO.File.ReadAllBytes(vid))
        Assert.Equal(New Byte(98986 - 1) {}, IO.File.ReadAllBytes(img))
    End Sub

End Class
