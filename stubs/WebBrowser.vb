REM Stand-in for the WebBrowser's page engine, which Mono lacks: its Navigate loads no page, so its
REM Document stays Nothing, and its DocumentText keeps nothing. Compiled only where the build is
REM not on Windows, where it takes the place of System.Windows.Forms.WebBrowser in frmSplash. It
REM keeps the page that is set as DocumentText and draws and plays nothing.
Public Class WebBrowser
    Inherits System.Windows.Forms.WebBrowser

    Public Shadows Property DocumentText As String

End Class
