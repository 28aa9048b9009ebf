' Stand-in for SQL Server: the comparison rules and date functions of SQL Server, as SQLite functions.
Imports System
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Module SqlDates
    Private ReadOnly Us As New CultureInfo("en-US")
    Private ReadOnly DateLike As New Regex("^\s*\d{1,4}[/.-]\d{1,2}[/.-]\d{1,4}")

    ''' <summary>Reads a stored or sent value as a date: ISO text, en-US text or a DateTime.</summary>
    Public Function ToDate(value As Object, ByRef result As DateTime) As Boolean
        If TypeOf value Is DateTime Then result = CDate(value) : Return True
        Dim s As String = TryCast(value, String)
        If s Is Nothing OrElse Not DateLike.IsMatch(s) Then Return False
        Return DateTime.TryParse(s, Us, DateTimeStyles.AllowWhiteSpaces, result)
    End Function

    Public Function Iso(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function
End Module

''' <summary>Text compares ignore case and trailing spaces; text that reads as dates or numbers on both sides compares as such.</summary>
<SqliteFunction(Name:="SQLSERVER", FuncType:=FunctionType.Collation)>
Public Class SqlServerCollation
    Inherits SqliteFunction
    Public Overrides Function Compare(a As String, b As String) As Integer
        Dim da, db As DateTime
        If ToDate(a, da) AndAlso ToDate(b, db) Then Return da.CompareTo(db)
        Dim na, nb As Double
        If Double.TryParse(a, NumberStyles.Float, CultureInfo.InvariantCulture, na) AndAlso Double.TryParse(b, NumberStyles.Float, CultureInfo.InvariantCulture, nb) Then Return na.CompareTo(nb)
        Return String.Compare(a.TrimEnd(), b.TrimEnd(), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>CAST(x AS DATE) and CONVERT(date, x).</summary>
<SqliteFunction(Name:="SQLDATE", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class SqlDateFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim d As DateTime
        If ToDate(args(0), d) Then Return Iso(d.Date)
        Return DBNull.Value
    End Function
End Class

''' <summary>CAST(x AS DATETIME) and CONVERT(datetime, x).</summary>
<SqliteFunction(Name:="SQLDATETIME", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class SqlDateTimeFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Dim d As DateTime
        If ToDate(args(0), d) Then Return Iso(d)
        Return DBNull.Value
    End Function
End Class

''' <summary>GETDATE().</summary>
<SqliteFunction(Name:="SQLNOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class SqlNowFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Iso(DateTime.Now)
    End Function
End Class
