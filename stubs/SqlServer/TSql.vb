' Stand-in for SQL Server: turns the T-SQL that the program sends into SQLite statements.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

Public Module TSql
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase

    ''' <summary>Splits a batch into statements and rewrites each for SQLite.</summary>
    Public Function Translate(batch As String) As List(Of String)
        Dim result As New List(Of String)
        Dim text As String = Regex.Replace(batch, "^\s*--.*$", "", RegexOptions.Multiline)
        ' These SET options are removed, not applied: SET NOCOUNT ON still leaves row counts in
        ' every DONE token, and SET DATEFORMAT has no effect on how dates are read.
        text = Regex.Replace(text, "\bSET\s+(FMTONLY|NO_BROWSETABLE|NOCOUNT|ANSI_\w+|QUOTED_IDENTIFIER|ARITHABORT|CONCAT_NULL_YIELDS_NULL|XACT_ABORT|IMPLICIT_TRANSACTIONS|TEXTSIZE\s+\d+|DATEFORMAT\s+\w+)\s*(ON|OFF)?\s*;?", " ", Opts)
        For Each stmt As String In SplitTopLevel(text, ";"c)
            If stmt.Trim().Length = 0 Then Continue For
            result.AddRange(Rewrite(stmt.Trim()))
        Next
        Return result
    End Function

    Private Function Rewrite(stmt As String) As List(Of String)
        Dim s As String = Regex.Replace(stmt, "((\[[^\]]*\]|\w+)\.)?(\[dbo\]|\bdbo)\.", "", Opts)
        s = Regex.Replace(s, "(?<![\w'])N'", "'")
        s = Regex.Replace(s, "\bGETDATE\s*\(\s*\)", "(SQLNOW() COLLATE SQLSERVER)", Opts)
        ' Both map to SQLite's last_insert_rowid(), which gives the last rowid inserted on the
        ' connection, or 0 if there was none, whereas SCOPE_IDENTITY() gives NULL then and ignores
        ' inserts made by triggers.
        s = Regex.Replace(s, "@@IDENTITY\b|\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", Opts)
        ' SQLite's LENGTH counts trailing spaces, which SQL Server's LEN leaves out.
        s = Regex.Replace(s, "\bLEN\s*\(", "LENGTH(", Opts)
        s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", Opts)
        s = RewriteCasts(s)
        Dim top As Match = Regex.Match(s, "^(\s*SELECT\s+(DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?", Opts)
        ' Only a literal TOP n is rewritten; TOP with a variable is left as it is, which SQLite
        ' does not accept.
        If top.Success Then s = top.Groups(1).Value & s.Substring(top.Length) & " LIMIT " & top.Groups(3).Value
        Dim create As Match = Regex.Match(s, "^\s*CREATE\s+TABLE\s+(\S+)\s*\((.*)\)\s*$", Opts Or RegexOptions.Singleline)
        If create.Success Then
            Dim defs As New List(Of String)
            For Each d As String In SplitTopLevel(create.Groups(2).Value, ","c)
                defs.Add(ColumnDef(d))
            Next
            Return New List(Of String) From {"CREATE TABLE " & create.Groups(1).Value & " (" & String.Join(", ", defs) & ")"}
        End If
        Dim alter As Match = Regex.Match(s, "^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(COLUMN\s+)?(.*)$", Opts Or RegexOptions.Singleline)
        If alter.Success Then
            Dim adds As New List(Of String)
            For Each d As String In SplitTopLevel(alter.Groups(3).Value, ","c)
                adds.Add("ALTER TABLE " & alter.Groups(1).Value & " ADD COLUMN " & ColumnDef(d))
            Next
            Return adds
        End If
        Return New List(Of String) From {s}
    End Function

    ''' <summary>A column definition: the declared type is kept (prefixed, so that SQLite's provider leaves values as stored),
    ''' an identity becomes SQLite's rowid key, and text and date columns compare as SQL Server's do.</summary>
    Private Function ColumnDef(d As String) As String
        Dim m As Match = Regex.Match(d.Trim(), "^(\[[^\]]+\]|\w+)\s+(\w+)\s*(\([^)]*\))?(.*)$", Opts Or RegexOptions.Singleline)
        If Not m.Success Then Return d
        Dim name As String = m.Groups(1).Value
        Dim typ As String = m.Groups(2).Value.ToLowerInvariant()
        Dim rest As String = m.Groups(4).Value
        ' The identity seed and increment are dropped; SQLite numbers the rows itself.
        If Regex.IsMatch(rest, "\bIDENTITY\b", Opts) Then Return name & " INTEGER PRIMARY KEY AUTOINCREMENT"
        rest = Regex.Replace(rest, "\bPRIMARY\s+KEY\b", "", Opts)
        Dim decl As String = name & " TSQL_" & typ
        If Regex.IsMatch(typ, "char|text|date|time") Then decl &= " COLLATE SQLSERVER"
        Return decl & " " & rest.Trim()
    End Function

    ''' <summary>CAST(x AS type) and CONVERT(type, x[, style]) for the types SQLite lacks.</summary>
    Private Function RewriteCasts(s As String) As String
        Dim pos As Integer = 0
        Do
            Dim m As Match = Regex.Match(s.Substring(pos), "\b(CAST|CONVERT)\s*\(", Opts)
            If Not m.Success Then Exit Do
            Dim at As Integer = pos + m.Index
            Dim open As Integer = at + m.Length - 1
            Dim close As Integer = Matching(s, open)
            If close < 0 Then Exit Do
            Dim inner As String = s.Substring(open + 1, close - open - 1)
            Dim expr As String, typ As String
            If m.Groups(1).Value.ToUpperInvariant() = "CAST" Then
                Dim a As Match = Regex.Match(inner, "^(.*)\s+AS\s+(\w+)\s*(\([^)]*\))?\s*$", Opts Or RegexOptions.Singleline)
                expr = a.Groups(1).Value : typ = a.Groups(2).Value
            Else
                Dim parts As List(Of String) = SplitTopLevel(inner, ","c)
                typ = Regex.Match(parts(0), "\w+").Value : expr = parts(1)
            End If
            expr = RewriteCasts(expr)
            Dim repl As String
            Select Case typ.ToLowerInvariant()
                Case "date" : repl = "(SQLDATE(" & expr & ") COLLATE SQLSERVER)"
                Case "datetime", "datetime2", "smalldatetime" : repl = "(SQLDATETIME(" & expr & ") COLLATE SQLSERVER)"
                Case "int", "bigint", "smallint", "tinyint", "bit" : repl = "CAST(" & expr & " AS INTEGER)"
                Case "float", "real", "decimal", "numeric", "money" : repl = "CAST(" & expr & " AS REAL)"
                Case Else : repl = "CAST(" & expr & " AS TEXT)"
            End Select
            s = s.Substring(0, at) & repl & s.Substring(close + 1)
            pos = at + repl.Length
        Loop
        Return s
    End Function

    Private Function Matching(s As String, open As Integer) As Integer
        Dim depth As Integer = 0
        Dim quoted As Boolean = False
        For i As Integer = open To s.Length - 1
            Dim c As Char = s(i)
            If c = "'"c Then quoted = Not quoted
            If quoted Then Continue For
            If c = "("c Then depth += 1
            If c = ")"c Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>Splits on a separator outside quotes, brackets and parentheses.</summary>
    Public Function SplitTopLevel(s As String, sep As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim cur As New StringBuilder()
        Dim depth As Integer = 0
        Dim quoted As Boolean = False
        Dim bracket As Boolean = False
        For Each c As Char In s
            If c = "'"c AndAlso Not bracket Then quoted = Not quoted
            If Not quoted Then
                If c = "["c Then bracket = True
                If c = "]"c Then bracket = False
                If Not bracket Then
                    If c = "("c Then depth += 1
                    If c = ")"c Then depth -= 1
                    If c = sep AndAlso depth = 0 Then
                        parts.Add(cur.ToString()) : cur.Clear() : Continue For
                    End If
                End If
            End If
            cur.Append(c)
        Next
        parts.Add(cur.ToString())
        Return parts
    End Function
End Module
