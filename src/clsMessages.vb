' Holds localized message text under "Resource.Item" keys, loaded from an XML resource file by
' ProcessMessages and read through the getMessage overloads, which pick the English, French,
' German or Italian text from a culture name. Lookups that take no culture use the Culture
' property, which defaults to en-GB; a name such as fr-CH is cut to its two-letter language. A
' translation written as [Ref] is redirected to the Common.Ref entry. LoadFormControls walks a
' control tree and sets each named control's Text from the FormName.ControlName entry, so messages
' must be loaded before it is called.
Option Compare Text

Class clsMessages
    Inherits System.Collections.DictionaryBase

    Private COMPONENT_NAME As String

    ''' <summary>
    ''' One entry of the resource file; an empty language field makes lookups fall back to English.
    ''' </summary>
    Friend Structure Message
        Friend ID As String
        Friend English As String
        Friend French As String
        Friend German As String
        Friend Italian As String
    End Structure

    ''' <summary>
    ''' Culture used by every lookup that takes no culture argument; when it holds a hyphen, only
    ''' its first two letters pick the language.
    ''' </summary>
    Private m_culture As String
    ''' <summary>
    ''' Only reset, by RemoveAll; nothing in this class sets it.
    ''' </summary>
    Private m_CommonLoaded As Boolean

    Sub New()
        COMPONENT_NAME = "clsMessages"
        m_culture = "en-GB"
    End Sub
    Friend Enum enCommonMessages As Integer
        COMMON_MESSAGE_NOTHING_SELECTED_TO_PROCESS = 106
    End Enum

    ''' <summary>
    ''' Returns False when the ID is absent, since the function then ends without a value. Keys are
    ''' compared case-sensitively by the underlying hashtable, despite Option Compare Text.
    ''' </summary>
    Public Function Contains(ByVal ID As String) As Boolean
        If Dictionary.Contains(ID) Then
            Return Dictionary.Contains(ID)
        End If
    End Function

    ''' <summary>
    ''' Looks up Common.M plus the enum's number, e.g. Common.M106, then fills placeholders.
    ''' Argument 0 replaces both %1 and {0}, argument 1 replaces %2 and {1}, and so on. Numeric
    ''' arguments are rounded to whole numbers first, so 3.7 becomes 4.
    ''' </summary>
    Friend Function getCommonMessageText(ByVal id As enCommonMessages,
                                        ByVal ParamArray args() As Object) As String
        Dim msg As String
        Dim argv As String
        Dim nI As Integer

        msg = getMessage("Common.M" & CStr(id), m_culture)
        For nI = 0 To UBound(args)
            If IsNumeric(args(nI)) Then
                argv = Format(args(nI), "#########0")
            Else
                argv = args(nI)
            End If
            msg = Replace(msg, "%" & CStr(nI + 1), argv)
            msg = Replace(msg, "{" & CStr(nI) & "}", argv)
        Next nI
        ' The stored sequence space, backslash, n, space becomes a line break.
        msg = Replace(msg, " \n ", vbCrLf)
        Return msg.Trim()
    End Function

    ''' <summary>
    ''' Unlike getMessage(ID), this does not trim the ID before adding the Common. prefix.
    ''' </summary>
    Public Function getCommonMessageText(ByVal ID As String) As String
        Return getMessage("Common." & ID, m_culture)              'Note: prefix: Common
    End Function


    ''' <summary>
    ''' The key is the owner name, a dot and the trimmed ID, matching the Resource.Item keys built
    ''' by ProcessMessages.
    ''' </summary>
    Public Function getMessageForControl(ByVal ControlName As String, _
                         ByVal ID As String) As String
        Return getMessage(ControlName & "." & ID.Trim, m_culture)
    End Function
    Public Function getMessage(ByVal ID As String) As String
        Return getMessage("Common." & ID.Trim, m_culture)            'Added prefix to identify COMMON controls.
    End Function

    ''' <summary>
    ''' An unknown ID yields an empty string. A known ID yields the chosen language, or English when
    ''' that translation is empty or the language is not one of the four. The result then goes
    ''' through TranslateIndirectMessage, which may do a further lookup in the current Culture
    ''' rather than in CultureName.
    ''' </summary>
    Public Function getMessage(ByVal ID As String, _
                               ByVal CultureName As String) As String
        Dim stMsg As Message
        Dim strMessage As String = ""
        Try
            If Contains(ID.Trim) Then
                stMsg = Dictionary(ID.Trim)
                ' Only a hyphen after the first character triggers the cut, so en-GB becomes en,
                ' while a name with no hyphen is matched as given.
                If CultureName.IndexOf("-") > 0 Then
                    CultureName = CultureName.Substring(0, 2) 'remove dialect for message lookup convenience
                End If
                ' Option Compare Text makes these cases ignore letter case, so FR also selects
                ' French.
                Select Case CultureName
                    Case "fr"
                        strMessage = stMsg.French
                    Case "en"
                        strMessage = stMsg.English
                    Case "de"
                        strMessage = stMsg.German
                    Case "it"
                        strMessage = stMsg.Italian
                    Case Else
                        strMessage = stMsg.English
                End Select
                If strMessage.Equals("") Then strMessage = stMsg.English
            End If
            strMessage = TranslateIndirectMessage(strMessage)
        Catch ex As Exception
            ShowError(ex, ID)
        End Try
        Return strMessage
    End Function

    Public Function Keys() As ICollection
        Return Dictionary.Keys
    End Function
    ''' <summary>
    ''' Controls whose type is in either list below keep their text but are still searched for
    ''' children. Every other named control gets its Text from the Name.ControlName entry, or an
    ''' empty string when there is no entry. Nested controls use the same top-level Name as prefix,
    ''' not their parent's name. Returns False only when the operation was already cancelled on
    ''' entry; the results of the recursive calls are ignored.
    ''' </summary>
    Friend Function LoadFormControls(ByVal Name As String,
                                        ByVal ctlLoad As Control,
                                        Optional ByVal Recursing As Boolean =
                                        False) As Boolean
        'given a container, enumerate the contained controls and load the text property from the resource file, 
        'using the component/control name as the key.
        Const PROCEDURE As String = "clsMessages::LoadFormControls"
        Dim objControl As Control
        Dim strParentName As String = ""
        Dim strCtlName As String = ""
        Dim blnFound As Boolean
        Dim fReturn As Boolean = True
        Dim msg As String = ""
        Dim strMsg As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "LoadFormControls", "")

            If g_OperationCancelled Then Return False

            For Each objControl In ctlLoad.Controls
                strCtlName = objControl.Name
                blnFound = False
                ' Unnamed controls are skipped together with all their children.
                If Not strCtlName = "" Then

                    strMsg = ""
                    Select Case TypeName(objControl)
                        Case "AxVSPrinter", _
                             "CheckedListBox", _
                             "ColorPicker", _
                             "ComboBox", _
                             "ctrlDecimal", _
                             "ListBox", _
                             "ToolBar"

                            blnFound = True
                            GoTo CheckIfContainer
                        Case "NumericUpDown", _
                             "PictureBox", _
                             "SplitterPanel", _
                             "TreeView", _
                             "TabControl", _
                             "SplitContainer", _
                             "StatusBar"
                            blnFound = True
CheckIfContainer:
                        Case Else

                    End Select
                    If Not blnFound Then
                        strMsg = getMessageForControl(Name, strCtlName)
                    End If
                    ' A failure to set Text is ignored, so the rest of the tree is still
                    ' processed.
                    Try
                        g_objTrace.LogTrace(Name & "." & objControl.Name & "=" & strMsg)
                        If Not blnFound Then objControl.Text = strMsg
                    Catch ex As Exception
                    End Try
                    If objControl.Controls.Count > 0 Then
                        LoadFormControls(Name, _
                                         objControl, True)
                    End If

                End If
            Next

        Catch ex As Exception
            ShowError(ex, msg)
        End Try
        Return fReturn


    End Function

    ''' <summary>
    ''' A message wrapped in brackets, such as [M106], is replaced by the Common.M106 message in the
    ''' current Culture. An unknown reference yields a ??? marker text. All brackets are removed,
    ''' not only the outer pair.
    ''' </summary>
    Friend Function TranslateIndirectMessage(ByVal msg As String) As String
        Dim strMsg As String
        Dim strRef As String
        strMsg = msg
        If msg.StartsWith("[") And msg.EndsWith("]") Then
            strRef = msg.Replace("[", "").Replace("]", "")
            If Me.Contains("Common." & strRef) Then
                strMsg = getCommonMessageText(strRef)
            Else
                strMsg = "??? " & strRef & " Not found"
            End If
        End If
        Return strMsg
    End Function

    ''' <summary>
    ''' The ID is trimmed, and a duplicate ID is ignored, so the first text loaded for a key wins.
    ''' </summary>
    Friend Sub Add(ByVal ID As String, _
                   ByVal English As String, _
                   ByVal French As String, _
                   ByVal German As String, _
                   ByVal Italian As String)

        Dim stMessage As Message
        Try
            ID = ID.Trim()
            If Contains(ID) = False Then
                With stMessage
                    .ID = ID
                    .English = English
                    .German = German
                    .Italian = Italian
                    .French = French
                End With
                Dictionary.Add(stMessage.ID, stMessage)
            End If
        Catch ex As Exception
            MsgBox(String.Format("Failure to add message ID='{0}' to dictionary. Error : {1} ", ID, Err.Description))
        End Try
    End Sub
    ''' <summary>
    ''' Adds the structure under its ID as given, without trimming; the dictionary throws on a
    ''' duplicate key.
    ''' </summary>
    Friend Sub Add(ByVal stMessage As Message)
        Dictionary.Add(stMessage.ID, stMessage)
    End Sub
    Friend Sub RemoveAll()
        Dictionary.Clear()
        m_CommonLoaded = False
    End Sub

    Friend Property Culture() As String
        Get
            Return m_culture
        End Get
        Set(ByVal Value As String)
            m_culture = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the file is missing, leaving the messages unchanged. Returns False after
    ''' showing an error if the file cannot be read or parsed; entries added before the failure stay
    ''' in the dictionary.
    ''' </summary>
    Friend Function ProcessMessages(ByVal Filename As String) As Boolean
        'Add the messages from the XML resource message file
        Dim xmlDoc As New Xml.XmlDocument
        Dim xeResource As Xml.XmlElement
        Dim xnlResources As Xml.XmlNodeList
        Dim xeProperty As Xml.XmlElement
        Dim xnlProperties As Xml.XmlNodeList
        Dim xnProperty As Xml.XmlNode
        Dim strID As String


        If System.IO.File.Exists(Filename) Then
            Try
                ' With no resolver, the loader does not fetch external DTDs or entities referenced
                ' by the file.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(Filename)
                xnlResources = xmlDoc.SelectNodes("Resources/Resource")
                For Each xeResource In xnlResources
                    strID = xeResource.GetAttribute("ID")
                    xnlProperties = xeResource.SelectNodes("Item")
                    ' Each non-comment child of a Resource is treated as an item element, keyed by
                    ' the Resource ID, a dot and the item ID; e.g. Common and M106 give
                    ' Common.M106. Missing language attributes come back as empty strings.
                    For Each xnProperty In xeResource
                        If Not xnProperty.NodeType = Xml.XmlNodeType.Comment Then
                            xeProperty = xnProperty
                            Me.Add(strID & "." & xeProperty.GetAttribute("ID"), _
                                   xeProperty.GetAttribute("English"), _
                                   xeProperty.GetAttribute("French"), _
                                   xeProperty.GetAttribute("German"), _
                                   xeProperty.GetAttribute("Italian"))
                        End If
                    Next
                Next
            Catch ex As Exception
                MsgBox("Failure to read message text file '" & Filename & _
                        "'. Error: " & Err.Description, MsgBoxStyle.Critical)
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes every key with its text in each of the four languages to the console; an empty
    ''' translation shows the English text because of the fallback in getMessage.
    ''' </summary>
    Friend Sub DumpMessages()
        Dim item As IDictionaryEnumerator

        item = Keys.GetEnumerator
        Console.WriteLine("*************************************************************")
        Do While item.MoveNext
            Console.WriteLine(item.Key & " English[" & getMessage(item.Key, "en") & "]  " & _
             "French[" & getMessage(item.Key, "fr") & "]  " & _
             "German[" & getMessage(item.Key, "de") & "]  " & _
             "Italian[" & getMessage(item.Key, "it") & "]  ")
        Loop
    End Sub

End Class
