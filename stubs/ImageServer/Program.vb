' A stand-in for the image search server that c_ImageSearch asks. It answers GET /images?q=KEY
' (&start=N skips the first N matches) with a results page computed from images.txt, one image a
' line: web address, width, height, file size in bytes and description, tab-separated.

Imports System.Net

Module Program

    Sub Main(ByVal args() As String)
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8080/")
        Dim catalogue() As String = IO.File.ReadAllLines(IO.Path.Combine(AppContext.BaseDirectory, "images.txt"))
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Listening on " & prefix)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Console.WriteLine(context.Request.Url)
            Dim page As String = ""
            If context.Request.Url.AbsolutePath = "/images" Then
                page = ResultsPage(catalogue, context.Request.QueryString("q") & "", Val(context.Request.QueryString("start")), prefix & "images")
            Else
                context.Response.StatusCode = 404
            End If
            Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(page)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Function ResultsPage(ByVal catalogue() As String, ByVal key As String, ByVal start As Integer, ByVal tbnDomain As String) As String
        Dim entries As New List(Of String)
        For i As Integer = 0 To catalogue.Length - 1
            Dim f() As String = catalogue(i).Split(ControlChars.Tab)
            If f(4).IndexOf(key, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            Dim address As New Uri(f(0))
            Dim scale As Double = Math.Min(150 / f(1), 150 / f(2))
            Dim fields() As String = {"/imgres?imgurl=" & f(0), "", "tbn" & i & ":", f(0),
                CInt(f(1) * scale), CInt(f(2) * scale), f(4), "", "",
                f(1) & " x " & f(2) & " - " & CInt(f(3) / 1024) & "k",
                IO.Path.GetExtension(address.AbsolutePath).TrimStart("."c), address.Host, "", "", tbnDomain}
            entries.Add("[""" & String.Join(""",""", fields) & """]")
        Next
        Return "<html><body><div id=""ImgContent""></div>" & vbLf &
            "<script>dyn.setResults([" & String.Join(",", entries.Skip(start)) & "]);</script></body></html>"
    End Function
End Module
