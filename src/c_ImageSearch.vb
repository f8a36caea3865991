' Downloads an image search results page, takes the script text of the element after the one with
' id ImgContent, and keeps what follows the dyn.setResults marker. GetTagPoint trims that text,
' GetSmallTagPoint finds balanced bracket spans as c_StringSelection offsets, and Search walks the
' spans in turn, building a c_ImageResult from each. Any failure ends the walk and returns
' whatever results were gathered.
Imports System.Net
Imports System.Collections.ObjectModel

Public Class c_ImageSearch

    ''' <summary>
    ''' %Q% is replaced with the search key, and Search appends AdditionalData after the whole path.
    ''' </summary>
    Public Shared s_SearchPath As String = "http://images.google.com/images?q=%Q%"
    Public Shared s_tag As String = "dyn.setResults"

    ''' <summary>
    ''' Obtains whatever is located within a tag
    ''' </summary>
    Private Shared Function GetTagPoint(ByVal Text As String, ByVal Tag As String, ByVal TagOpenSymble As Char, ByVal TagCloseSymble As Char) As String

        Dim TextL As Integer = Text.Length
        Dim TagL As Integer

        TagL = Text.ToLower().IndexOf(Tag.ToLower().Trim)

        If TagL = -1 Then
            Return Text
        Else
            Try
                'isolate the text from tag
                Text = Text.Substring(TagL + Tag.Length)
                TextL = Text.Length - 1
                ' Drops the first character after the tag and the last two, so "([a]);" becomes
                ' "[a]"; if the text is too short, the catch returns the whole remainder after the
                ' tag.
                Return Text.Substring(1, TextL - 2)
            Catch ex As Exception
                Return Text
            End Try
        End If

    End Function


    ''' <summary>
    ''' Obtains the tag if located directly behind the open tag
    ''' </summary>
    Private Shared Function GetSmallTagPoint(ByVal Text As String, ByVal TagOpenSymble As Char, ByVal TagCloseSymble As Char) As c_StringSelection

        Dim TextL As Integer = Text.Length
        Dim TagL As Integer
        Dim currChar As Char


        Dim OpenTagCount, CloseTagCount As Integer

        TagL = Text.ToLower().IndexOf(TagOpenSymble)

        If TagL = -1 Then
            Return New c_StringSelection(0, Text.Length, 0, Text.Length)
        Else
            Try
                'isolate the text from tag
                Text = Text.Substring(TagL)
                TextL = Text.Length

                For i As Integer = 0 To Text.Length - 1
                    currChar = Text(i)
                    Select Case currChar.ToString.ToLower
                        Case TagOpenSymble.ToString.ToLower
                            OpenTagCount += 1
                        Case TagCloseSymble.ToString.ToLower
                            CloseTagCount += 1
                    End Select

                    'has the close tag been met?
                    If OpenTagCount <> 0 AndAlso CloseTagCount <> 0 AndAlso (CloseTagCount = OpenTagCount) Then
                        ' TextL becomes the length of the balanced span, counted from its opening
                        ' bracket; if the brackets never balance, it stays the length of the rest
                        ' of the text.
                        TextL = i + 1
                        Exit For
                    End If
                Next

                ' The inner span leaves out both brackets and the outer span keeps them:
                ' "x[a[b]]y" gives (2, 4, 1, 6), which is "a[b]" and "[a[b]]".
                Return New c_StringSelection(TagL + 1, TextL - 2, TagL, TextL)
            Catch ex As Exception
                Return New c_StringSelection(0, Text.Length, 0, Text.Length)
            End Try
        End If

    End Function

    Public Shared Function Search(ByVal Key As String, ByVal AdditionalData As String) As Collections.ObjectModel.Collection(Of c_ImageResult)
        Dim coll As New Collection(Of c_ImageResult)

        Try
            Dim request As HttpWebRequest = HttpWebRequest.Create(s_SearchPath.Replace("%Q%", Key) + AdditionalData)
            request.KeepAlive = False
            Dim response As HttpWebResponse = request.GetResponse
            Dim str As IO.Stream = response.GetResponseStream
            Dim reader As New IO.StreamReader(str)

            Dim content As String
            Try
                content = reader.ReadToEnd
            Finally
                Try
                    reader.Close()
                    str.Close()
                    response.Close()
                Catch ex As Exception

                End Try
            End Try

            Dim doc As MIL.Html.HtmlDocument = MIL.Html.HtmlDocument.Create(content, False)

            ' Item(0) fails if no node has this id, which lands in the catch and returns an empty
            ' collection.
            Dim elem As MIL.Html.HtmlElement = CType(doc.Nodes.FindByAttributeNameValue("id", "ImgContent", True).Item(0), MIL.Html.HtmlElement)
            elem = CType(elem.Next, MIL.Html.HtmlElement)

            Dim cleanContent As String = elem.Text()

            Dim FilterContent As String = GetTagPoint(cleanContent, s_tag, "("c, ")"c)

            Dim FilterPos As c_StringSelection = GetSmallTagPoint(FilterContent, "["c, "]"c)
            Dim SmallCleanContent As String = FilterContent.Substring(FilterPos.StartIndex, FilterPos.Length)

            ' StartIndexW + LengthW is 0 here, so the first pass keeps the whole text; each later
            ' pass skips past the previous entry, brackets included.
            Dim LastFilterPos As New c_StringSelection(1, -1, 1, -1)


            ' Stops on an empty "[]" entry, or once no text is left and GetSmallTagPoint returns a
            ' zero-length selection; trailing text without brackets first yields a failed entry,
            ' which is not added.
            Do Until LastFilterPos.Length = 0
                SmallCleanContent = SmallCleanContent.Substring(LastFilterPos.StartIndexW + LastFilterPos.LengthW)
                LastFilterPos = GetSmallTagPoint(SmallCleanContent, "["c, "]"c)
                Dim newImg As New c_ImageResult(SmallCleanContent.Substring(LastFilterPos.StartIndex, LastFilterPos.Length))
                If newImg.Success Then coll.Add(newImg)
            Loop

        Catch ex As Exception

        End Try

        Return coll
    End Function

End Class
