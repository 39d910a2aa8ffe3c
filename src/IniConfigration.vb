Namespace IniConfigration

    ''' <summary>
    ''' An INI file held in memory: [Section] lines, each followed by its Key=Value lines. Section and
    ''' key names compare without case, as Windows INI files do. Changes reach disk only through Save.
    ''' </summary>
    Public Class IniFile
        Private ReadOnly _sections As New List(Of Section)

        ''' <summary>
        ''' Opens the file at path; when load is True and the file exists, its sections and keys are
        ''' read. Lines starting with ";" or "#", and key lines before the first section, are skipped.
        ''' </summary>
        Public Sub New(ByVal path As String, ByVal load As Boolean)
            If Not (load AndAlso IO.File.Exists(path)) Then Return
            Dim current As Section = Nothing
            For Each rawLine As String In IO.File.ReadAllLines(path)
                Dim line As String = rawLine.Trim
                If line.Length = 0 OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    current = AddSection(line.Substring(1, line.Length - 2).Trim, False)
                ElseIf current IsNot Nothing AndAlso line.Contains("=") Then
                    AddKey(line.Substring(0, line.IndexOf("=")).Trim, line.Substring(line.IndexOf("=") + 1).Trim, current.Name, False, Nothing)
                End If
            Next
        End Sub

        Public Function GetSection(ByVal sectionName As String) As Section
            Return _sections.Find(Function(s) String.Equals(s.Name, sectionName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The key, or Nothing when the section or the key is missing.
        ''' </summary>
        Public Function GetKey(ByVal keyName As String, ByVal sectionName As String) As Key
            Dim found As Section = GetSection(sectionName)
            If found Is Nothing Then Return Nothing
            Return found.Keys.Find(Function(k) String.Equals(k.Name, keyName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Adds the section; an existing one is kept, or emptied when replace is True.
        ''' </summary>
        Public Function AddSection(ByVal sectionName As String, ByVal replace As Boolean) As Section
            Dim found As Section = GetSection(sectionName)
            If found IsNot Nothing AndAlso Not replace Then Return found
            Dim added As New Section(sectionName)
            If found Is Nothing Then _sections.Add(added) Else _sections(_sections.IndexOf(found)) = added
            Return added
        End Function

        ''' <summary>
        ''' Adds the key, and its section when that is missing; an existing key keeps its value unless
        ''' replace is True. A comment is written on the line before the key.
        ''' </summary>
        Public Function AddKey(ByVal keyName As String, ByVal value As String, ByVal sectionName As String, ByVal replace As Boolean, ByVal comment As String) As Key
            Dim found As Key = GetKey(keyName, sectionName)
            If found Is Nothing Then
                found = New Key(keyName)
                AddSection(sectionName, False).Keys.Add(found)
            ElseIf Not replace Then
                Return found
            End If
            found.Value = value
            found.Comment = comment
            Return found
        End Function

        ''' <summary>
        ''' Sets the key's value, adding the key and its section when they are missing.
        ''' </summary>
        Public Sub ChangeValue(ByVal keyName As String, ByVal sectionName As String, ByVal value As String)
            Dim found As Key = GetKey(keyName, sectionName)
            If found Is Nothing Then
                AddKey(keyName, value, sectionName, False, Nothing)
            Else
                found.Value = value
            End If
        End Sub

        Public Sub Save(ByVal path As String)
            Dim text As New System.Text.StringBuilder
            For Each current As Section In _sections
                text.Append("[" & current.Name & "]" & vbCrLf)
                For Each entry As Key In current.Keys
                    If Not String.IsNullOrEmpty(entry.Comment) Then text.Append(";" & entry.Comment & vbCrLf)
                    text.Append(entry.Name & "=" & entry.Value & vbCrLf)
                Next
                text.Append(vbCrLf)
            Next
            IO.File.WriteAllText(path, text.ToString)
        End Sub
    End Class

    Public Class Section
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Keys As New List(Of Key)
    End Class

    Public Class Key
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As String = ""
        Public Property Comment As String
    End Class

End Namespace
