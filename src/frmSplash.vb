Imports System.Threading
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Public Class frmSplash

    Dim WithEvents frmSplashX As New Form
    Dim WithEvents wbSplash As New WebBrowser
    Dim WithEvents bwFadeIn As New BackgroundWorker
    Dim WithEvents bwFadeOut As New BackgroundWorker

    Sub New()
        MyBase.New
        InitializeComponent()
        Me.SuspendLayout()
        Me.TopLevel = True
        Me.DoubleBuffered = True
        ' Black pixels of this form are drawn see-through. The black backdrop window then shows
        ' behind them.
        Me.TransparencyKey = Color.Black
        Me.Opacity = 0.0
        Me.Size = New Size(600, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AutoScaleMode = AutoScaleMode.None
        ' Manual replaces the CenterScreen set above, so Left and Top decide the position. On a
        ' 1920x1080 screen: Left = 960 - 300 = 660, Top = 540 - 300 = 240.
        Me.StartPosition = FormStartPosition.Manual
        Me.Left = CInt(Screen.PrimaryScreen.Bounds.Width / 2) - CInt(Me.Width / 2)
        Me.Top = CInt(Screen.PrimaryScreen.Bounds.Height / 2) - CInt(Me.Height / 2)
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = True
        Me.Icon = My.Resources.icoFLO
        Me.Text = "Update"
        Me.Enabled = False
        Me.CausesValidation = False
        Me.ResumeLayout()
    End Sub

    Private Sub frmSplash_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            REM Background worker settings
            bwFadeIn.WorkerReportsProgress = True
            bwFadeOut.WorkerReportsProgress = True

            REM Base form settings
            frmSplashX.TopMost = True
            frmSplashX.TopLevel = True
            frmSplashX.BackColor = Color.Black
            frmSplashX.Opacity = 0.0
            frmSplashX.Size = New Size(600, 600)
            frmSplashX.AutoScaleMode = AutoScaleMode.None
            frmSplashX.StartPosition = FormStartPosition.CenterScreen
            frmSplashX.AutoScaleMode = AutoScaleMode.None
            frmSplashX.StartPosition = FormStartPosition.Manual
            ' Uses Me.Width and Me.Height, not its own size. Both forms are 600x600, so the
            ' backdrop sits exactly behind the splash.
            frmSplashX.Left = CInt(Screen.PrimaryScreen.Bounds.Width / 2) - CInt(Me.Width / 2)
            frmSplashX.Top = CInt(Screen.PrimaryScreen.Bounds.Height / 2) - CInt(Me.Height / 2)
            frmSplashX.FormBorderStyle = FormBorderStyle.None
            frmSplashX.ShowInTaskbar = False
            frmSplashX.Icon = My.Resources.icoFLO
            frmSplashX.Text = ""
            frmSplashX.Enabled = False
            frmSplashX.CausesValidation = False
            frmSplashX.Show()

            REM Check and create data directory
            If Not IO.Directory.Exists(sysDataDir) Then
                ' CreateDirectory also creates any missing parent folders in the path.
                IO.Directory.CreateDirectory(sysDataDir)
            End If

            REM Video check
            If Not IO.File.Exists(sysDataDir & "vidSplash") Then
                IO.File.WriteAllBytes(sysDataDir & "vidSplash", My.Resources.vidSplash)
            Else
                Dim vidSize As New IO.FileInfo(sysDataDir & "vidSplash")
                ' Any existing file whose length is not exactly 3124203 bytes is rewritten from
                ' the resource. Only the length is compared, so different content of the same size
                ' is kept.
                If Not vidSize.Length = 3124203 Then
                    IO.File.WriteAllBytes(sysDataDir & "vidSplash", My.Resources.vidSplash)
                End If
            End If

            REM Image check
            If Not IO.File.Exists(sysDataDir & "imgSplash") Then
                IO.File.WriteAllBytes(sysDataDir & "imgSplash", My.Resources.imgSplash)
            Else
                Dim imgSize As New IO.FileInfo(sysDataDir & "imgSplash")
                ' Same length-only check as the video, with 98986 bytes.
                If Not imgSize.Length = 98986 Then
                    IO.File.WriteAllBytes(sysDataDir & "imgSplash", My.Resources.imgSplash)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmSplash_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            REM Webbrowser settings
            wbSplash.Dock = DockStyle.Fill
            wbSplash.ScrollBarsEnabled = False
            wbSplash.IsWebBrowserContextMenuEnabled = False
            ' Loading about:blank gives the control a document. Navigation is asynchronous, so
            ' the page is set as DocumentText below, which fills the document once it has loaded.
            wbSplash.Navigate("about:blank")

            REM Build webpage body
            Dim wpBody As String = "<!DOCTYPE HTML><html><head></head><body style=""background-color:black;"">"

            REM Base container
            wpBody &= "<div style='position:fixed;left:0px;top:0px;height:600px;width:600px;z-index:100;background-color:black;'>"

            REM Video 
            wpBody &= "<video id=""swag"" loop=""loop"" autoplay=""autoplay"" style=""position:absolute;left:-1400px;top:-500px;z-index:1;opacity:1.00;width:4000px;height:3000px;background-color:black;"">"
            ' sysDataDir ends with a backslash, so the file name is appended directly.
            wpBody &= "<source src='" & sysDataDir & "vidSplash' type='video/mp4' /></video>"

            REM Tout
            wpBody &= "<img src='" & sysDataDir & "imgSplash' style='position:absolute;left:0px;top:0px;height:600px;width:600px;z-index:10;opacity:1.00;' />"

            REM Cap
            wpBody &= "<script type='text/javascript'>document.getElementById('swag').defaultPlaybackRate=1.00;</script>"
            wpBody &= "</div></body></html>"

            REM Write and assign
            wbSplash.DocumentText = wpBody
            ' The browser is added only after its page is set.
            Me.Controls.Add(wbSplash)
            bwFadeIn.RunWorkerAsync()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeIn_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwFadeIn.DoWork
        Try
            ' 50 steps of 0.02 take opacity from 0 to 1. Sleep(1) is only a minimum, so the real
            ' duration depends on the system timer resolution.
            For i = 0 To 49
                bwFadeIn.ReportProgress(0)
                Thread.Sleep(1)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeIn_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bwFadeIn.ProgressChanged
        Try
            ' ProgressChanged is raised on the thread that started the worker, which is the UI
            ' thread here, so both forms can be updated.
            Me.Opacity += 0.02
            frmSplashX.Opacity += 0.02
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeIn_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwFadeIn.RunWorkerCompleted

    End Sub

    ''' <summary>
    ''' When the backdrop gets focus, the splash is kept on top so it stays above the backdrop.
    ''' </summary>
    Private Sub frmSplashX_Activated(sender As Object, e As EventArgs) Handles frmSplashX.Activated
        Try
            Me.TopMost = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmSplash_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is cancelled while the backdrop is open, so both windows fade out first; the
            ' end of the fade-out closes the backdrop, then the splash. If the worker is already
            ' busy, RunWorkerAsync throws and the Try swallows it.
            If frmSplashX.Visible Then
                e.Cancel = True
                bwFadeOut.RunWorkerAsync()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeOut_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwFadeOut.DoWork
        Try
            For i = 0 To 49
                bwFadeOut.ReportProgress(0)
                Thread.Sleep(1)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeOut_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bwFadeOut.ProgressChanged
        Try
            Me.Opacity -= 0.02
            frmSplashX.Opacity -= 0.02
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bwFadeOut_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwFadeOut.RunWorkerCompleted
        ' The backdrop window, then the splash, are closed only once the fade-out loop has finished.
        frmSplashX.Close()
        Me.Close()
    End Sub

End Class

REM Easy glass
Module sysSplash
    REM Code for glass ------------------------
    REM ------ Glass code ------

    Friend Declare Auto Function SetWindowCompositionAttribute Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef data As WindowCompositionAttributeData) As Integer

    ''' <summary>
    ''' Field order sets the marshalled layout, so fields must not be reordered.
    ''' </summary>
    Friend Structure AccentPolicy
        Public AccentState As AccentState
        Public AccentFlags As Integer
        Public GradientColor As Integer
        Public AnimationId As Integer
    End Structure

    Friend Enum AccentState
        ACCENT_DISABLED = 0
        ACCENT_ENABLE_GRADIENT = 1
        ACCENT_ENABLE_TRANSPARENTGRADIENT = 2
        ACCENT_ENABLE_BLURBEHIND = 3
        ACCENT_INVALID_STATE = 4
    End Enum

    Friend Enum WindowCompositionAttribute
        WCA_ACCENT_POLICY = 19
    End Enum

    Friend Structure WindowCompositionAttributeData
        Public Attribute As WindowCompositionAttribute
        Public Data As IntPtr
        Public SizeOfData As Integer
    End Structure

    REM Application file data directory
    Friend ReadOnly sysDataDir As String = String.Concat(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "\VALTEFEN\FLO\Data\")

    Friend Sub guiSwagGlass(ByRef frm As Form)
        Try
            REM Only fire if the windows major version = 6
            If Environment.OSVersion.Version.Major = 6 Then
                REM Set form background color and transparency color to black for masking
                frm.BackColor = Color.Black
                ' Black masking applies to every minor version 6 window. Only minor 0 and 1 change
                ' BackColor afterwards.
                frm.TransparencyKey = Color.Black

                REM Get the OS minor version
                Dim sysFormStyle As Integer = Environment.OSVersion.Version.Minor

                REM Windows 7 doesnt like the blur-behind so we default to a nice milkish white for it
                REM Windows 8 gets the blur-behind
                Select Case sysFormStyle
                    ' WhiteSmoke no longer matches the black TransparencyKey, so the background is
                    ' drawn opaque. Minor versions other than 0, 1 and 2 keep the black,
                    ' see-through background.
                    Case 0, 1
                        REM Default the colorings for all below win8
                        frm.BackColor = Color.WhiteSmoke

                    REM Windows 8
                    Case 2
                        REM Create accent policy structure
                        Dim accent As New AccentPolicy

                        REM Structure size
                        Dim accentStructSize As Integer = Marshal.SizeOf(accent)

                        REM Set its state to blur
                        accent.AccentState = AccentState.ACCENT_ENABLE_BLURBEHIND

                        REM Allocate data to memory
                        Dim accentPtr As IntPtr = Marshal.AllocHGlobal(accentStructSize)

                        REM Marshal the structure to the allocated memory
                        Marshal.StructureToPtr(accent, accentPtr, True)

                        REM Pass it right on up and set the window attribute to the data
                        Dim data As New WindowCompositionAttributeData
                        data.Attribute = WindowCompositionAttribute.WCA_ACCENT_POLICY
                        ' SizeOfData must equal the size used for AllocHGlobal and StructureToPtr.
                        data.SizeOfData = accentStructSize
                        data.Data = accentPtr

                        REM Set window composition attributes for handle and address of data
                        SetWindowCompositionAttribute(frm.Handle, data)

                        REM Free the memory
                        Marshal.FreeHGlobal(accentPtr)
                End Select
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message & Ex.Data.ToString & Ex.StackTrace)
        End Try
    End Sub

End Module
