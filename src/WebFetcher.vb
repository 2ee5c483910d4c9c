Imports System.IO
Imports System.Net

Public NotInheritable Class WebFetcher
    ''' <summary>
    ''' Shared by all calls, so cookies set by one response are sent with later requests.
    ''' </summary>
    Private Shared cookies As New CookieContainer()
    Private Shared serviceUrl As String = "https://service.example/"

    ''' <summary>
    ''' Requests serviceUrl followed by page with the shared cookie container and returns the
    ''' trimmed response body. Any failure is returned as text starting "Error: " rather than
    ''' thrown, so callers must check the result.
    ''' </summary>
    Public Shared Function FetchPage(ByVal page As String) As String
        Try
            Dim reader As StreamReader
            Dim content As String
            Dim webResponse As HttpWebResponse
            Dim request As HttpWebRequest = CType(WebRequest.Create(serviceUrl & page), HttpWebRequest)
            request.CookieContainer = cookies
            webResponse = CType(request.GetResponse(), HttpWebResponse)
            Using webResponse
                reader = New StreamReader(webResponse.GetResponseStream())
                Using reader
                    content = reader.ReadToEnd().Trim()
                End Using
            End Using
            FetchPage = content
        Catch
            FetchPage = "Error: " & Err.Description & "."
        End Try
    End Function
End Class
