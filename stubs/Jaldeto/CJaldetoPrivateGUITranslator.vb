' Stand-in for JALDETO.GUI.CJaldetoPrivateGUITranslator, the GUI framework's dictionary translator
' (outside code that can't be had here).
'
' Dictionary files: "<name>.<language>.dic" in the host's AppPath (IAppEnvironment.AppPath, with or
' without a trailing backslash), e.g. DTMFunctions.eng.dic. Format, UTF-8 text, one entry a line:
'     key=text
' - The key is everything before the first "=", trimmed; the text is everything after it, as it is.
' - In the text, "\n" stands for a line break and "\\" for a backslash.
' - Empty lines and lines starting with ";" or "#" are comments.
' When a dictionary has no file for the language, its English file (".eng.dic") is read instead.
Imports IKS.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' Translates dictionary keys into texts of the current language. Dictionaries are added by name;
    ''' a key found in several of them takes the text of the dictionary added first.
    ''' </summary>
    Public Class CJaldetoPrivateGUITranslator

        ''' <summary>Language whose files are read when none is known yet.</summary>
        Private Const DEFAULT_LANGUAGE As String = "eng"
        Private Const DICTIONARY_EXTENSION As String = ".dic"

        Private ReadOnly m_Environment As IAppEnvironment
        Private m_Language As String
        ''' <summary>Dictionary names in the order they were added.</summary>
        Private ReadOnly m_DictionaryNames As New List(Of String)
        ''' <summary>Entries of each dictionary, for the current language.</summary>
        Private ReadOnly m_Dictionaries As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>A translator for the host environment; its language is the environment's.</summary>
        Public Sub New(ByVal a_env As IAppEnvironment)
            m_Environment = a_env
            If a_env IsNot Nothing Then
                m_Language = a_env.Language
            End If
            If String.IsNullOrEmpty(m_Language) Then
                m_Language = DEFAULT_LANGUAGE
            End If
        End Sub

        ''' <summary>A translator that starts with one dictionary. The flag has no effect here.</summary>
        Public Sub New(ByVal a_env As IAppEnvironment, ByVal a_DictionaryName As String, ByVal a_Flag As Boolean)
            Me.New(a_env)
            AddDictionaryFile(a_DictionaryName)
        End Sub

        ''' <summary>
        ''' Adds a dictionary and reads it at once for the current language, so that it also serves
        ''' when it is added after a translation ran. Adding a name twice reads it once.
        ''' </summary>
        Public Sub AddDictionaryFile(ByVal a_Name As String)
            If String.IsNullOrEmpty(a_Name) OrElse m_Dictionaries.ContainsKey(a_Name) Then
                Return
            End If
            m_DictionaryNames.Add(a_Name)
            m_Dictionaries(a_Name) = ReadDictionary(a_Name, m_Language)
        End Sub

        ''' <summary>Switches to a language and reads every added dictionary again for it.</summary>
        Public Sub RunTranslation(ByVal a_Language As String)
            If Not String.IsNullOrEmpty(a_Language) Then
                m_Language = a_Language
            End If
            For Each l_Name As String In m_DictionaryNames
                m_Dictionaries(l_Name) = ReadDictionary(l_Name, m_Language)
            Next
        End Sub

        ''' <summary>
        ''' The text of a key. A key that no dictionary holds comes back as it is; Nothing gives an
        ''' empty string. The result is never Nothing.
        ''' </summary>
        Public Function GetEntry(ByVal a_Key As String) As String
            If a_Key Is Nothing Then
                Return String.Empty
            End If
            Dim l_Text As String = Nothing
            For Each l_Name As String In m_DictionaryNames
                If m_Dictionaries(l_Name).TryGetValue(a_Key.Trim(), l_Text) Then
                    Return l_Text
                End If
            Next
            Return a_Key
        End Function

        ''' <summary>Full path of a dictionary file: AppPath\name.language.dic.</summary>
        Private Function GetDictionaryPath(ByVal a_Name As String, ByVal a_Language As String) As String
            Dim l_Folder As String = String.Empty
            If m_Environment IsNot Nothing AndAlso m_Environment.AppPath IsNot Nothing Then
                l_Folder = m_Environment.AppPath
            End If
            Return IO.Path.Combine(l_Folder, a_Name & "." & a_Language & DICTIONARY_EXTENSION)
        End Function

        ''' <summary>Reads one dictionary for a language; an empty one when it has no file.</summary>
        Private Function ReadDictionary(ByVal a_Name As String, ByVal a_Language As String) As Dictionary(Of String, String)
            Dim l_Entries As New Dictionary(Of String, String)(StringComparer.Ordinal)
            If m_Environment Is Nothing Then
                Return l_Entries
            End If
            Dim l_Path As String = GetDictionaryPath(a_Name, a_Language)
            If Not IO.File.Exists(l_Path) Then
                l_Path = GetDictionaryPath(a_Name, DEFAULT_LANGUAGE)
                If Not IO.File.Exists(l_Path) Then
                    Return l_Entries
                End If
            End If
            For Each l_Line As String In IO.File.ReadAllLines(l_Path, System.Text.Encoding.UTF8)
                Dim l_Trimmed As String = l_Line.Trim()
                If l_Trimmed.Length = 0 OrElse l_Trimmed.StartsWith(";") OrElse l_Trimmed.StartsWith("#") Then
                    Continue For
                End If
                Dim l_Separator As Integer = l_Line.IndexOf("="c)
                If l_Separator <= 0 Then
                    Continue For
                End If
                Dim l_Key As String = l_Line.Substring(0, l_Separator).Trim()
                If l_Key.Length > 0 AndAlso Not l_Entries.ContainsKey(l_Key) Then
                    l_Entries.Add(l_Key, Unescape(l_Line.Substring(l_Separator + 1)))
                End If
            Next
            Return l_Entries
        End Function

        ''' <summary>Turns "\n" into a line break and "\\" into a backslash.</summary>
        Private Shared Function Unescape(ByVal a_Text As String) As String
            If a_Text.IndexOf("\"c) < 0 Then
                Return a_Text
            End If
            Dim l_Result As New System.Text.StringBuilder(a_Text.Length)
            Dim i As Integer = 0
            While i < a_Text.Length
                Dim l_Char As Char = a_Text(i)
                If l_Char = "\"c AndAlso i + 1 < a_Text.Length Then
                    Dim l_Next As Char = a_Text(i + 1)
                    If l_Next = "n"c Then
                        l_Result.Append(vbCrLf)
                        i += 2
                        Continue While
                    ElseIf l_Next = "\"c Then
                        l_Result.Append("\"c)
                        i += 2
                        Continue While
                    End If
                End If
                l_Result.Append(l_Char)
                i += 1
            End While
            Return l_Result.ToString()
        End Function

    End Class

End Namespace
