''' <summary>
''' Holds two spans over one string as start and length pairs: StartIndex and Length for the content
''' inside a bracketed span, and StartIndexW and LengthW for the whole span with its brackets. The
''' constructor sets all four, the properties can change them, and no bounds are checked.
''' </summary>
Public Class c_StringSelection

    Private si As Integer
    Private l As Integer
    Private siw As Integer
    Private lw As Integer

    Public Property StartIndex() As Integer
        Get
            Return si
        End Get
        Set(ByVal Value As Integer)
            si = Value
        End Set
    End Property

    Public Property Length() As Integer
        Get
            Return l
        End Get
        Set(ByVal Value As Integer)
            l = Value
        End Set
    End Property

    Public Property StartIndexW() As Integer
        Get
            Return siw
        End Get
        Set(ByVal Value As Integer)
            siw = Value
        End Set
    End Property

    Public Property LengthW() As Integer
        Get
            Return lw
        End Get
        Set(ByVal Value As Integer)
            lw = Value
        End Set
    End Property

    Public Sub New(ByVal StartIndex As Integer, ByVal Length As Integer, ByVal StartIndexW As Integer, ByVal LengthW As Integer)
        si = StartIndex
        l = Length
        siw = StartIndexW
        lw = LengthW
    End Sub
End Class
