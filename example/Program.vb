' The README's example: example SEARCHPATH KEY [ADDITIONALDATA]

Imports GoogleSearch

Module Program

    Sub Main(ByVal args() As String)
        ' Search takes its server address from this shared path, so it has to be set before the
        ' call.
        c_ImageSearch.s_SearchPath = args(0)
        ' The optional third argument goes to Search as additional data, and is an empty string
        ' when absent.
        Dim results = c_ImageSearch.Search(args(1), If(args.Length > 2, args(2), ""))
        Console.WriteLine(results.Count & " results")
        For Each img As c_ImageResult In results
            Console.WriteLine(img.ImageAddress)
            Console.WriteLine("  " & img.ImageType & " on " & img.Domain & ", " & img.Size.ToString() & ", " & img.FileSize)
            Console.WriteLine("  " & img.Description)
            Console.WriteLine("  thumbnail " & img.tbnAddress & ", " & img.tbnSize.ToString())
        Next
    End Sub
End Module
