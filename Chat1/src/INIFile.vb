''' <summary>
''' Settings kept as plain "[section]" and "key=value" lines. Writes stay in memory until Flush.
''' </summary>
Public Class INIFile
    Private strFilePath As String
    ''' <summary>
    ''' Section name maps to that section's key/value pairs. Both levels use the default
    ''' case-sensitive string comparer, so "Key" and "key" are separate entries.
    ''' </summary>
    Private dicSections As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' Reads the file when it exists; lines before the first section or without "=" are skipped.
    ''' </summary>
    Public Sub New(ByVal strPath As String)
        ' strSection starts as Nothing, so key lines that come before the first "[section]" header
        ' are dropped.
        Dim strSection As String = Nothing, intEquals As Integer

        strFilePath = strPath
        If Not IO.File.Exists(strFilePath) Then Exit Sub
        For Each strLine As String In IO.File.ReadAllLines(strFilePath)
            strLine = strLine.Trim
            intEquals = strLine.IndexOf("=")
            If strLine.StartsWith("[") And strLine.EndsWith("]") Then
                strSection = strLine.Substring(1, strLine.Length - 2)
            ElseIf intEquals > 0 And strSection IsNot Nothing Then
                WriteString(strSection, strLine.Substring(0, intEquals), strLine.Substring(intEquals + 1))
            End If
        Next
    End Sub

    Public Sub WriteString(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String)
        ' A section is created on its first write, so GetString never finds an empty section left
        ' over from a failed lookup.
        If Not dicSections.ContainsKey(strSection) Then dicSections(strSection) = New Dictionary(Of String, String)
        dicSections(strSection)(strKey) = strValue
    End Sub

    Public Sub WriteInteger(ByVal strSection As String, ByVal strKey As String, ByVal intValue As Integer)
        WriteString(strSection, strKey, intValue.ToString)
    End Sub

    Public Function GetString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        If dicSections.ContainsKey(strSection) AndAlso dicSections(strSection).ContainsKey(strKey) Then
            Return dicSections(strSection)(strKey)
        End If
        Return strDefault
    End Function

    ''' <summary>
    ''' A value that is missing or not a whole number gives intDefault.
    ''' </summary>
    Public Function GetInteger(ByVal strSection As String, ByVal strKey As String, ByVal intDefault As Integer) As Integer
        Dim intValue As Integer

        ' The missing-key default of "" fails TryParse, which sends missing and non-numeric values
        ' alike to intDefault. "12" gives 12, while "12.5" gives intDefault.
        If Integer.TryParse(GetString(strSection, strKey, ""), intValue) Then Return intValue
        Return intDefault
    End Function

    Public Sub Flush()
        Dim sbText As New Text.StringBuilder

        For Each kvpSection As KeyValuePair(Of String, Dictionary(Of String, String)) In dicSections
            sbText.AppendLine("[" & kvpSection.Key & "]")
            For Each kvpKey As KeyValuePair(Of String, String) In kvpSection.Value
                sbText.AppendLine(kvpKey.Key & "=" & kvpKey.Value)
            Next
        Next
        ' The whole file is rewritten from memory. Lines the constructor skipped are not written
        ' back, so they are lost.
        IO.File.WriteAllText(strFilePath, sbText.ToString)
    End Sub
End Class
