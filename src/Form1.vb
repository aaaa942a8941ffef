Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Globalization
''' <summary>
''' ComVisible lets script in the page loaded into WebBrowser1 call this form's public members
''' through ObjectForScripting.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(True), _
System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public Class Form1
    ''' <summary>
    ''' One-shot navigation permit: set True before each intended Navigate and consumed by
    ''' StopNavigation on the next Navigating event, so any later navigation started from the page
    ''' is cancelled.
    ''' </summary>
    Private AllowNavigation = True
    ''' <summary>
    ''' Becomes True only after a launched file exits with a nonzero code, and gates restartProgram.
    ''' </summary>
    Private AllowRestart = False
    Dim FileLocation As String
    Dim FileHash As String
    ''' <summary>
    ''' Shared between Process1_Exited and Timer1_Tick: -1 while the launched process runs, 0 after
    ''' exit code 0, 1 after any other exit code.
    ''' </summary>
    Dim Status = -1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Exposes downloadFile, getLanguage, closeApp and restartProgram to script in the loaded
        ' page.
        WebBrowser1.ObjectForScripting = Me
        AllowNavigation = True
        ' The appended millisecond value varies the query string between requests.
        WebBrowser1.Navigate("http://dradeno.net/downloadmanager/start.php?" & DateTime.Now.Millisecond)
    End Sub
    ''' <summary>
    ''' Called from page script: hides the browser, shows progress, stores the expected hash, picks
    ''' a temp path and downloads asynchronously only for the https scheme on the dradeno.net host,
    ''' otherwise restarting the application.
    ''' </summary>
    Public Sub downloadFile(ByVal URL As String, ByVal Hash As String)
        WebBrowser1.Visible = False
        ProgressBar1.Visible = True
        AllowNavigation = True
        WebBrowser1.Navigate("http://dradeno.net/downloadmanager/info.php?" & DateTime.Now.Millisecond)
        FileHash = Hash
        Dim uriInfo As Uri = New Uri(URL)
        If uriInfo.AbsolutePath().EndsWith(".exe") Then
            FileLocation = Path.GetTempPath() + Path.GetFileName(uriInfo.AbsolutePath())
        Else
            FileLocation = Path.GetTempPath() + "installer.exe"
        End If
        If uriInfo.Host = "dradeno.net" And uriInfo.Scheme = "https" Then
            Dim Client As New WebClient()
            AddHandler Client.DownloadProgressChanged, AddressOf Me.client_ProgressChanged
            AddHandler Client.DownloadFileCompleted, AddressOf Me.client_DownloadCompleted
            ' Timeout in milliseconds, applied per request by the subclass in WebClient.vb.
            Client.setTimeout = 10000
            Client.DownloadFileAsync(New Uri(URL), FileLocation)
        Else
            MsgBox(uriInfo.Host & ": Unknown download host or scheme.", MsgBoxStyle.Critical, "Error")
            Application.Restart()
        End If

    End Sub
    Private Sub client_ProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
        ' Example: 512 of 2048 bytes gives 25.0, truncated to 25; the bar is only updated when the
        ' server reported a positive total length.
        Dim Percentage As Double = e.BytesReceived / e.TotalBytesToReceive * 100
        If e.TotalBytesToReceive > 0 Then ProgressBar1.Value = CInt(Math.Truncate(Percentage))
    End Sub
    ''' <summary>
    ''' Runs the file only with no error, no cancellation and a matching hash; each failure shows a
    ''' message and restarts the application.
    ''' </summary>
    Private Sub client_DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
        If IsNothing(e.Error) And Not e.Cancelled Then
            ' Plain string comparison, so the page-supplied hash must use exactly the format
            ' checkSHA256 produces.
            If checkSHA256(FileLocation) = FileHash Then
                WebBrowser1.Visible = True
                ProgressBar1.Visible = False
                Try
                    Dim Process1 As New Process()
                    Process1.StartInfo.FileName = FileLocation
                    Process1.EnableRaisingEvents = True
                    AddHandler Process1.Exited, AddressOf Process1_Exited
                    Process1.Start()
                    ' Hides the form rather than closing it so Timer1 keeps polling Status until
                    ' the launched process exits.
                    Me.Opacity = 0
                    Me.ShowInTaskbar = False
                    Status = -1
                    Timer1.Start()
                Catch ex As Exception
                    MsgBox("File execution failed: " & ex.Message, MsgBoxStyle.Critical, "Error")
                    Application.Restart()
                End Try
            Else
                MsgBox("File verification failed", MsgBoxStyle.Critical, "Error")
                Application.Restart()
            End If
        ElseIf IsNothing(e.Error) Then
            MsgBox("Download canceled", MsgBoxStyle.Critical, "Error")
            Application.Restart()
        Else
            MsgBox(e.Error.Message, MsgBoxStyle.Critical, "Error")
            Application.Restart()
        End If
    End Sub
    ''' <summary>
    ''' Hashes the file and formats the result as BitConverter hex pairs, with each dash replaced by
    ''' a two-character separator; any exception, such as a missing or locked file, returns an empty
    ''' string.
    ''' </summary>
    Private Function checkSHA256(ByVal filename As String) As String
        Try
            Using hash As SHA256 = SHA256.Create()
                Using stream = File.OpenRead(filename)
                    Return BitConverter.ToString(hash.ComputeHash(stream)).Replace("-", ChrW(&H200C) & ChrW(&H200B))
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Three-letter ISO code of the current UI culture, for example "eng".
    ''' </summary>
    Public Function getLanguage()
        Return CultureInfo.CurrentUICulture.ThreeLetterISOLanguageName
    End Function
    ''' <summary>
    ''' Lets exactly one navigation through after AllowNavigation is set, then cancels all others
    ''' until it is set again.
    ''' </summary>
    Private Sub StopNavigation(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        If AllowNavigation = False Then
            e.Cancel = True
        Else
            AllowNavigation = False
        End If
    End Sub
    Public Sub closeApp()
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Relaunches the downloaded file after re-checking its hash, only once a previous run exited
    ''' nonzero; unlike the download path, failures show a message without restarting.
    ''' </summary>
    Public Sub restartProgram()
        If AllowRestart = True Then
            If checkSHA256(FileLocation) = FileHash Then
                Try
                    Dim Process1 As New Process()
                    Process1.StartInfo.FileName = FileLocation
                    Process1.EnableRaisingEvents = True
                    AddHandler Process1.Exited, AddressOf Process1_Exited
                    Process1.Start()
                    Me.Opacity = 0
                    Me.ShowInTaskbar = False
                    Status = -1
                    Timer1.Start()
                Catch ex As Exception
                    MsgBox("File execution failed: " & ex.Message, MsgBoxStyle.Critical, "Error")
                End Try
            Else
                MsgBox("File verification failed", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub
    ''' <summary>
    ''' A loaded page not titled RolDown (other than about:blank) hides the browser and shows
    ''' Button1 to reload the start page; a RolDown page reappears only when both browser and
    ''' progress bar are hidden.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(sender As System.Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        If WebBrowser1.DocumentTitle <> "RolDown" Then
            If WebBrowser1.Url.ToString <> "about:blank" Then
                WebBrowser1.Visible = False
                Button1.Visible = True
            End If
        Else
            If WebBrowser1.Visible = False And ProgressBar1.Visible = False Then
                WebBrowser1.Visible = True
                Button1.Visible = False
            End If
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        AllowNavigation = True
        Button1.Visible = False
        WebBrowser1.Navigate("https://dradeno.net/downloadmanager/start.php?" & DateTime.Now.Millisecond)
    End Sub
    ''' <summary>
    ''' Only records the outcome; the form is changed later in Timer1_Tick.
    ''' </summary>
    Private Sub Process1_Exited(sender As Object, e As EventArgs)
        If sender.ExitCode = 0 Then
            Status = 0
        Else
            Status = 1
        End If
    End Sub
    ''' <summary>
    ''' Waits for Status to leave -1: exit code 0 ends the application, any other code shows the
    ''' form again and enables restartProgram.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Not Status = -1 Then
            Timer1.Stop()
            If Status = 0 Then Application.Exit()
            If Status = 1 Then
                AllowRestart = True
                Me.Opacity = 1
                Me.ShowInTaskbar = True
            End If
        End If
    End Sub
End Class
