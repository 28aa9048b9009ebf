''' <summary>
''' Plain holder for one member found by a search: the row as loaded and its two photos.
''' </summary>
Public Class Profile
    Private rw As DataRow
    Public Property Row() As DataRow
        Get
            Return rw
        End Get
        Set(ByVal Value As DataRow)
            rw = Value
        End Set
    End Property

    Private im1 As Byte()
    Public Property Image1() As Byte()
        Get
            Return im1
        End Get
        Set(ByVal Value As Byte())
            im1 = Value
        End Set
    End Property

    Private im2 As Byte()
    Public Property Image2() As Byte()
        Get
            Return im2
        End Get
        Set(ByVal Value As Byte())
            im2 = Value
        End Set
    End Property

End Class
