' Plain INI text for aalogin.ini: [SECTION] lines and key=value lines.
Public Class IniFile
    ''' <summary>
    ''' Section names are matched with an ordinal, case-insensitive comparer, so "[settings]" and
    ''' "[SETTINGS]" in one file fill the same section, and Save writes the spelling that was added
    ''' first.
    ''' </summary>
    Private ReadOnly sections As New Dictionary(Of String, IniSection)(StringComparer.OrdinalIgnoreCase)

    Public Class IniSection
        Public ReadOnly Name As String
        ''' <summary>
        ''' Key names use the same case-insensitive comparer, so "un0" and "UN0" are one key.
        ''' </summary>
        Public ReadOnly Keys As New Dictionary(Of String, IniKey)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function AddKey(name As String) As IniKey
            ' An existing key is returned as it is, so a key repeated in a file keeps its first
            ' spelling and Load's assignment makes the last value win.
            If Not Keys.ContainsKey(name) Then Keys.Add(name, New IniKey With {.Name = name})
            Return Keys(name)
        End Function
    End Class

    Public Class IniKey
        Public Name As String
        Public Value As String = String.Empty
    End Class

    Public Function AddSection(name As String) As IniSection
        ' As with AddKey, a section that is already present is returned unchanged; its keys are
        ' kept.
        If Not sections.ContainsKey(name) Then sections.Add(name, New IniSection(name))
        Return sections(name)
    End Function

    ' Returns String.Empty itself when the section or key is missing: INILoad ends its account loop on "Is String.Empty".
    Public Function GetKeyValue(section As String, key As String) As String
        Dim found As IniSection = Nothing
        Dim value As IniKey = Nothing
        If sections.TryGetValue(section, found) AndAlso found.Keys.TryGetValue(key, value) Then Return value.Value
        Return String.Empty
    End Function

    Public Sub Save(path As String)
        Dim text As New System.Text.StringBuilder()
        For Each section In sections.Values
            text.AppendLine("[" & section.Name & "]")
            For Each key In section.Keys.Values
                text.AppendLine(key.Name & "=" & key.Value)
            Next
        Next
        ' The whole file is rewritten each time. Sections come first as "[NAME]" lines, each
        ' followed by its "key=value" lines, with AppendLine's platform newline between lines.
        System.IO.File.WriteAllText(path, text.ToString())
    End Sub

    Public Sub Load(path As String, merge As Boolean)
        ' With merge set, sections and keys from the file are added to the ones already held, and
        ' a key present in both takes the file's value.
        If Not merge Then sections.Clear()
        Dim section As IniSection = Nothing
        For Each line In System.IO.File.ReadAllLines(path)
            ' Trimming lets indented lines parse, but spaces around "=" stay: "UN0 = anna" gives
            ' the key "UN0 " and the value " anna".
            line = line.Trim()
            Dim split As Integer = line.IndexOf("=")
            ' The header test runs before the key test, so a bracketed line containing "=" is
            ' still taken as a section name.
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                ' "[SETTINGS]" has length 10, so Substring(1, 8) gives "SETTINGS".
                section = AddSection(line.Substring(1, line.Length - 2))
            ElseIf section IsNot Nothing AndAlso split > 0 Then
                section.AddKey(line.Substring(0, split)).Value = line.Substring(split + 1)
            End If
        Next
    End Sub
End Class
