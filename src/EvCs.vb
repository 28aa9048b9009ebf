''' <summary>
''' Plain holder for an event record. Every value, including the date and the start and end times,
''' is kept as unchecked text, so parsing falls to the code that reads it. Unset properties return
''' Nothing.
''' </summary>
Public Class EvCs
    Private i_d As String
    Public Property Id() As String
        Get
            Return i_d
        End Get
        Set(ByVal Value As String)
            ' No uniqueness is enforced here, so two records can carry the same Id; any identity
            ' rule belongs to the code that collects them.
            i_d = Value
        End Set
    End Property

    Private dv As String
    Public Property DateVal() As String
        Get
            Return dv
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing returns the property to its unset state, and an empty or padded
            ' string is kept as given, not trimmed.
            dv = Value
        End Set
    End Property
    Private st As String
    Public Property StartTime() As String
        Get
            Return st
        End Get
        Set(ByVal Value As String)
            st = Value
        End Set
    End Property
    Private et As String
    Public Property EndTime() As String
        Get
            Return et
        End Get
        Set(ByVal Value As String)
            ' Nothing ties this to StartTime, so an end before the start, or one set with no
            ' start, is stored without complaint.
            et = Value
        End Set
    End Property
    Private ds As String
    Public Property Descr() As String
        Get
            Return ds
        End Get
        Set(ByVal Value As String)
            ds = Value
        End Set
    End Property
    Private lc As String
    Public Property Loc() As String
        Get
            Return lc
        End Get
        Set(ByVal Value As String)
            lc = Value
        End Set
    End Property
    Private rd As String
    Public Property Rdays() As String
        Get
            Return rd
        End Get
        Set(ByVal Value As String)
            ' Kept as one string with no imposed format or separator; the reader decides how to
            ' split it.
            rd = Value
        End Set
    End Property
    Private tv As String
    Public Property TypeVal() As String
        Get
            Return tv
        End Get
        Set(ByVal Value As String)
            tv = Value
        End Set
    End Property
    Private sec As String
    Public Property Section() As String
        Get
            Return sec
        End Get
        Set(ByVal Value As String)
            ' Like TypeVal, this accepts any text; no list of allowed values is checked.
            sec = Value
        End Set
    End Property

End Class
