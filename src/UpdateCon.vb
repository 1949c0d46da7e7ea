Imports System.Net
Imports System.IO

''' <summary>
''' Wraps the HTTP requests an update process needs: downloading a file into a folder with progress
''' reporting, testing that a URL answers with OK, and checking a key against a server page that
''' returns an expiry date. The constructor reads the proxy from CProxy once, and each later request
''' is sent through it when one was set. Each public method returns a Boolean and, on failure,
''' leaves a message in LastError. Nothing resets that message after a success, so it only describes
''' the most recent False result.
''' </summary>
Public Class UpdateCon
    Private _proxy As WebProxy
    Private _lasterror As String
    Public Sub New()
        If (CProxy.ProxySet()) Then
            _proxy = CProxy.GetProxy()
        End If
    End Sub
    Public ReadOnly Property Proxy() As WebProxy
        Get
            Return _proxy
        End Get
    End Property
    Public ReadOnly Property LastError() As String
        Get
            Return _lasterror
        End Get
    End Property

    ''' <summary>
    ''' The request URL is url and filename joined directly, so url must end with a separator. The
    ''' file is saved under savelocation with the same filename, and the folder is created first if
    ''' it is missing. The result is True only when the bytes written match Content-Length, or when
    ''' the server sends no length (-1). For example, Content-Length 5000 with 5000 bytes written
    ''' gives True, while 4096 bytes written gives False with a length message.
    ''' </summary>
    Public Function DownloadFile(ByVal url As String, _
            ByVal filename As String, ByVal savelocation As String, _
            ByVal Callback As IProgressCallBack) As Boolean
        Dim request As _
            HttpWebRequest = CType(WebRequest.Create( _
                url + filename), HttpWebRequest)
        Dim response As HttpWebResponse
        Dim fs As FileStream
        Dim bRes As Boolean = False
        If _proxy IsNot Nothing Then
            request.Proxy = Proxy
        End If
        request.Method = "GET"
        Try
            response = request.GetResponse()
            If Not System.IO.Directory.Exists(savelocation) Then _
                System.IO.Directory.CreateDirectory(savelocation)
            If Right$(savelocation, 1) <> "\" Then savelocation = savelocation + "\"
            fs = New FileStream(savelocation + filename, FileMode.Create)
            ' Begin receives 0 and the expected total, which is -1 when the server sends no
            ' length.
            If Callback IsNot Nothing Then _
                Callback.Begin(0, response.ContentLength)

            CopyData(response.GetResponseStream(), fs, Callback)
            If Callback IsNot Nothing Then _
                Callback.TheEnd()
            ' fs.Length counts only this download, because FileMode.Create truncated any earlier
            ' file.
            If response.ContentLength = -1 OrElse fs.Length = response.ContentLength Then
                bRes = True
            Else
                _lasterror = "file lenght doesn't match expected lenght"
            End If
        Catch e As Exception
            _lasterror = e.Message
        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
        Return bRes
    End Function
    ''' <summary>
    ''' Returns True only for a 200 OK status. GetResponse throws on error statuses such as 404, and
    ''' that case ends in the Catch, which sets LastError.
    ''' </summary>
    Public Function CheckConnection(ByVal ConnectionURL) As Boolean
        Dim myHttpWebRequest As HttpWebRequest
        Dim myHttpWebResponse As HttpWebResponse
        Dim bRes As Boolean = False
        Try
            myHttpWebRequest = WebRequest.Create(ConnectionURL)
            If _proxy IsNot Nothing Then _
                myHttpWebRequest.Proxy = Proxy
            myHttpWebResponse = myHttpWebRequest.GetResponse()
            If (myHttpWebResponse.StatusCode = HttpStatusCode.OK) Then bRes = True
        Catch e As Exception
            _lasterror = e.Message
        Finally
            If myHttpWebResponse IsNot Nothing Then myHttpWebResponse.Close()
        End Try
        Return bRes
    End Function
    ''' <summary>
    ''' Reads up to 4096 bytes at a time and writes only the count actually read. Each chunk is
    ''' reported to Increment, so the running total matches the total passed to Begin. The loop ends
    ''' when Read returns 0 at the end of the stream.
    ''' </summary>
    Private Sub CopyData(ByVal FromStream As Stream, _
            ByVal ToStream As Stream, _
            ByVal Callback As IProgressCallBack)
        Dim nPos As Integer = 0

        Dim bytes(4096) As Byte
        Dim nread As Integer

        nread = FromStream.Read(bytes, 0, 4096)

        While nread > 0

            ToStream.Write(bytes, 0, nread)
            nPos += nread

            If Callback IsNot Nothing Then _
                Callback.Increment(nread)
            nread = FromStream.Read(bytes, 0, 4096)
        End While
    End Sub
    ''' <summary>
    ''' Requests UpdateAttempt.asp with SAK as a query value and reads the first body line as an
    ''' expiry date. It returns True when the server's Date header falls before that expiry. Both
    ''' dates are parsed with the en-NZ culture, so day-first dates are expected.
    ''' </summary>
    Public Function CheckSak(ByVal SAK As String, _
            ByVal eCommURL As String) As Boolean
        Dim myHttpWebRequest As HttpWebRequest
        Dim myHttpWebResponse As HttpWebResponse
        Dim bRes As Boolean = False
        myHttpWebRequest = WebRequest.Create( _
            String.Format("{0}UpdateAttempt.asp?SAK={1}", eCommURL, SAK))
        If _proxy IsNot Nothing _
                Then myHttpWebRequest.Proxy = Proxy
        myHttpWebRequest.Method = "GET"
        Try
            myHttpWebResponse = myHttpWebRequest.GetResponse()
            Dim stReader As StreamReader
            stReader = New StreamReader(myHttpWebResponse.GetResponseStream())
            Dim expires As String = stReader.ReadLine()

            Dim locale As System.Globalization.CultureInfo
            locale = New System.Globalization.CultureInfo("en-nz")
            Dim serverDate As DateTime
            Try
                serverDate = Convert.ToDateTime(myHttpWebResponse. _
                    GetResponseHeader("date"), locale)
            Catch
                ' Without a readable Date header, local time is used instead.
                serverDate = Convert.ToDateTime(Date.Now, locale)
            End Try

            Dim dtExpires As DateTime
            Try
                dtExpires = Convert.ToDateTime(expires, locale)
            Catch ex As Exception
                ' An unreadable expiry becomes one month ago, so comparing it with a current
                ' server date gives False.
                dtExpires = Convert.ToDateTime(Date.Now.AddMonths(-1), locale)
            End Try
            If (serverDate < dtExpires) Then bRes = True

        Catch e As Exception
            _lasterror = e.Message
        Finally
            If myHttpWebResponse IsNot Nothing Then myHttpWebResponse.Close()
        End Try
        Return bRes
    End Function
End Class
