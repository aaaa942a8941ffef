Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports WindowsApplication1
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    ' Under Mono a download's completion does not reach a window on a thread other than the first that ran one, so
    ' all windows of the tests run on this one thread, one after the other, as the program runs its window on its
    ' main thread.
    Private Shared ReadOnly WindowRuns As New BlockingCollection(Of Action)

    Shared Sub New()
        Dim windowThread As New Thread(Sub()
                                           For Each run In WindowRuns.GetConsumingEnumerable()
                                               run()
                                           Next
                                       End Sub)
        windowThread.IsBackground = True
        windowThread.SetApartmentState(ApartmentState.STA)
        windowThread.Start()
    End Sub

    ' Makes a Form1, runs its message loop and calls onShown once the window is up. Returns the form when the loop
    ' has ended within a minute, else Nothing.
    Private Shared Function RunForm(onShown As Action(Of Form1)) As Form1
        Dim form As Form1 = Nothing
        Dim ended As New ManualResetEventSlim()
        WindowRuns.Add(Sub()
                           form = New Form1()
                           AddHandler form.Shown, Sub() onShown(form)
                           Application.Run(form)
                           ended.Set()
                       End Sub)
        Return If(ended.Wait(60000), form, Nothing)
    End Function

    ' The URL and hash that the start page of the server stand-in hands to downloadFile.
    Private Shared Function PageDownloadCall() As Match
        Dim page = New Net.WebClient() With {.Encoding = Encoding.UTF8}.DownloadString("https://dradeno.net/downloadmanager/start.php")
        Return Regex.Match(page, "downloadFile\(""([^""]*)"", ""([^""]*)""\)")
    End Function

    <Fact>
    Public Sub StartShowsTheDradenoWindowAndHandsItselfToTheBrowser()
        Dim scripting As Object = Nothing
        Dim started = RunForm(Sub(form)
                                  scripting = form.WebBrowser1.ObjectForScripting
                                  form.Close()
                              End Sub)
        Assert.Equal("Dradeno", started.Text)
        Assert.NotNull(started.Icon)
        Assert.Same(started, scripting)
    End Sub

    <Fact>
    Public Sub GetLanguageAnswersTheThreeLetterNameOfTheUICulture()
        Dim before = CultureInfo.CurrentUICulture
        Try
            CultureInfo.CurrentUICulture = New CultureInfo("de-DE")
            Using form As New Form1()
                Assert.Equal("deu", form.getLanguage())
            End Using
        Finally
            CultureInfo.CurrentUICulture = before
        End Try
    End Sub

    <Fact>
    Public Sub CloseAppEndsTheMessageLoop()
        Assert.NotNull(RunForm(Sub(form) form.closeApp()))
    End Sub

    <Fact>
    Public Sub RetryHidesTheButton()
        Dim hidden = False
        Assert.NotNull(RunForm(Sub(form)
                                   form.Button1.Visible = True
                                   form.Button1.PerformClick()
                                   hidden = Not form.Button1.Visible
                                   form.Close()
                               End Sub))
        Assert.True(hidden)
    End Sub

    <Fact>
    Public Sub DownloadFileDownloadsChecksAndRunsTheInstallerThenEnds()
        Dim pageCall = PageDownloadCall()
        Dim setup = Path.GetTempPath() & "setup.exe"
        File.Delete(setup)
        Environment.SetEnvironmentVariable("SETUP_EXIT_CODE", "0")
        Dim ended = RunForm(Sub(form) form.downloadFile(pageCall.Groups(1).Value, pageCall.Groups(2).Value))
        Assert.NotNull(ended)
        Assert.Equal(100, ended.ProgressBar1.Value)
        Assert.Equal(New Net.WebClient().DownloadData(pageCall.Groups(1).Value), File.ReadAllBytes(setup))
    End Sub

    <Fact>
    Public Sub AFailedInstallBringsTheWindowBackAndRestartProgramRunsItAgain()
        Dim pageCall = PageDownloadCall()
        Dim cameBack = False
        Environment.SetEnvironmentVariable("SETUP_EXIT_CODE", "1")
        Assert.NotNull(RunForm(Sub(form)
                                   ' Runs after Form1's own Tick handler: once that has stopped the timer, the install has failed.
                                   AddHandler form.Timer1.Tick, Sub()
                                                                    If cameBack OrElse form.Timer1.Enabled Then Return
                                                                    cameBack = form.Opacity = 1 AndAlso form.ShowInTaskbar
                                                                    Environment.SetEnvironmentVariable("SETUP_EXIT_CODE", "0")
                                                                    form.restartProgram()
                                                                End Sub
                                   form.downloadFile(pageCall.Groups(1).Value, pageCall.Groups(2).Value)
                               End Sub))
        Assert.True(cameBack)
    End Sub

    <Fact>
    Public Sub RestartProgramBeforeAFailedInstallDoesNothing()
        Dim ran = True
        Assert.NotNull(RunForm(Sub(form)
                                   form.restartProgram()
                                   ran = form.Timer1.Enabled
                                   form.Close()
                               End Sub))
        Assert.False(ran)
    End Sub
End Class
