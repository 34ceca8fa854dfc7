REM Stand-in for the WebBrowser's page engine, which Mono lacks (its Document stays Nothing).
REM Compiled only where the build is not on Windows, where it takes the place of
REM System.Windows.Forms.WebBrowser in frmSplash. It keeps the page that is written to it and
REM draws and plays nothing.
Public Class WebBrowser
    Inherits Control

    Public Property ScrollBarsEnabled As Boolean
    Public Property IsWebBrowserContextMenuEnabled As Boolean
    Public ReadOnly Property Document As PageDocument

    ''' <summary>
    ''' The text written to the document.
    ''' </summary>
    Public ReadOnly Property DocumentText As String
        Get
            Return Me.Document?.Text
        End Get
    End Property

    ''' <summary>
    ''' Gives an empty document, as about:blank does. No page is fetched.
    ''' </summary>
    Public Sub Navigate(url As String)
        Me._Document = New PageDocument
    End Sub

    Public Class PageDocument
        Friend Text As String = ""

        Public Sub Write(html As String)
            Me.Text &= html
        End Sub
    End Class

End Class
