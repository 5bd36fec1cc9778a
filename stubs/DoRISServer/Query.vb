' Stand-in for the DoRIS server: its query language, as the add-in writes it.
'   [SELECT * FROM table WHERE ] terms [ ORDER BY field]
'   field:v1,v2;   the field equals one of the values ("quoted" values allowed)
'   +x  and x     #x  and not x     x y  x and y     {x y}  a group     (x,y)  x or y
Imports System.Text.RegularExpressions

Public Class Query
    Public ReadOnly Property Table() As String = "archive"
    Public ReadOnly Property OrderBy() As String = ""
    Private ReadOnly condition As Func(Of Dictionary(Of String, String), Boolean)
    Private ReadOnly text As String
    Private pos As Integer

    Public Sub New(ByVal query As String)
        text = query.Trim
        Dim head As Match = Regex.Match(text, "^SELECT\s+\*\s+FROM\s+(\w+)\s+WHERE\s+", RegexOptions.IgnoreCase)
        If head.Success Then
            Table = head.Groups(1).Value
            text = text.Substring(head.Length)
        End If
        Dim tail As Match = Regex.Match(text, "\s+ORDER\s+BY\s+(\w+)\s*$", RegexOptions.IgnoreCase)
        If tail.Success Then
            OrderBy = tail.Groups(1).Value
            text = text.Substring(0, tail.Index)
        End If
        condition = Sequence()
        If pos < text.Length Then Throw New FormatException("Abfrage nicht lesbar ab Stelle " & pos & ": " & query)
    End Sub

    Public Function Matches(ByVal row As Dictionary(Of String, String)) As Boolean
        Return condition(row)
    End Function

    Private Function Peek() As Char
        While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
            pos += 1
        End While
        Return If(pos < text.Length, text(pos), ControlChars.NullChar)
    End Function

    Private Sub Expect(ByVal c As Char)
        If Peek() <> c Then Throw New FormatException("'" & c & "' erwartet an Stelle " & pos & ": " & text)
        pos += 1
    End Sub

    ''' <summary>Items side by side, up to a closing bracket, a comma between alternatives or the end: all must hold.</summary>
    Private Function Sequence() As Func(Of Dictionary(Of String, String), Boolean)
        Dim items As New List(Of Func(Of Dictionary(Of String, String), Boolean))
        While Not "}),".Contains(Peek()) AndAlso Peek() <> ControlChars.NullChar
            Dim negate As Boolean = Peek() = "#"c
            If "+#".Contains(Peek()) Then pos += 1
            Dim item As Func(Of Dictionary(Of String, String), Boolean) = Primary()
            items.Add(If(negate, Function(row) Not item(row), item))
        End While
        Return Function(row) items.All(Function(item) item(row))
    End Function

    Private Function Primary() As Func(Of Dictionary(Of String, String), Boolean)
        Select Case Peek()
            Case "{"c
                pos += 1
                Dim group As Func(Of Dictionary(Of String, String), Boolean) = Sequence()
                Expect("}"c)
                Return group
            Case "("c
                pos += 1
                Dim alternatives As New List(Of Func(Of Dictionary(Of String, String), Boolean)) From {Sequence()}
                While Peek() = ","c
                    pos += 1
                    alternatives.Add(Sequence())
                End While
                Expect(")"c)
                Return Function(row) alternatives.Any(Function(alternative) alternative(row))
            Case Else
                Dim term As Match = Regex.Match(text.Substring(pos), "^(\w+)\s*:\s*((?:""[^""]*""|[^;""])*);")
                If Not term.Success Then Throw New FormatException("Suchbegriff erwartet an Stelle " & pos & ": " & text)
                pos += term.Length
                Dim field As String = term.Groups(1).Value
                Dim values As List(Of String) = Regex.Matches(term.Groups(2).Value, "\s*(""[^""]*""|[^,]*)\s*(,|$)").Cast(Of Match).
                    Where(Function(value) value.Length > 0).Select(Function(value) value.Groups(1).Value.Trim.Trim(""""c)).ToList()
                Return Function(row) values.Contains(If(row.ContainsKey(field), row(field), ""), StringComparer.OrdinalIgnoreCase)
        End Select
    End Function
End Class
