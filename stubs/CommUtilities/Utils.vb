' Replacement for the Zenvitor.CommUtilities library (not served): INI files, JSON on
' Newtonsoft.Json, query strings, versions, sizes, file names and the system's opener.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class Utils

    ''' <summary>
    ''' A plain INI text file: [section] lines, each followed by its key=value lines.
    ''' </summary>
    Public Class INI

        Public Shared Function GetINI(section As String, key As String, defaultValue As String, file As String) As String
            If Not IO.File.Exists(file) Then Return defaultValue
            Dim lines = IO.File.ReadAllLines(file)
            Dim index = Locate(lines, section, key, Nothing)
            If index < 0 Then Return defaultValue
            Return lines(index).Substring(lines(index).IndexOf("="c) + 1).Trim()
        End Function

        ''' <summary>
        ''' Creates the file and the section when they are missing; False when it could not write.
        ''' </summary>
        Public Shared Function WriteINI(section As String, key As String, value As String, file As String) As Boolean
            Try
                Dim lines = If(IO.File.Exists(file), IO.File.ReadAllLines(file).ToList(), New List(Of String))
                Dim sectionEnd = -1
                Dim index = Locate(lines, section, key, sectionEnd)
                If index >= 0 Then
                    lines(index) = $"{key}={value}"
                ElseIf sectionEnd >= 0 Then
                    lines.Insert(sectionEnd + 1, $"{key}={value}")
                Else
                    lines.AddRange({$"[{section}]", $"{key}={value}"})
                End If
                CreateDirectory(IO.Path.GetDirectoryName(file))
                IO.File.WriteAllLines(file, lines)
                Return True
            Catch ex As Exception
                Log.Library.e(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The index of the key's line in the section, else -1; sectionEnd is the section's last
        ''' line, or -1 when there is no such section.
        ''' </summary>
        Private Shared Function Locate(lines As IList(Of String), section As String, key As String, ByRef sectionEnd As Integer) As Integer
            Dim inSection = False
            sectionEnd = -1
            For i = 0 To lines.Count - 1
                Dim line = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Trim("["c, "]"c).Trim(), section, StringComparison.OrdinalIgnoreCase)
                    If inSection Then sectionEnd = i
                ElseIf inSection AndAlso line <> "" Then
                    sectionEnd = i
                    Dim eq = line.IndexOf("="c)
                    If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
                End If
            Next
            Return -1
        End Function
    End Class

    Public Shared Sub CreateDirectory(path As String)
        IO.Directory.CreateDirectory(path)
    End Sub

    ''' <summary>
    ''' The dotted version number inside a text: "V1.0.1 (Build 2019/07/25)" gives "1.0.1"; empty
    ''' when there is none.
    ''' </summary>
    Public Shared Function GetVer(text As String) As String
        Return Regex.Match(If(text, ""), "\d+(\.\d+)+").Value
    End Function

    Public Shared Function GetFileVersion(file As String) As String
        Return FileVersionInfo.GetVersionInfo(file).FileVersion
    End Function

    ''' <summary>
    ''' "1366x720" gives that Size; Size.Empty when the text is no size.
    ''' </summary>
    Public Shared Function ParseWindowSize(text As String) As Size
        Dim m = Regex.Match(If(text, ""), "^\s*(\d+)\s*x\s*(\d+)\s*$", RegexOptions.IgnoreCase)
        Return If(m.Success, New Size(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)), Size.Empty)
    End Function

    ''' <summary>
    ''' Bytes as text, such as "1.5 MB".
    ''' </summary>
    Public Shared Function FormatSizeFromByte(bytes As Long) As String
        Dim units = {"B", "KB", "MB", "GB", "TB"}
        Dim value As Double = bytes
        Dim unit = 0
        While value >= 1024 AndAlso unit < units.Length - 1
            value /= 1024
            unit += 1
        End While
        Return value.ToString("0.#", Globalization.CultureInfo.InvariantCulture) & " " & units(unit)
    End Function

    Public Shared Function ParseJson(text As String) As JToken
        Return JToken.Parse(text)
    End Function

    Public Shared Function GetJsonValueFromKey(obj As Object, key As String, Optional defaultValue As Object = Nothing) As Object
        Return GetJsonValueFromKey(obj, {key}, defaultValue)
    End Function

    ''' <summary>
    ''' Follows the key path through the JSON objects: a value gives its value, an object or array
    ''' the token itself; the default when obj is Nothing or a key is missing.
    ''' </summary>
    Public Shared Function GetJsonValueFromKey(obj As Object, keys As String(), Optional defaultValue As Object = Nothing) As Object
        Dim token = TryCast(obj, JToken)
        For Each key In keys
            token = If(TypeOf token Is JObject, CType(token, JObject)(key), Nothing)
            If token Is Nothing Then Return defaultValue
        Next
        Return If(TypeOf token Is JValue, CType(token, JValue).Value, token)
    End Function

    Public Shared Function SerializeObjectToJsonString(obj As Object) As String
        Return JsonConvert.SerializeObject(obj)
    End Function

    ''' <summary>
    ''' The decoded names and values of a query such as "?a=b&amp;c=d".
    ''' </summary>
    Public Shared Function ParseQueryStringToDictionary(query As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim decode = Function(s As String) Uri.UnescapeDataString(s.Replace("+", " "))
        For Each pair In query.TrimStart("?"c).Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts = pair.Split({"="c}, 2)
            result(decode(parts(0))) = If(parts.Length > 1, decode(parts(1)), "")
        Next
        Return result
    End Function

    Public Shared Function GetValueFromDictionary(dictionary As Dictionary(Of String, String), key As String, defaultValue As String) As String
        Return If(dictionary.ContainsKey(key), dictionary(key), defaultValue)
    End Function

    ''' <summary>
    ''' Leaves out the characters that a file name can't hold.
    ''' </summary>
    Public Shared Function RemoveInvalidChars(name As String) As String
        Dim invalid = IO.Path.GetInvalidFileNameChars()
        Return String.Concat(name.Where(Function(c) Not invalid.Contains(c)))
    End Function

    ''' <summary>
    ''' Opens a file, folder or URL with the system's opener, xdg-open; False, and logged, when
    ''' that fails.
    ''' </summary>
    Public Shared Function OpenFile(path As String) As Boolean
        Try
            Process.Start(New ProcessStartInfo("xdg-open", $"""{path}""") With {.UseShellExecute = False})
            Return True
        Catch ex As Exception
            Log.Library.e(ex)
            Return False
        End Try
    End Function
End Class
