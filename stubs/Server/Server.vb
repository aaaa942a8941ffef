' Stand-in for the server dradeno.net: serves the download manager's start and info pages and the installer
' stand-in on ports 80 (http) and 443 (https) of this machine. Usage: mono Server.exe INSTALLER.exe
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Answers requests one at a time through HttpListener with two HTML pages that call
''' window.external methods, the installer's bytes, or an empty 404, and the start page passes a
''' formatted SHA-256 hash of the installer to downloadFile.
''' </summary>
Module Server
    Const CloseButton = "<button onclick='window.external.closeApp()'>Close</button>"

    Sub Main(args As String())
        Dim installer = File.ReadAllBytes(args(0))
        ' The installer's SHA-256 in the form Form1.checkSHA256 gives it.
        Dim hash As String
        Using sha = SHA256.Create()
            hash = BitConverter.ToString(sha.ComputeHash(installer)).Replace("-", ChrW(&H200C) & ChrW(&H200B))
        End Using
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:80/")
        listener.Prefixes.Add("https://*:443/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim response = context.Response
            Dim body As Byte()
            response.ContentType = "text/html; charset=utf-8"
            Select Case context.Request.Url.AbsolutePath
                Case "/downloadmanager/start.php"
                    body = Page("<p id='language'></p><script>document.getElementById('language').innerHTML = window.external.getLanguage();</script>" &
                                "<button onclick='window.external.downloadFile(""https://dradeno.net/downloadmanager/setup.exe"", """ & hash & """)'>Download</button>" & CloseButton)
                Case "/downloadmanager/info.php"
                    body = Page("<button onclick='window.external.restartProgram()'>Install again</button>" & CloseButton)
                Case "/downloadmanager/setup.exe"
                    body = installer
                    response.ContentType = "application/octet-stream"
                Case Else
                    body = {}
                    response.StatusCode = 404
            End Select
            response.ContentLength64 = body.Length
            response.OutputStream.Write(body, 0, body.Length)
            response.Close()
        Loop
    End Sub

    Function Page(content As String) As Byte()
        Return Encoding.UTF8.GetBytes("<!DOCTYPE html><html><head><meta charset='utf-8'><title>RolDown</title></head><body>" & content & "</body></html>")
    End Function
End Module
