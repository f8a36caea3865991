Public Class c_ImageResult

    ''' <summary>
    ''' The code for the image thumbnail 
    ''' </summary>
    Private s_tbnCode As String

    ''' <summary>
    ''' The height and width of the image's thumbnail
    ''' </summary>
    Private s_tbnSize As Drawing.Size

    ''' <summary>
    ''' The web address of the image
    ''' </summary>
    Private s_Address As String

    ''' <summary>
    ''' The type of the image
    ''' </summary>
    Private s_type As String

    ''' <summary>
    ''' The domain the image is on
    ''' </summary>
    Private s_domain As String

    ''' <summary>
    ''' The description of the image
    ''' </summary>
    Private s_Description As String

    ''' <summary>
    ''' The address for the thumbnail's domain
    ''' </summary>
    Private s_tbnDomain As String

    ''' <summary>
    ''' The height and width of the original image
    ''' </summary>
    Private s_Size As Drawing.Size

    ''' <summary>
    ''' The size of the file in terms of kb
    ''' </summary>
    Private s_FileSize As String


    Private b_sucs As Boolean

    ''' <summary>
    ''' Reads one entry of the results script, the double-quoted fields between its brackets.
    ''' An entry that can't be read leaves Success False.
    ''' </summary>
    Public Sub New(ByVal Entry As String)
        Try
            Dim f() As String = Regex.Matches(Entry, """([^""]*)""").Select(Function(m) m.Groups(1).Value).ToArray()

            s_tbnCode = f(2)
            s_Address = f(3)
            s_tbnSize = New Drawing.Size(Integer.Parse(f(4)), Integer.Parse(f(5)))
            s_Description = f(6)
            ' "640 x 480 - 45k"
            Dim sizes() As String = f(9).Split(New String() {" x ", " - "}, StringSplitOptions.None)
            s_Size = New Drawing.Size(Integer.Parse(sizes(0)), Integer.Parse(sizes(1)))
            s_FileSize = sizes(2)
            s_type = f(10)
            s_domain = f(11)
            s_tbnDomain = f(14)
            b_sucs = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Search adds a result to its collection only when this is True.
    ''' </summary>
    Public ReadOnly Property Success() As Boolean
        Get
            Return b_sucs
        End Get
    End Property
    Public ReadOnly Property Size() As Drawing.Size
        Get
            Return s_Size
        End Get
    End Property

    ''' <summary>
    ''' Kept as text as read, not as a number.
    ''' </summary>
    Public ReadOnly Property FileSize() As String
        Get
            Return s_FileSize
        End Get
    End Property

    Public ReadOnly Property tbnDomain() As String
        Get
            Return s_tbnDomain
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return s_Description
        End Get
    End Property

    Public ReadOnly Property Domain() As String
        Get
            Return s_domain
        End Get
    End Property

    Public ReadOnly Property ImageType() As String
        Get
            Return s_type
        End Get
    End Property

    Public ReadOnly Property ImageAddress() As String
        Get
            Return s_Address
        End Get
    End Property

    Public ReadOnly Property tbnCode() As String
        Get
            Return s_tbnCode
        End Get
    End Property

    Public ReadOnly Property tbnSize() As Drawing.Size
        Get
            Return s_tbnSize
        End Get
    End Property

    ''' <summary>
    ''' Joins the parts with no separator between tbnCode and ImageAddress; tbnDomain "D", code "C"
    ''' and address "A" give "D?q=tbn:CA".
    ''' </summary>
    Public ReadOnly Property tbnAddress() As String
        Get
            Return tbnDomain + "?q=tbn:" + tbnCode + ImageAddress
        End Get
    End Property

    ''' <summary>
    ''' A result converts to text as its image address.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ImageAddress
    End Function
End Class
