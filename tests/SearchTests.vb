Imports System.Net
Imports GoogleSearch
Imports Xunit

''' <summary>
''' Each test aims the shared c_ImageSearch.s_SearchPath at a loopback port and serves at most one
''' canned page there.
''' </summary>
Public Class SearchTests

    ''' <summary>
    ''' One result entry of fifteen quoted fields. The first test shows field 3 becomes tbnCode, 4
    ''' ImageAddress, 5 and 6 tbnSize, 7 Description, 10 Size and FileSize, 11 ImageType, 12 Domain
    ''' and 15 tbnDomain.
    ''' </summary>
    Private Const Cat As String = """/imgres?imgurl=http://a.example/cat.jpg"","""",""Xk3p:"",""http://a.example/cat.jpg"",""140"",""105"",""A cat, asleep"","""","""",""640 x 480 - 45k"",""jpg"",""a.example"","""","""",""http://127.0.0.1:8080/images"""
    Private Const Dog As String = """/imgres?imgurl=http://b.example/dog.png"","""",""Q9z:"",""http://b.example/dog.png"",""150"",""113"",""A dog"","""","""",""800 x 600 - 117k"",""png"",""b.example"","""","""",""http://127.0.0.1:8080/images"""

    ''' <summary>
    ''' Port 0 makes the system pick an unused port, and the probe is stopped so the listener can
    ''' bind that port.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>
    ''' Serves Page once on 127.0.0.1, searches it and gives back the request's URL in Seen.
    ''' </summary>
    Private Shared Function SearchPage(ByVal Page As String, ByVal Key As String, ByVal Data As String, ByRef Seen As String) As ObjectModel.Collection(Of c_ImageResult)
        Dim prefix As String = "http://127.0.0.1:" & FreePort() & "/"
        Using listener As New HttpListener
            listener.Prefixes.Add(prefix)
            listener.Start()
            ' Search blocks this thread until its request is answered, so the page is served on a
            ' continuation. Only one request is answered, and its raw URL becomes the task's
            ' result.
            Dim served = listener.GetContextAsync().ContinueWith(
                Function(t)
                    Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(Page)
                    t.Result.Response.OutputStream.Write(bytes, 0, bytes.Length)
                    t.Result.Response.Close()
                    Return t.Result.Request.RawUrl
                End Function)
            ' Search puts the key in place of %Q% and appends the additional data. Key cat with
            ' data &start=1 gives /images?q=cat&start=1, as the first test checks.
            c_ImageSearch.s_SearchPath = prefix & "images?q=%Q%"
            SearchPage = c_ImageSearch.Search(Key, Data)
            Seen = served.Result
        End Using
    End Function

    Private Shared Function ResultsPage(ByVal Script As String) As String
        Return "<html><body><div id=""ImgContent""></div>" & vbLf & "  <script>" & Script & "</script></body></html>"
    End Function

    <Fact>
    Public Sub SearchReadsEachEntry()
        Dim seen As String = Nothing
        Dim results = SearchPage(ResultsPage("dyn.setResults([[" & Cat & "],[" & Dog & "]]);"), "cat", "&start=1", seen)

        Assert.Equal("/images?q=cat&start=1", seen)
        Assert.Equal(2, results.Count)
        Dim img As c_ImageResult = results(0)
        Assert.True(img.Success)
        Assert.Equal("Xk3p:", img.tbnCode)
        Assert.Equal("http://a.example/cat.jpg", img.ImageAddress)
        Assert.Equal(New Drawing.Size(140, 105), img.tbnSize)
        Assert.Equal("A cat, asleep", img.Description)
        Assert.Equal(New Drawing.Size(640, 480), img.Size)
        Assert.Equal("45k", img.FileSize)
        Assert.Equal("jpg", img.ImageType)
        Assert.Equal("a.example", img.Domain)
        Assert.Equal("http://127.0.0.1:8080/images", img.tbnDomain)
        Assert.Equal("http://127.0.0.1:8080/images?q=tbn:Xk3p:http://a.example/cat.jpg", img.tbnAddress)
        Assert.Equal("http://a.example/cat.jpg", img.ToString())
        Assert.Equal("http://b.example/dog.png", results(1).ImageAddress)
    End Sub

    ''' <summary>
    ''' The first page has no ImgContent div, so even its well-formed entry is not read. The third
    ''' page has a two-field entry that is skipped while both full entries around it are kept.
    ''' </summary>
    <Theory>
    <InlineData("<html><body><script>dyn.setResults([[" & Cat & "]]);</script></body></html>", 0)>
    <InlineData("<html><body><div id=""ImgContent""></div><script>dyn.setResults([]);</script></body></html>", 0)>
    <InlineData("<html><body><div id=""ImgContent""></div><script>dyn.setResults([[" & Cat & "],[""x"",""y""],[" & Dog & "]]);</script></body></html>", 2)>
    Public Sub SearchSkipsWhatItCantRead(ByVal Page As String, ByVal Count As Integer)
        Assert.Equal(Count, SearchPage(Page, "cat", "", Nothing).Count)
    End Sub

    <Fact>
    Public Sub SearchOfAnUnreachableServerIsEmpty()
        ' Nothing listens on the freed port, so the connection fails and Search gives an empty
        ' collection instead of throwing.
        c_ImageSearch.s_SearchPath = "http://127.0.0.1:" & FreePort() & "/images?q=%Q%"
        Assert.Empty(c_ImageSearch.Search("cat", ""))
    End Sub
End Class
