Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports WindowsApplication1
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    ' Runs the form's message loop on a thread of its own, as the program does, and calls onShown once the
    ' window is up. True when the loop has ended within a minute.
    Friend Shared Function RunForm(form As Form1, onShown As Action) As Boolean
        Dim loopThread As New Thread(Sub()
                                         AddHandler form.Shown, Sub() onShown()
                                         Application.Run(form)
                                     End Sub)
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.Start()
        Return loopThread.Join(60000)
    End Function

    <Fact>
    Public Sub StartShowsTheDradenoWindowAndHandsItselfToTheBrowser()
        Using form As New Form1()
            form.Show()
            Assert.Equal("Dradeno", form.Text)
            Assert.NotNull(form.Icon)
            Assert.Same(form, form.WebBrowser1.ObjectForScripting)
        End Using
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
        Using form As New Form1()
            Assert.True(RunForm(form, Sub() form.closeApp()))
        End Using
    End Sub

    <Fact>
    Public Sub RetryHidesTheButton()
        Using form As New Form1()
            form.Show()
            form.Button1.Visible = True
            form.Button1.PerformClick()
            Assert.False(form.Button1.Visible)
        End Using
    End Sub
End Class
