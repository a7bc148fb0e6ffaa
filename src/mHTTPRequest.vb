' Fetches a URL over HTTP and returns the body as UTF-8 text, and reports whether any network
' connection is present. ExecuteUrl turns every non-OK status and every failure into an exception
' with the message "Unable to execute URL.", nesting the original error inside. It closes any
' response it opened.
Imports System
Imports System.Net
Imports System.IO
Imports System.Text

Public Module mHTTPRequest

    Public Function ExecuteUrl(ByVal fullUrl As String, Optional ByVal bAllowAutoRedirect As Boolean = True, Optional ByVal iTimeout As Integer = -1) As String
        Dim response As HttpWebResponse
        Try
            ' Declare an HTTP-specific implementation of the WebRequest class.
            Dim request As HttpWebRequest = WebRequest.Create(fullUrl)
            request.AllowAutoRedirect = bAllowAutoRedirect
            ' The default of -1 means the request waits with no timeout.
            request.Timeout = iTimeout

            Try
                ' For 4xx and 5xx statuses, GetResponse throws a WebException instead of
                ' returning, and redirect codes reach the Select only when auto-redirect is off.
                response = request.GetResponse()

                Select Case response.StatusCode
                    Case HttpStatusCode.OK
                        Dim receiveStream As Stream = response.GetResponseStream()
                        Dim encode As Encoding = System.Text.Encoding.UTF8
                        Dim readStream As StreamReader = New StreamReader(receiveStream, encode)
                        Dim sResponse As String = readStream.ReadToEnd()
                        ' The Finally block still runs after this Return, closing the response
                        ' once the body has been read.
                        Return sResponse
                    Case HttpStatusCode.MovedPermanently, HttpStatusCode.Found
                        Throw New Exception(String.Format("Unable to read response content.  URL has moved. StatusCode={0}.", response.StatusCode))
                    Case HttpStatusCode.NotFound
                        Throw New Exception(String.Format("Unable to read response content. URL not found. StatusCode={0}.", response.StatusCode))
                    Case Else
                        Throw New Exception(String.Format("Unable to read response content. StatusCode={0}.", response.StatusCode))
                End Select
            Catch ex As WebException
                ' The outer handler wraps this exception again, so the original WebException ends
                ' up two levels down in InnerException.
                Throw New Exception("Unable to execute URL.", ex)
            Finally
                'If you don't implement the GetResponse call in a Try/Catch/Finally block, you should explicitly close the response using Response.Close. This will release the connection to the Internet resource, allowing others to reuse it.
                If Not IsNothing(response) Then
                    response.Close()
                End If
            End Try

        Catch ex As Exception
            Throw New Exception("Unable to execute URL.", ex)
        End Try
    End Function

    Function IsOutsideNetworkAvailable() As Boolean
        ' True when any network interface is up; it does not check that a remote host can be
        ' reached.
        IsOutsideNetworkAvailable = My.Computer.Network.IsAvailable
    End Function

End Module
