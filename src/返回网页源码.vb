Imports System.Net
Imports System.Text
''' <summary>
''' Fetches a page with a plain GET. A failure throws, and the callers catch it.
''' </summary>
Public Class 返回网页源码
    Public Function DownloadString(url As String, encoding As Encoding) As String
        Using client As New WebClient
            client.Encoding = encoding
            Return client.DownloadString(url)
        End Using
    End Function
End Class
