Imports System.Net

''' <summary>
''' Extends System.Net.WebClient so each request gets a configurable timeout, defaulting to 10000
''' ms.
''' </summary>
Public Class WebClient
    Inherits System.Net.WebClient

    Private _TimeoutMS As Integer = 10000

    Public Sub New()
    End Sub

    Public Sub New(ByVal TimeoutMS As Integer)
        _TimeoutMS = TimeoutMS
    End Sub

    Public WriteOnly Property setTimeout() As Integer
        Set(ByVal value As Integer)
            _TimeoutMS = value
        End Set
    End Property

    Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
        Dim httpRequest As HttpWebRequest
        httpRequest = DirectCast(MyBase.GetWebRequest(address), HttpWebRequest)
        ' Zero keeps the request's own default timeout; DirectCast expects an HTTP or HTTPS
        ' address.
        If _TimeoutMS <> 0 Then
            httpRequest.Timeout = _TimeoutMS
        End If
        Return httpRequest
    End Function
End Class
