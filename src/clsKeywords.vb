' Holds per-language keyword tables and answers whether a token is a keyword, loading a table from
' an XML file the first time that language is queried. isKeyword is the entry point: on a match it
' stores the matching clsKeyword in m_CurrentKeyword. The read-only properties then describe that
' stored keyword. Callers must therefore test a token with isKeyword, and get True, before reading
' ConnectionStart, GetIndentBefore or the other keyword properties. The tables, and that last
' match, are shared state across all calls on one instance.
Option Explicit On 

Imports System.Xml

''' <summary>
''' Settings for one keyword entry. Every field is filled by LoadLanguageKeywords from one XML node,
''' and the entry is then read back through clsKeywords' properties.
''' </summary>
Friend Class clsKeyword
    Public Name As String
    Public IndentBefore As Integer
    Public IndentAfter As Integer
    Public TwoWordKeyword As Boolean
    Public ConnectionStart As Boolean
    Public ConnectionMiddle As Boolean
    Public ConnectionEnd As Boolean  'This is the Keyword (e.g. If) which ends the group, not the End If
    Public ExpectOpenBracketAfter As Boolean
End Class

Friend Class clsKeywords
    Private Const COMPONENT_NAME As String = "Keywords"
    ''' <summary>
    ''' Each table maps a lowercased, trimmed keyword name to its clsKeyword. A table stays empty
    ''' until the first isKeyword call for its language.
    ''' </summary>
    Private BasicKeywords As New Hashtable
    Private CSharpKeywords As New Hashtable
    Private JSharpKeywords As New Hashtable
    Private SQLKeywords As New Hashtable

    ''' <summary>
    ''' The keyword found by the most recent successful isKeyword call. It is Nothing until the
    ''' first match, so any of the properties below would throw a NullReferenceException before
    ''' then.
    ''' </summary>
    Private m_CurrentKeyword As clsKeyword

    Public ReadOnly Property ConnectionStart() As Boolean
        Get
            ConnectionStart = m_CurrentKeyword.ConnectionStart
        End Get
    End Property

    Public ReadOnly Property ConnectionMiddle() As Boolean
        Get
            ConnectionMiddle = m_CurrentKeyword.ConnectionMiddle
        End Get
    End Property

    Public ReadOnly Property ConnectionEnd() As Boolean
        Get
            ConnectionEnd = m_CurrentKeyword.ConnectionEnd
        End Get
    End Property

    Public ReadOnly Property TwoWordKeyword() As Boolean
        Get
            TwoWordKeyword = m_CurrentKeyword.TwoWordKeyword
        End Get
    End Property

    ''' <summary>
    ''' The Integer indent is widened to Long; the value itself is unchanged.
    ''' </summary>
    Public ReadOnly Property GetIndentBefore() As Long
        Get
            GetIndentBefore = m_CurrentKeyword.IndentBefore
        End Get
    End Property

    Public ReadOnly Property GetIndentAfter() As Long
        Get
            GetIndentAfter = m_CurrentKeyword.IndentAfter
        End Get
    End Property

    ''' <summary>
    ''' Writes every entry of a table to the console, numbered from 1. Hashtable enumeration order
    ''' is unspecified, so the numbers give no ordering of the keywords.
    ''' </summary>
    Friend Sub PrintIndexAndKeysAndValues(ByVal myList As Hashtable)
        Dim i As Integer
        Dim myEnumerator As IDictionaryEnumerator = myList.GetEnumerator()

        i = 0
        System.Console.WriteLine(ControlChars.Tab & "-INDEX-" & ControlChars.Tab & " -KEY-" & ControlChars.Tab & "-VALUE-")

        While myEnumerator.MoveNext()
            i = i + 1
            System.Console.WriteLine("" & ControlChars.Tab & "[{0}]:" & ControlChars.Tab & "{1}" & ControlChars.Tab & "{2}", i, myEnumerator.Key, myEnumerator.Value)
        End While

        System.Console.WriteLine()
    End Sub

    ''' <summary>
    ''' The Boolean field is converted to Long by the usual VB rule, so True reads as -1 and False
    ''' as 0. A caller comparing the result to 1 never sees a match.
    ''' </summary>
    Public ReadOnly Property ExpectOpenBracketAfter() As Long
        Get
            ExpectOpenBracketAfter = m_CurrentKeyword.ExpectOpenBracketAfter
        End Get
    End Property

    ''' <summary>
    ''' The token is trimmed and lowercased before lookup to match how LoadLanguageKeywords stores
    ''' keys. For example, " SELECT " is looked up as "select".
    ''' </summary>
    Public Function isKeyword(ByVal Token As String, ByVal Language As enSupportedLanguages) As Boolean
        '---------------------------------------------------------
        ' Purpose: Test if this token is a keyword for that language
        '---------------------------------------------------------
        Dim KeywordToTest As String = Trim(Token).ToLower

        Select Case Language
            Case enSupportedLanguages.SQL
                ' Loading is triggered by an empty table rather than a loaded flag. If a load adds
                ' nothing, for example because the file is missing, Count stays 0 and every later
                ' call tries the load again.
                If SQLKeywords.Count = 0 Then LoadLanguageKeywords(enSupportedLanguages.SQL)
                If SQLKeywords.ContainsKey(KeywordToTest) Then
                    m_CurrentKeyword = CType(SQLKeywords(KeywordToTest), clsKeyword)
                    isKeyword = True
                Else
                    ' A miss leaves m_CurrentKeyword holding the previous match, so the properties
                    ' still describe that earlier keyword.
                    isKeyword = False
                End If

            Case enSupportedLanguages.BASIC
                If BasicKeywords.Count = 0 Then LoadLanguageKeywords(enSupportedLanguages.BASIC)
                If BasicKeywords.ContainsKey(KeywordToTest) Then
                    m_CurrentKeyword = CType(BasicKeywords(KeywordToTest), clsKeyword)
                    isKeyword = True
                Else
                    isKeyword = False
                End If

            Case enSupportedLanguages.CSHARP
                If CSharpKeywords.Count = 0 Then LoadLanguageKeywords(enSupportedLanguages.CSHARP)
                If CSharpKeywords.ContainsKey(KeywordToTest) Then
                    m_CurrentKeyword = CType(CSharpKeywords(KeywordToTest), clsKeyword)
                    isKeyword = True
                Else
                    isKeyword = False
                End If

            Case enSupportedLanguages.JSHARP
                If JSharpKeywords.Count = 0 Then LoadLanguageKeywords(enSupportedLanguages.JSHARP)
                If JSharpKeywords.ContainsKey(KeywordToTest) Then
                    m_CurrentKeyword = CType(JSharpKeywords(KeywordToTest), clsKeyword)
                    isKeyword = True
                Else
                    isKeyword = False
                End If

            ' An unsupported language leaves the return value at its default of False and does not
            ' touch m_CurrentKeyword.
            Case Else
                'No current support

        End Select

    End Function


    ''' <summary>
    ''' Reads each Keyword element and turns its Name, Indent, Connect and ExpectOpenBracketAfter
    ''' attributes into a clsKeyword. Only nodes that pass every format check are added, to the
    ''' table chosen by Language.
    ''' </summary>
    Public Function LoadLanguageKeywords(ByVal Language As enSupportedLanguages) As Boolean
        '------------------------------------------------------------------------------------
        '   Purpose:  Load the list of keywords into a hash for faster scanning
        '
        '       Description   The file is held as XML
        '------------------------------------------------------------------------------------
        Dim szProcName As String = ""
        Dim myXMLFile As New XmlDocument
        Dim szXMLFile As String
        Dim KeywordNode As XmlNode
        Dim Keywords As XmlNodeList

        Dim szKeyIndentBefore As String
        Dim szKeyIndentAfter As String
        Dim szConnect As String
        Dim szConnectionStart As String
        Dim szConnectionMiddle As String
        Dim szConnectionEnd As String
        Dim szIndent As String
        Dim tmp() As String
        Dim szKeyword As String
        Dim szKeywordValue As String
        Dim KeywordObject As clsKeyword

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "5", "")

            ' Locate the keyword file
            szXMLFile = My.Application.Info.DirectoryPath() & "\config\SQLKeywords.xml"

            ' The same file path is used for every language; Language only decides which table
            ' receives the entries.
            If System.IO.File.Exists(szXMLFile) Then
                myXMLFile.Load(szXMLFile)
                Keywords = myXMLFile.SelectNodes("//Keyword")

                For Each KeywordNode In Keywords
                    Try

                        KeywordObject = New clsKeyword
                        ' If any of the four attributes is missing, the indexer returns Nothing
                        ' and .Value throws. The per-node Catch below then reports the node and
                        ' moves on to the next one.
                        szKeyword = KeywordNode.Attributes("Name").Value
                        ' Strip tabs and set to lower case
                        szKeyword = szKeyword.Replace(ControlChars.Tab, "").Trim.ToLower

                        szIndent = Trim(KeywordNode.Attributes("Indent").Value)
                        szConnect = Trim(KeywordNode.Attributes("Connect").Value)
                        szKeywordValue = Trim(KeywordNode.Attributes("ExpectOpenBracketAfter").Value)

                        ' Indent must be "before,after". For example, "2,1" gives IndentBefore 2
                        ' and IndentAfter 1.
                        tmp = szIndent.Split(CChar(","))

                        ' Any count of parts other than two skips the node with no message.
                        If tmp.Length <> 2 Then
                            Continue For
                        Else
                            szKeyIndentBefore = Trim(tmp(0))
                            szKeyIndentAfter = Trim(tmp(1))

                            ' A non-numeric IndentBefore also skips the node silently. Only a
                            ' non-numeric IndentAfter is reported to the console.
                            If Not IsNumeric(szKeyIndentBefore) Then
                            ElseIf Not IsNumeric(szKeyIndentAfter) Then
                                System.Console.WriteLine("Syntax error in line. Indent After is not numeric. " & szIndent)
                            Else
                                With KeywordObject
                                    .Name = szKeyword
                                    .IndentBefore = CInt(szKeyIndentBefore)
                                    .IndentAfter = CInt(szKeyIndentAfter)
                                    ' Two word keywords are always the same Indent Before and After
                                    .TwoWordKeyword = InStr(szKeyword, " ") > 0
                                End With

                                ' Connect must hold three comma-separated flags in the order
                                ' start, middle, end. For example, "1,0,0" marks a keyword that
                                ' starts a connected group.
                                tmp = szConnect.Split(CChar(","))
                                If tmp.Length <> 3 Then
                                    System.Console.WriteLine("Syntax error in line. Connection field. " & szConnect)
                                Else
                                    szConnectionStart = Trim(tmp(0))
                                    szConnectionMiddle = Trim(tmp(1))
                                    szConnectionEnd = Trim(tmp(2))

                                    If Not IsNumeric(szConnectionStart) Then
                                        System.Console.WriteLine("Syntax error in line. ConnectionStart is not numeric. " & szConnect)
                                    ElseIf Not IsNumeric(szConnectionMiddle) Then
                                        System.Console.WriteLine("Syntax error in line. ConnectionMiddle is not numeric. " & szConnect)
                                    ElseIf Not IsNumeric(szConnectionEnd) Then
                                        System.Console.WriteLine("Syntax error in line. ConnectionEnd is not numeric. " & szConnect)
                                    Else
                                        With KeywordObject
                                            .Name = szKeyword
                                            .IndentBefore = CInt(szKeyIndentBefore)
                                            .IndentAfter = CInt(szKeyIndentAfter)
                                            ' Two word keywords are always the same Indent Before and After
                                            .TwoWordKeyword = InStr(szKeyword, " ") > 0
                                            ' A flag is True only when its text is exactly "1".
                                            ' Another number such as "2" passes the IsNumeric
                                            ' check above but still yields False.
                                            .ConnectionStart = szConnectionStart = "1"
                                            .ConnectionMiddle = szConnectionMiddle = "1"
                                            .ConnectionEnd = szConnectionEnd = "1"
                                            .ExpectOpenBracketAfter = szKeywordValue = "1"
                                        End With

                                        Select Case Language
                                            Case enSupportedLanguages.SQL
                                                ' When a name appears more than once, the first node
                                                ' read is kept and later ones are ignored without a
                                                ' message.
                                                If Not SQLKeywords.ContainsKey(szKeyword) Then
                                                    SQLKeywords.Add(szKeyword, KeywordObject)
                                                End If

                                            Case enSupportedLanguages.BASIC
                                                If Not BasicKeywords.ContainsKey(szKeyword) Then
                                                    BasicKeywords.Add(szKeyword, KeywordObject)
                                                End If

                                            Case enSupportedLanguages.CSHARP
                                                If Not CSharpKeywords.ContainsKey(szKeyword) Then
                                                    CSharpKeywords.Add(szKeyword, KeywordObject)
                                                End If

                                            Case enSupportedLanguages.JSHARP
                                                If Not JSharpKeywords.ContainsKey(szKeyword) Then
                                                    JSharpKeywords.Add(szKeyword, KeywordObject)
                                                End If
                                        End Select

                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' Any exception for this node, not only a duplicate, lands here. The
                        ' message uses the node's first attribute, and the loop continues with the
                        ' next node.
                        System.Console.WriteLine("Duplicate keyword - " & KeywordNode.Attributes(0).Value)
                    End Try

                Next

                ' True means the file was read, even if no node passed the checks and the table is
                ' still empty.
                LoadLanguageKeywords = True

            Else
                ' A missing file shows a message box each time this runs, and with the table still
                ' empty, isKeyword will call this again on its next query.
                MsgBox("Visual Basic .NET keywords file '" & szXMLFile & "' does not exist. Reinstalling VSNETcxocePrint may fix the problem")
                LoadLanguageKeywords = False
            End If

        Catch excep As SystemException
            ShowError(excep, szProcName)
            LoadLanguageKeywords = False
        End Try
    End Function

    Public Sub New()


    End Sub

End Class
