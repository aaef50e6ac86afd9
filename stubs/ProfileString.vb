' Stand-in for kernel32's GetPrivateProfileString / WritePrivateProfileString, a Windows DLL that
' Mono does not have. It reads and writes the same INI file ([section] then key=value lines),
' with the same arguments as the two Declare statements it replaces.
Imports System.IO
Imports System.Text

Module ProfileString

    ' Copies the value of key in section into buffer (the default where there is none), cut to
    ' size - 1 characters, and gives the number of characters copied.
    Public Function GetPrivateProfileString(ByVal section As String, ByVal key As String, ByVal defaultValue As String, _
        ByVal buffer As StringBuilder, ByVal size As Integer, ByVal fileName As String) As Integer
        Dim value As String = If(defaultValue, "")
        Dim inSection As Boolean = False
        If File.Exists(fileName) Then
            For Each line As String In File.ReadAllLines(fileName)
                Dim trimmed As String = line.Trim()
                If trimmed.StartsWith("[") And trimmed.EndsWith("]") Then
                    inSection = String.Equals(trimmed.Substring(1, trimmed.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                ElseIf inSection And trimmed.Contains("=") Then
                    Dim equal As Integer = trimmed.IndexOf("=")
                    If String.Equals(trimmed.Substring(0, equal).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                        value = trimmed.Substring(equal + 1).Trim()
                        Exit For
                    End If
                End If
            Next
        End If
        If value.Length > size - 1 Then value = value.Substring(0, size - 1)
        buffer.Length = 0
        buffer.Append(value)
        Return value.Length
    End Function

    ' Sets key=value in section, adding the section or the key where it is missing.
    Public Function WritePrivateProfileString(ByVal section As String, ByVal key As String, ByVal value As String, ByVal fileName As String) As Integer
        Dim lines As New List(Of String)
        If File.Exists(fileName) Then lines.AddRange(File.ReadAllLines(fileName))
        Dim sectionAt As Integer = -1
        Dim insertAt As Integer = 0
        For n As Integer = 0 To lines.Count - 1
            Dim trimmed As String = lines(n).Trim()
            If trimmed.StartsWith("[") And trimmed.EndsWith("]") Then
                If sectionAt >= 0 Then Exit For
                If String.Equals(trimmed.Substring(1, trimmed.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase) Then
                    sectionAt = n
                    insertAt = n + 1
                End If
            ElseIf sectionAt >= 0 Then
                If trimmed <> "" Then insertAt = n + 1
                Dim equal As Integer = trimmed.IndexOf("=")
                If equal > 0 AndAlso String.Equals(trimmed.Substring(0, equal).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    lines(n) = key & "=" & value
                    File.WriteAllLines(fileName, lines.ToArray())
                    Return 1
                End If
            End If
        Next
        If sectionAt < 0 Then
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        Else
            lines.Insert(insertAt, key & "=" & value)
        End If
        File.WriteAllLines(fileName, lines.ToArray())
        Return 1
    End Function

End Module
