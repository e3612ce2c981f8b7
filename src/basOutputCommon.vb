' Renders a report of database objects onto the shared printer control g_vsPrinter. It produces
' object headings, paragraphs and wrapped text, printed line numbers, divider lines, dependency
' and permission grids, a cover sheet, a table of contents and syntax-coloured SQL. Most routines
' first pick a font through SetFont or SetFonts and then write through DrawPara, which starts a
' new page when the paragraph would cross the bottom margin, or DrawText, which writes inline and
' wraps. OutputMainHeading records every object it prints in m_tocEntries, and OutputTOC and
' OutputIndex later read that list back in key order. InitialisePrinter must run before any other
' routine, because it assigns the g_vsPrinter control they all write to. Each routine catches its
' own exceptions and passes them to ShowError instead of raising them to the caller.
Option Compare Text

Imports System.ComponentModel.Design
Imports Microsoft.VisualBasic.Strings
Imports SqlServerPrint2005.basMain
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports VSPrinter7Lib


''' <summary>
''' Module-level fields keep their values across calls for the whole run; of the collections, only
''' m_tocEntries is reset, and only by InitCommon.
''' </summary>
Module basOutputCommon

    'File        : OutputCommon.vb
    'Requires    : basMain.vb
    'Purpose     : Common functions called by all modules
    '
    ' UID      Date       Description
    ' 27/02/04 Initial Version
    Private WithEvents oChabiWala As clsChabiWala
    ' Table of Contents entry
    Private Structure tocEntry
        ''' <summary>
        ''' One table-of-contents record, stored by value in m_tocEntries; OutputTOC and OutputIndex
        ''' read every field except Indexed.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Filled from TypeName of the object, so it holds the object's class name and becomes the
        ''' third level of the contents.
        ''' </summary>
        Public KindName As String
        ''' <summary>
        ''' Server, database, kind and name joined with dots; OutputTOC splits this string on "." to
        ''' get its indent levels, so every dot in it creates a level.
        ''' </summary>
        Public Path As String
        Public ServerName As String
        Public DatabaseName As String
        ''' <summary>
        ''' Taken from the control's CurrentPage when the heading is recorded, before the heading
        ''' grid itself is drawn.
        ''' </summary>
        Public PageNumber As Integer
        ''' <summary>
        ''' Copy of the running g_LineNumber at heading time; only OutputIndex prints it.
        ''' </summary>
        Public LineNumber As Integer
        Public Indexed As Boolean
    End Structure

#Region " Private Declarations "

    ''' <summary>
    ''' Passed as the component to every g_objTrace.SetContext call here, so trace entries from this
    ''' module share one label.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "clsCodeProcessor"
    Private Const EOT As String = ChrW(3)

    Private m_ApplicationTampered As Boolean
    Private m_colTocTags As Collection = New Collection()

    Private m_CurrentElementType As enHTMTagKind
    Private m_CurrentIndent As Long
    Private m_CurrentIndentSpaces As Integer
    Private m_CurrentScriptingLanguage As enSupportedLanguages
    Private m_Indent As Integer
    Private m_IndentAt As Integer
    Private m_InScript As Boolean
    Private m_LastPageIndexed As Integer
    Private m_LineCountAfterScript As Integer
    ''' <summary>
    ''' Width kept free for the printed line-number gutter; OutputLineNumber sets it (0 when line
    ''' numbers are off), and DrawText subtracts it to get the widest text a single line can hold.
    ''' </summary>
    Private m_LineNumberMargin As Integer

    Private m_lMax As Integer
    Private m_lValue As Integer
    Private m_Members As SortedList = New SortedList()

    Private m_OutlinedLine As OutlinedLine
    Private m_Outlines As SortedList
    ''' <summary>
    ''' Backing store for the DrawDivider property.
    ''' </summary>
    Private m_OutputDivider As enDividers
    Private m_ParsingTag As Boolean
    Private m_Preview As Boolean
    Private m_PreviousToken As TokenEntry
    ''' <summary>
    ''' True while OutputSQL is rendering, from its first line number until its final paragraph;
    ''' DrawText reads it to decide whether a wrapped line gets a gutter and a continuation marker.
    ''' </summary>
    Private m_PrintingCodeLine As Boolean
    Private m_ProcessingStyleTag As Boolean
    Private m_RegisteredCode As String = ""
    Private m_RegisteredUser As String = ""

    Private m_RegisteredVersion As String = ""

    Private m_Stream As System.IO.StreamReader
    ''' <summary>
    ''' Sorted by key, so the contents and index list objects alphabetically by path rather than in
    ''' the order they were printed.
    ''' </summary>
    Private m_tocEntries As New SortedList()

    Private Const TableBorder = TableBorderSettings.tbAll

#End Region 'Private Declarations 

    Private Structure OutlinedLine
        Dim Outline As Boolean
        Dim Collapsed As Boolean
        Dim x1, y1, x2, y2 As Double
    End Structure

    ''' <summary>
    ''' Adds spaces between the words of a CamelCase name. A capital letter from the third character
    ''' onward gets a space before it, unless the character just before it also received one. For
    ''' example, "OrderDetails" gives "Order Details". "ABCD" gives "AB CD", because lInclude is
    ''' cleared after C and set again by D. Only the ASCII letters A to Z count as capitals.
    ''' </summary>
    Public Function Break(ByVal src As String) As String
        'This function inserts a space between camel cases
        Dim lResult As String = ""

        Dim strResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Break", "")
            Dim strTemp As String = Trim(src)
            Break = strTemp
            Dim i As Integer
            Dim lInclude As Boolean
            Dim currentChar As String
            ' Short input returns through the earlier assignment to Break, which is the trimmed
            ' text unchanged.
            If Len(strTemp) <= 2 Then Exit Function
            lInclude = True
            ' The first two characters are copied as they are, so a capital in position 1 or 2
            ' never gets a space in front of it.
            strResult = Mid(strTemp, 1, 2)
            For i = 3 To Len(strTemp)
                currentChar = Mid(strTemp, i, 1)
                ' lInclude is False only right after a space has been added; any character,
                ' capital or not, sets it True again. In a run of capitals, a space therefore goes
                ' before every other letter: "XMLData" becomes "XM LData".
                If lInclude And (AscW(currentChar) >= AscW("A") And AscW(currentChar) <= AscW("Z")) Then
                    strResult = strResult & " "
                    lInclude = False
                Else
                    lInclude = True
                End If
                strResult = strResult & currentChar
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
        ' Runs after the Catch as well, so on an error the caller gets the part of the result
        ' built so far.
        Break = strResult
    End Function

    ''' <summary>
    ''' Writes the word "None" in the text font, not bold and aligned left-top, as the body of a
    ''' section with nothing to list; the dependency and permission sections use it.
    ''' </summary>
    Friend Sub OutputNone()
        Dim oFont As clsFont
        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, oFont.Underline)
        g_vsPrinter.TextAlign = TextAlignSettings.taLeftTop
        DrawPara("None")
    End Sub

    ''' <summary>
    ''' Must run before a new report, or OutputTOC and OutputIndex would also list objects from an
    ''' earlier run.
    ''' </summary>
    Friend Sub InitCommon()
        m_tocEntries.Clear()
    End Sub

    ''' <summary>
    ''' Starts one object's section. It refreshes the page header and footer, records a contents
    ''' entry when PrintTOC is on, and draws a two-row title grid. The header row holds the object's
    ''' ToString text; the body row holds a kind label and a description. szDescription is ByRef:
    ''' passing "Skip" keeps the caller's text, and any other value is replaced by the object's
    ''' MS_Description or "". Alignment and left indent are restored afterwards, so the caller's
    ''' layout continues unchanged.
    ''' </summary>
    Friend Sub OutputMainHeading(ByVal smoObject As Object, ByVal OutputSubHeading As Boolean, ByVal Alignment As TextAlignSettings, ByRef szDescription As String)
        Dim lResult As String = ""
        Dim oGrid As clsGrid
        Dim szServer As String
        Dim lIndentLeft As Long
        Dim oFont As clsFont
        Dim szPath As String
        Dim szUniqueKey As String
        Dim lAlignment As Long

        ' tocEntry is a structure, so Nothing gives a zeroed value and every Add below stores its
        ' own copy.
        Dim oTOC As tocEntry = Nothing
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputMainHeading", "")
            oGrid = New clsGrid()
            szServer = ""
            szPath = ""
            szUniqueKey = ""
            DisplayStatus(getCommonMessageText("Processing", smoObject.name))
            ' Called before anything is drawn, so the page where this object begins carries the
            ' current header and footer texts (and, for RTF export, a header record).
            OutputPageHeaderFooter(PAGE_EVENTS.PAGE_EVENT_NEW_PAGE)

            'Adding Table of Contents  
            If g_objOptions.General.PrintTOC Then
                oTOC.KindName = TypeName(smoObject)
                oTOC.Name = smoObject.name
                oTOC.ServerName = If(g_objServer Is Nothing, "", g_objServer.Name)
                oTOC.DatabaseName = If(g_CurrentDatabase Is Nothing, "", g_CurrentDatabase.Name)

                ' For example, server SRV, database Sales and table Orders give
                ' "SRV.Sales.Table.Orders". Without a server or database those segments are empty,
                ' as in "..Table.Orders".
                szPath = oTOC.ServerName & "." & oTOC.DatabaseName & "." & oTOC.KindName & "." & oTOC.Name

                oTOC.Path = szPath
                ' Page and line are taken before the title grid is drawn, so they point at where
                ' the heading begins.
                oTOC.PageNumber = g_vsPrinter.CurrentPage
                oTOC.LineNumber = g_LineNumber
                oTOC.Indexed = False
                Dim count As Integer

                szUniqueKey = oTOC.Path
                Dim EntryAdded As Boolean = False
                ' The first object with a given path is stored under the bare path. Later ones try
                ' Path_1, Path_2 and so on until an Add succeeds. A third "S.D.Table.T" fails on
                ' "_1", which the second one already took, and is stored as "S.D.Table.T_1"...
                ' then "_2". The suffix stays on the last segment, so the contents show it as part
                ' of the name.
                If m_tocEntries.ContainsKey(oTOC.Path) Then

                    While Not EntryAdded
                        EntryAdded = True
                        count = count + 1
                        szUniqueKey = oTOC.Path & "_" & count.ToString()
                        Try
                            m_tocEntries.Add(szUniqueKey, oTOC)
                        Catch ex As Exception
                            ' A failed Add means this suffixed key is also taken, so the loop goes
                            ' round and tries the next number.
                            EntryAdded = False
                        End Try
                    End While
                Else
                    m_tocEntries.Add(szUniqueKey, oTOC)
                End If
            End If

            With g_vsPrinter
                ' Saves alignment and indent so the title can be drawn from the left margin at the
                ' requested alignment, then restored at the end of the With block.
                lAlignment = .TextAlign
                lIndentLeft = CLng(.IndentLeft)
                .IndentLeft = 0
                .TextAlign = Alignment

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TITLE)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, oFont.Bold, oFont.Italic, oFont.Underline)
                With oGrid
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorderSettings.tbBox
                    .BorderColor = Color.White
                    ' The grid header shade comes from the title font's Background colour,
                    ' converted to an RGB integer.
                    .HeaderShade = RGB(oFont.Background.R, oFont.Background.G, oFont.Background.B)
                    .SetFormat(True, "^ 100")
                    .SetHeader(smoObject.ToString)
                    .OutputHeader(13)

                    ' "Skip" means the caller supplies the description itself; any other value is
                    ' discarded and looked up again.
                    If Not szDescription.Equals("Skip") Then
                        szDescription = ""
                        Try
                            ' Late-bound: for objects with no ExtendedProperties the exception is
                            ' swallowed, and the description stays empty.
                            If smoObject.extendedProperties.Count > 0 Then
                                szDescription = getDescription(smoObject.ExtendedProperties)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    ' With a current database, the sub-heading uses the localised "in database"
                    ' text built from type and database name. Otherwise, or when OutputSubHeading
                    ' is False, it is the type name in brackets, such as "[Table]".
                    If OutputSubHeading Then
                        If g_CurrentDatabase Is Nothing Then
                            .AddColumns("[" & TypeName(smoObject) & "]")
                        Else
                            .AddColumns(getControlMessageText("OutputLayout", "InDatabase", TypeName(smoObject), g_CurrentDatabase.Name))
                        End If
                    Else
                        .AddColumns("[" & TypeName(smoObject) & "]")
                    End If
                    .AddColumns(szDescription)
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_SUBTITLE)
                    ' The body row uses the subtitle font and its background colour, so it is
                    ' shaded differently from the header row.
                    .OutputBody(enFONTS.FONT_SUBTITLE, RGB(oFont.Background.R, oFont.Background.G, oFont.Background.B))
                End With

                .TextAlign = lAlignment 'default alignment
                .IndentLeft = lIndentLeft
            End With
            oFont = Nothing

        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a section heading in the header font: a blank paragraph for spacing, then the heading
    ''' text aligned left-bottom. It also shows the text as progress status. Level does not affect
    ''' the output.
    ''' </summary>
    Friend Sub OutputHeading(ByVal Level As Integer, ByVal szHdr As String)
        Dim lResult As String = ""
        Dim oFont As clsFont

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputHeading", "")

            ' Header is True here, but the header font from the options is the one applied in both
            ' cases.
            SetFonts(enFONTS.FONT_HEADER, True)
            DisplayStatus(szHdr)
            With g_vsPrinter
                .GetMargins()
                .TextAlign = TextAlignSettings.taLeftBottom
                If g_objOptions.Printer.ColorMode = False Then
                    .TextColor = Color.Black
                End If
                ' The empty paragraph leaves a blank line above the heading; DrawPara may also
                ' start a new page at this point.
                DrawPara("")
                DrawPara(szHdr)
                .TextAlign = TextAlignSettings.taLeftBottom
            End With
            oFont = Nothing

        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Prints an optional cover sheet from a .txt or .rtf file named in the options and reports its
    ''' page range. StartPage stays -1 when no cover sheet was printed: no file set, a name starting
    ''' with "http:", an unsupported extension or any failure. The file is loaded into an off-screen
    ''' RichTextBox so placeholders can be replaced while its formatting is kept. It is then handed
    ''' to the control as RTF.
    ''' </summary>
    Friend Sub OutputCoverSheet(ByRef StartPage As Integer, ByRef EndPage As Integer)
        Dim lResult As String = ""
        Dim vOutput As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputCoverSheet", "")
            Dim szTitleFont As String = ""
            Dim szSeparatorFont As String = ""
            Dim szObjectFont As String = ""
            Dim FileContents As String = ""
            Dim szColumns As Integer
            Dim szFontFaceName As String = ""
            Dim oRCT As New RichTextBox

            ' -1 is the "no cover sheet" result the caller receives, unless printing below
            ' succeeds.
            StartPage = -1
            g_CurrentPrintingMode = enPrinting.PRINTING_COVER_SHEET
            If Trim(g_objOptions.General.CoverSheetFileName) <> "" Then
                With g_vsPrinter
                    ' Names that start with "http:" are not loaded at all, so StartPage stays -1
                    ' and nothing is printed.
                    If StartsWith(g_objOptions.General.CoverSheetFileName, "http:") = False Then
                        Try
                            ' Reading the file through file number 1 fails first if it cannot be
                            ' opened; the text read is not used afterwards. The Catch below
                            ' handles every exception raised in this block in the same way: it
                            ' closes file 1, shows the "does not exist" message and sets StartPage
                            ' to -1.
                            FileOpen(1, g_objOptions.General.CoverSheetFileName, OpenMode.Input)
                            FileContents = InputString(1, FileLen(g_objOptions.General.CoverSheetFileName))
                            FileClose(1)
                            Dim strFontFace As String = ""

                            If g_objOptions.General.CoverSheetFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                                oRCT.LoadFile(g_objOptions.General.CoverSheetFileName, RichTextBoxStreamType.PlainText)
                            ElseIf g_objOptions.General.CoverSheetFileName.EndsWith(".rtf", StringComparison.OrdinalIgnoreCase) Then
                                oRCT.LoadFile(g_objOptions.General.CoverSheetFileName, RichTextBoxStreamType.RichText)

                            Else
                                ' An unsupported extension ends the routine with StartPage -1, and
                                ' EndPage is left as the caller passed it.
                                MsgBox("Failure to render the Coversheet. " & ControlChars.NewLine + ControlChars.NewLine + "File '" + g_objOptions.General.CoverSheetFileName + "' must have .txt or .rtf extension.", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.Question)
                                StartPage = -1
                                Exit Sub
                            End If

                            ' The fixed date and time tags are replaced before the
                            ' environment-variable pass. Otherwise that pass, which replaces any
                            ' "<NAME>" whose name is a defined environment variable, would also
                            ' look up names such as "Today".
                            rtfReplace(oRCT, "<General Date>", FormatDateTime(Now, DateFormat.GeneralDate))
                            rtfReplace(oRCT, "<Long Date>", FormatDateTime(Now, DateFormat.LongDate))
                            rtfReplace(oRCT, "<Short Date>", FormatDateTime(Now, DateFormat.ShortDate))
                            rtfReplace(oRCT, "<Long Time>", FormatDateTime(Now, DateFormat.LongTime))
                            rtfReplace(oRCT, "<Short Time>", FormatDateTime(Now, DateFormat.ShortTime))
                            rtfReplace(oRCT, "<Today>", CStr(Now))

                            rtfReplaceEnvironmentVariables(oRCT)
                            ' The cover always starts a fresh page with no border, and that page
                            ' number becomes StartPage.
                            .NewPage()
                            .PageBorder = PageBorderSettings.pbNone
                            StartPage = .CurrentPage
                            szColumns = .Columns
                            ' Forces a single column so the RTF flows across the full page width;
                            ' the user's column count is restored right after.
                            .Columns = 1
                            g_CurrentPrintingMode = enPrinting.PRINTING_COVER_SHEET
                            ' The cover pages get no header or footer; SetHeaderFooter puts them
                            ' back only after the mode returns to object details.
                            .Header = ""
                            .Footer = ""
                            .TextRTF = oRCT.Rtf
                            .Columns = szColumns
                            ' Back to object-details mode, so later SetHeaderFooter calls refresh
                            ' headers and footers again.
                            g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS
                            EndPage = .CurrentPage
                        Catch ex As Exception
                            FileClose(1)
                            MsgBox("Failure to render the Coversheet. " & ControlChars.NewLine + ControlChars.NewLine + "File '" + g_objOptions.General.CoverSheetFileName + "' does not exist.", MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground + MsgBoxStyle.Question)
                            StartPage = -1
                        End Try
                    End If
                End With
            End If

        Catch ex As Exception
            ShowError(ex, lResult)
            StartPage = -1
        End Try
    End Sub

    ''' <summary>
    ''' Prints two dependency grids for a non-system object. The first lists the objects it depends
    ''' on (Parents); the second lists the objects that depend on it (Children). The preview form's
    ''' tvwDependencies tree is used as working storage for each pass, so the preview form must
    ''' exist. OutputDependencyTree then flattens the tree into a sorted, de-duplicated list of
    ''' name/type rows and leaves out the object itself.
    ''' </summary>
    Friend Sub OutputDependencies(ByVal oSource As Object)
        Dim lResult As String = ""
        Dim GrantorGrid As clsGrid
        Dim OutputGrid As clsGrid
        Dim vValues As ArrayList
        Dim scr As Scripter
        Dim root As DependencyTree
        Dim szSelection As String
        Dim objTreeNode As TreeNode
        Dim strRootName As String
        Dim passDepends As SqlSmoObject()
        Dim tnCurrent As TreeNode
        Dim ourUrn As Urn()
        Dim oFont As clsFont
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputDependencies", "")
            OutputGrid = New clsGrid
            GrantorGrid = New clsGrid
            vValues = New ArrayList
            szSelection = ""
            ' Scripter.DiscoverDependencies takes an array, so the single source object goes into
            ' a one-element array.
            ReDim passDepends(0)
            If g_OperationCancelled Then Exit Sub
            Dim objectIsSystemObject As Boolean = False
            Try
                ' Late-bound; objects without an isSystemobject property are treated as non-system
                ' and get dependency output.
                objectIsSystemObject = CBool(oSource.isSystemobject)
            Catch
                objectIsSystemObject = False
            End Try
            If objectIsSystemObject = False Then
                DisplayStatus("Get dependencies for '" & oSource.Name & "'. Please wait")
                ' The Scripter is built on the object's grandparent, which
                ' AddDependOnDependencyObjects receives as a Server.
                scr = New Scripter(oSource.Parent.Parent)
                passDepends(0) = oSource
                root = scr.DiscoverDependencies(passDepends, DependencyType.Parents)
                g_frmPreview.tvwDependencies.Nodes.Clear()
                AddDependOnDependencyObjects(oSource.Parent.Parent, root)

                OutputHeading(0, getControlMessageText("OutputLayout", "Dependencies"))

                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, True, oFont.Italic, False)
                'GO THROUGH DEPENDENCIES DEPENDENCIES
                DrawPara(getControlMessageText("OutputLayout", "Dependencies1", oSource.name))
                Dim tnChild As DependencyTreeNode
                strRootName = ""
                tnChild = root.FirstChild()
                ' "Name.Type" is the same key format OutputDependencyTreeNode builds, for example
                ' "Orders.Table", so the object can be left out of its own grid.
                strRootName = tnChild.Urn.GetAttribute("Name") & "." & tnChild.Urn.Type
                ' ------   We Need 3 columns for depends dependencies 
                If root.Count = 1 Then
                    OutputNone()
                Else
                    With GrantorGrid
                        .Initialise(g_vsPrinter)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorderSettings.tbAll
                        .Alignment = TextAlignSettings.taCenterBottom
                        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "NameTypeColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "NameTypeColumnHeading"))
                        .OutputHeader(8)
                        OutputDependencyTree(GrantorGrid, g_frmPreview.tvwDependencies, strRootName)
                        .OutputBody(enFONTS.FONT_TEXT, -1)
                    End With
                End If
                g_vsPrinter.TextAlign = TextAlignSettings.taLeftTop
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, oFont.Size, oFont.Foreground, True, oFont.Italic, False)
                DrawPara("")
                DrawPara(getControlMessageText("OutputLayout", "Dependencies2", oSource.name))
                objTreeNode = New TreeNode
                ReDim ourUrn(0)
                ' Nodes(0) is the node AddDependOnDependencyObjects made for the source object;
                ' its Tag holds the Urn used as the starting point of the second pass.
                tnCurrent = g_frmPreview.tvwDependencies.Nodes(0)
                ourUrn(0) = tnCurrent.Tag
                ' The tree is cleared and the source node re-added without its first-pass
                ' children, so the second grid lists only objects that depend on the source.
                g_frmPreview.tvwDependencies.Nodes.Clear()
                tnCurrent.Nodes.Clear()
                g_frmPreview.tvwDependencies.Nodes.Add(tnCurrent)
                ' The same Scripter is reused, now asking for Children, that is, the objects that
                ' depend on the source.
                root = scr.DiscoverDependencies(ourUrn, DependencyType.Children)


                If root.Count = 1 Then
                    OutputNone()
                Else
                    ' root.FirstChild is the source object itself; its descendants are attached
                    ' under tnCurrent so the grid walk finds them.
                    AddChildDependencyObjects(tnCurrent, root.FirstChild)
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)

                    ' ------  ^ --- We Need 3 columns for depends dependencies
                    With GrantorGrid
                        .Initialise(g_vsPrinter)
                        .ColumnSeparator = vbTab
                        .RowSeparator = vbCr
                        .TableBorder = TableBorderSettings.tbAll
                        .Alignment = TextAlignSettings.taCenterBottom
                        oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                        SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                        .SetFormatUsingString(True, getControlMessageText("OutputLayout", "NameTypeColumnFormat"))
                        .SetHeaderUsingString(getControlMessageText("OutputLayout", "NameTypeColumnHeading"))
                        .OutputHeader(8)
                        ' The same strRootName exclusion keeps the object out of the list of its
                        ' dependents.
                        OutputDependencyTree(GrantorGrid, g_frmPreview.tvwDependencies, strRootName)
                        .OutputBody(enFONTS.FONT_TEXT, -1)
                    End With
                End If
                GrantorGrid = Nothing

                oFont = Nothing
            End If

        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Fills objGrid with one row (name, type) for each distinct Urn in the tree under
    ''' tvw.Nodes(0), except myOwnKey. Rows come out in SortedList key order, for example
    ''' "Customers.Table" before "Orders.View", not in tree order. An object reached through several
    ''' branches appears once.
    ''' </summary>
    Friend Sub OutputDependencyTree(ByVal objGrid As clsGrid, ByVal tvw As TreeView, ByVal myOwnKey As String)
        Dim lResult As String = ""
        Dim intCount As Integer
        Dim slItemsAlreadyOutput As SortedList
        Dim lBorder As Single
        Dim oNode As TreeNode
        Dim uUrn As Urn

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputDependencyTree", "")
            slItemsAlreadyOutput = New SortedList
            tvw.Sort()
            ' The recursive walk moves CurrentX, so the starting X is captured and reapplied
            ' before the walk starts.
            lBorder = g_vsPrinter.CurrentX
            oNode = tvw.Nodes(0)
            g_vsPrinter.CurrentX = lBorder
            OutputDependencyTreeNode(objGrid, oNode, slItemsAlreadyOutput)
            For intCount = 0 To slItemsAlreadyOutput.Count - 1
                uUrn = slItemsAlreadyOutput.GetByIndex(intCount)
                ' Under Option Compare Text this comparison ignores case.
                If myOwnKey <> slItemsAlreadyOutput.GetKey(intCount) Then
                    objGrid.AddColumns(uUrn.GetAttribute("Name"), uUrn.Type)
                End If
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk that adds each node's Urn to ItemsAlreadyOutput under "Name.Type"; the
    ''' first occurrence of a key is kept. Nodes whose Tag is not a Urn, such as the "Depends On"
    ''' grouping node, add nothing, but their children are still visited.
    ''' </summary>
    Friend Sub OutputDependencyTreeNode(ByVal objGrid As clsGrid, ByVal n As TreeNode, ByRef ItemsAlreadyOutput As SortedList)
        Dim lResult As String = ""
        Dim objNode As TreeNode
        Dim Indent As Single
        Dim uUrn As Urn

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputDependencyTreeNode", "")
            ' Children are positioned 240 units to the right of this node's X; only the control's
            ' CurrentX changes, and no text is drawn during the walk.
            Indent = g_vsPrinter.CurrentX + 240
            If TypeOf (n.Tag) Is Urn Then
                uUrn = n.Tag
                If Not (ItemsAlreadyOutput.Contains(uUrn.GetAttribute("Name") & "." & uUrn.Type.ToString)) Then
                    ItemsAlreadyOutput.Add(uUrn.GetAttribute("Name") & "." & uUrn.Type.ToString, uUrn)
                End If
            End If
            For Each objNode In n.Nodes
                g_vsPrinter.CurrentX = Indent
                OutputDependencyTreeNode(objGrid, objNode, ItemsAlreadyOutput)
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a horizontal divider one half text line below the current Y and then moves Y down past
    ''' it. The line's thickness and colour come from the divider options for DividerFor; in
    ''' monochrome mode the colour is dim grey. It starts after the line-number gutter plus Indent
    ''' spaces and runs to the right edge. Pen width and colour are restored afterwards, so later
    ''' drawing is not affected.
    ''' </summary>
    Friend Sub OutputDividerline(ByVal DividerFor As enDividers, ByVal Indent As Integer)
        Dim lResult As String = ""
        Dim line_y As Double

        Dim dLINE_NUMBER_WIDTH As Double
        Dim lPenWidth As Double
        Dim vOldPenWidth As Object
        Dim vOldPenColor As Color
        Try
            Dim Drawline As Boolean = False
            g_objTrace.SetContext(COMPONENT_NAME, "OutputDividerline", "")
            Drawline = True
            If Drawline Then
                If g_OperationCancelled Then Exit Sub
                lPenWidth = g_objOptions.Dividers(DividerFor).Line.Thickness
                Dim vColor As Color = g_objOptions.Dividers(DividerFor).Line.Color
                With g_vsPrinter
                    dLINE_NUMBER_WIDTH = 0
                    If g_objOptions.LineNumbers.Print Then
                        ' When printed line numbers are on, the line starts to the right of a
                        ' gutter as wide as seven digits.
                        dLINE_NUMBER_WIDTH = .TextWidth("9999999")
                    End If
                    vOldPenWidth = .PenWidth
                    vOldPenColor = .PenColor
                    Try
                        ' Option thickness is multiplied by 15 for the pen; if the control rejects
                        ' the value the pen width falls back to 0.
                        .PenWidth = lPenWidth * 15
                    Catch
                        .PenWidth = 0
                    End Try
                    If g_objOptions.Printer.ColorMode Then
                        .PenColor = vColor
                    Else
                        .PenColor = Color.DimGray
                    End If
                    ' \ is integer division: with TextHeight("X") = 240 the line sits 120 below
                    ' CurrentY.
                    line_y = .CurrentY + .TextHeight("X") \ 2
                    .GetMargins()
                    ' Left end = X1 + gutter + width of Indent spaces; for example X1 1440, gutter
                    ' 700 and no indent start the line at 2140.
                    .DrawLine(.X1 + dLINE_NUMBER_WIDTH + .TextWidth(Space(Indent)), line_y, .X2, line_y)
                    ' The thickness adds thickness\20 extra: 3 adds 0 and 40 adds 2, on top of one
                    ' text height.
                    .CurrentY = .CurrentY + (lPenWidth \ 20) + .TextHeight("X")
                    .PenWidth = vOldPenWidth
                    .PenColor = vOldPenColor
                End With
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each ByRef string to "X" only when that permission flag is set. For false flags the
    ''' caller's variable is left as it was, so the caller must initialise all nine strings before
    ''' the call.
    ''' </summary>
    Friend Sub getPermissions(ByVal oPI As ObjectPermissionInfo, ByRef szAlter As String, ByRef szControl As String, ByRef szDelete As String, ByRef szInsert As String, ByRef szReferences As String, ByRef szSelect As String, ByRef szTakeOwnership As String, ByRef szUpdate As String, ByRef szViewDefinition As String)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "getPermissions", "")
            If oPI.PermissionType.Alter Then
                szAlter = IIf(oPI.PermissionType.Alter, "X", ".")
            End If
            If oPI.PermissionType.Control Then
                szControl = IIf(oPI.PermissionType.Control, "X", ".")
            End If
            If oPI.PermissionType.Delete Then
                szDelete = IIf(oPI.PermissionType.Delete, "X", ".")
            End If
            If oPI.PermissionType.Insert Then
                szInsert = IIf(oPI.PermissionType.Insert, "X", ".")
            End If
            If oPI.PermissionType.References Then
                szReferences = IIf(oPI.PermissionType.References, "X", ".")
            End If
            If oPI.PermissionType.Select Then
                szSelect = IIf(oPI.PermissionType.Select, "X", ".")
            End If
            If oPI.PermissionType.TakeOwnership Then
                szTakeOwnership = IIf(oPI.PermissionType.TakeOwnership, "X", ".")
            End If
            If oPI.PermissionType.Update Then
                szUpdate = IIf(oPI.PermissionType.Update, "X", ".")
            End If
            If oPI.PermissionType.ViewDefinition Then
                szViewDefinition = IIf(oPI.PermissionType.ViewDefinition, "X", ".")
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of the first extended property named MS_Description, or "" when there is
    ''' none or the lookup fails. Under Option Compare Text the name match ignores case.
    ''' </summary>
    Friend Function getDescription(ByVal oExtendedProperties As ExtendedPropertyCollection) As String
        Dim lResult As String = ""
        Dim oEP As ExtendedProperty
        Dim szDescription As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "getDescription", "")
            For Each oEP In oExtendedProperties
                If oEP.Name = "MS_Description" Then
                    szDescription = oEP.Value
                    Exit For
                End If
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
        getDescription = szDescription
    End Function

    ''' <summary>
    ''' Returns the height the control measures for the single character "A" in the current font.
    ''' </summary>
    Private Function GetNextCharHeight() As Integer
        g_vsPrinter.CalcText = "A"
        GetNextCharHeight = g_vsPrinter.TextHei
    End Function

    ''' <summary>
    ''' Advances TokenIndex by one and returns the token at the new index. Past the end, or on any
    ''' error, it returns a new empty EOL token instead of failing. TokenIndex still increases each
    ''' call, so starting from -1 the first call returns item 0. The token just before the returned
    ''' one is stored in m_PreviousToken.
    ''' </summary>
    Private Function GetNextToken(ByVal Tokens As ArrayList, ByRef TokenIndex As Integer) As TokenEntry
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetNextToken", "")
            TokenIndex = TokenIndex + 1
            If TokenIndex >= Tokens.Count Then
                GetNextToken = New TokenEntry(TOKEN_KINDS.TOKEN_EOL, "", False, False)
            Else
                If TokenIndex > 0 Then
                    m_PreviousToken = CType(Tokens.Item(TokenIndex - 1), TokenEntry)
                End If
                GetNextToken = CType(Tokens.Item(TokenIndex), TokenEntry)
            End If
        Catch ex As Exception
            GetNextToken = New TokenEntry(TOKEN_KINDS.TOKEN_EOL, "", False, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the clipboard text, or "" when the clipboard holds no text.
    ''' </summary>
    Friend Function getSQLFromClipBoard() As String
        If System.Windows.Forms.Clipboard.ContainsText Then
            getSQLFromClipBoard = System.Windows.Forms.Clipboard.GetText()
        Else
            getSQLFromClipBoard = ""
        End If
    End Function

    ''' <summary>
    ''' Turns each CRLF pair into a single CR; a lone LF is left as it is. On error the result is
    ''' whatever strResults held when the error occurred.
    ''' </summary>
    Private Function NormaliseSourceCode(ByVal szSource As String) As String
        Dim lResult As String = ""
        Dim strResults As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "NormaliseSourceCode", "")
            strResults = szSource
            strResults = strResults.Replace(vbCrLf, vbCr)
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
        NormaliseSourceCode = strResults
    End Function

    ''' <summary>
    ''' Returns the token after TokenIndex without changing TokenIndex, or an EOL token at the end
    ''' or on error.
    ''' </summary>
    Private Function PeekNextToken(ByVal Tokens As ArrayList, ByRef TokenIndex As Integer) As TokenEntry
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "PeektNextToken", "")
            If (TokenIndex + 1) >= Tokens.Count Then
                PeekNextToken = New TokenEntry(TOKEN_KINDS.TOKEN_EOL, "", False, False)
            Else
                PeekNextToken = CType(Tokens.Item(TokenIndex + 1), TokenEntry)
            End If
        Catch ex As Exception
            PeekNextToken = New TokenEntry(TOKEN_KINDS.TOKEN_EOL, "", False, False)
        End Try
    End Function


    ''' <summary>
    ''' Expands each tab to spaces with tab stops every 2 columns; DefaultTabSize and Language do
    ''' not change that. Each pass replaces the first remaining tab, so later tabs are measured
    ''' after earlier expansions. "a&lt;TAB&gt;b": the tab is at position 2, 2 mod 2 = 0, so one
    ''' space gives "a b". "ab&lt;TAB&gt;c": position 3 gives 2 - 1 + 1 = 2 spaces, "ab  c".
    ''' </summary>
    Friend Function ReplaceTabsWithSpaces(ByVal Buffer As String, Optional ByVal DefaultTabSize As Integer = 0, Optional ByVal Language As enSupportedLanguages = enSupportedLanguages.NONE) As String
        Dim TabPosition As Integer
        Dim TabBreak As Integer
        Dim TabSize As Integer

        TabSize = 2
        While (True)

            TabBreak = InStr(Buffer, vbTab)
            If TabBreak = 0 Then Exit While
            If ((TabBreak Mod TabSize) = 0) Then
                TabPosition = 1
            Else
                TabPosition = TabSize - (TabBreak Mod TabSize) + 1
            End If
            Buffer = Mid(Buffer, 1, TabBreak - 1) & Space(TabPosition) & Mid(Buffer, TabBreak + 1)
        End While
        ReplaceTabsWithSpaces = Buffer
    End Function

    ''' <summary>
    ''' Copies the children of dependencyTreeNode, recursively, under parentNode. Each child becomes
    ''' a node with the text "Name (Type)" and its Urn in Tag, which OutputDependencyTreeNode reads
    ''' later. The recursion goes as deep as the dependency chain.
    ''' </summary>
    Friend Sub AddChildDependencyObjects(ByVal parentNode As TreeNode, ByVal dependencyTreeNode As DependencyTreeNode)
        Dim lResult As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddChildDependencyObjects", "")
            Dim dtChild As DependencyTreeNode = dependencyTreeNode.FirstChild
            Do While dtChild IsNot Nothing
                Dim newNode As TreeNode = New TreeNode(dtChild.Urn.GetAttribute("Name") & " (" & dtChild.Urn.Type & ")")
                newNode.Tag = dtChild.Urn
                parentNode.Nodes.Add(newNode)
                AddChildDependencyObjects(newNode, dtChild)
                dtChild = dtChild.NextSibling
            Loop
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one top-level node to the preview's dependency tree for each first-level child of
    ''' dependTree. Each of these nodes gets a "Depends On" node holding that object's dependencies.
    ''' A null tree raises ArgumentNullException, which the Catch passes to ShowError.
    ''' </summary>
    Friend Sub AddDependOnDependencyObjects(ByVal sqlServer As Server, ByVal dependTree As DependencyTree)
        Dim lResult As String = ""
        Dim strUniqueKey As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "AddDependOnDependencyObjects", "")
            If dependTree Is Nothing Then Throw New ArgumentNullException("dependTree")
            Dim objRoot As DependencyTreeNode
            objRoot = dependTree.FirstChild()
            Dim objNode As TreeNode
            Do While Not objRoot Is Nothing
                strUniqueKey = objRoot.Urn.GetAttribute("Name") & " (" & objRoot.Urn.Type & ")"
                Dim newNode As TreeNode = New TreeNode(strUniqueKey)
                newNode.Tag = objRoot.Urn
                g_frmPreview.tvwDependencies.Nodes.Add(newNode)
                objNode = New TreeNode("Depends On")
                ' A String Tag, not a Urn, so the grid walk does not list this grouping node as an
                ' object.
                objNode.Tag = "DependsOn"
                newNode.Nodes.Add(objNode)
                AddChildDependencyObjects(objNode, objRoot)
                objRoot = objRoot.NextSibling
            Loop
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Shows progress only when the preview form exists. DoEvents lets the form repaint and handle
    ''' input, such as a cancel, during long output.
    ''' </summary>
    Friend Sub DisplayStatus(Optional ByVal Msg As String = "")
        If Not g_frmPreview Is Nothing Then
            g_frmPreview.UpdateProgress(Msg)
            DoEvents()
        End If
    End Sub

    Friend Sub UpdateCurrentObjectActivity(ByVal msg As String)
        If Not g_frmPreview Is Nothing Then
            g_frmPreview.txtCurrentObjectActivity.Text = msg
        End If
    End Sub

    ''' <summary>
    ''' Writes Text as one paragraph, unless the operation was cancelled. It measures the paragraph
    ''' first and starts a new page if it would end below PageHeight minus MarginBottom. For
    ''' example, with PageHeight 16840, MarginBottom 1440, CurrentY 15200 and height 300, 15500 is
    ''' more than 15400, so a new page is started. It also marks the page as not blank.
    ''' </summary>
    Friend Sub DrawPara(ByVal Text As String)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawPara", "")

            If Not g_OperationCancelled Then
                g_SomeOutputGenerated = True
                With g_vsPrinter
                    .CalcParagraph = Text
                    If .CurrentY + .TextHei > .PageHeight - .MarginBottom Then
                        NewPage(False)
                        .GetMargins()
                        .CurrentX = .CurrentX
                    End If
                    ' Trailing spaces are trimmed only for output; the height check above used the
                    ' untrimmed text.
                    .Paragraph = RTrim(Text)
                End With
                g_CurrentPageIsBlank = False
            End If

        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the one-argument DrawPara, but first applies the configured font for Font, always
    ''' without underline, even when output has been cancelled.
    ''' </summary>
    Friend Sub DrawPara(ByVal Text As String, ByVal Font As enFONTS)
        Dim lResult As String = ""
        Dim oFont As clsFont
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawPara", "")
            oFont = g_objOptions.Fonts.Font(Font)
            SetFont(oFont.Name, oFont.Size, oFont.Foreground, oFont.Bold, oFont.Italic, False)
            If Not g_OperationCancelled Then
                g_SomeOutputGenerated = True
                With g_vsPrinter
                    .CalcParagraph = Text
                    If .CurrentY + .TextHei > .PageHeight - .MarginBottom Then
                        NewPage(False)
                        .GetMargins()
                        .CurrentX = .CurrentX
                    End If
                    .Paragraph = RTrim(Text)
                End With
                g_CurrentPageIsBlank = False
            End If

        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Writes Text inline at the current position. If it fits in the width left on the line it is
    ''' written directly. If it does not fit but is narrower than a full line, the line is ended and
    ''' Text goes on the next one. Text wider than a full line is split into single characters, each
    ''' drawn through this routine, so it wraps character by character. Wrapped lines get no line
    ''' number of their own.
    ''' </summary>
    Friend Sub DrawText(ByVal Text As String)
        Dim lResult As String = ""
        Dim bFontBold As Boolean
        Dim lFontColor As Color
        Dim bFontItalic As Boolean
        Dim sFontName As String
        Dim lFontSize As Integer
        Dim lIndex As Integer
        Dim l_Width As Integer
        Dim szLineNumber As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawText", "")
            sFontName = ""
            szLineNumber = ""
            If Text = "" Then
                Exit Sub
            End If
            If g_OperationCancelled Then Exit Sub
            With g_vsPrinter

                .GetMargins()
                ' Full usable line width: the margins less the line-number gutter. For example,
                ' 10000 - 1000 - 800 = 8200.
                l_Width = CInt(.X2 - .X1 - m_LineNumberMargin)

                Dim lCurrentRemainingWidth As Integer

                lCurrentRemainingWidth = CInt(.X2 - .CurrentX)
                If getTextWidth(Text) > lCurrentRemainingWidth Then


                    ' The current font is saved here because the continuation marker below changes
                    ' font, size and colour.
                    bFontBold = .FontBold
                    bFontItalic = .FontItalic
                    sFontName = .FontName 'FontName
                    lFontSize = CInt(.FontSize) 'FontSize
                    lFontColor = g_vsPrinter.TextColor

                    ' With usable width 8200, text measuring 9000 goes character by character.
                    ' Text of 3000 with only 2000 left on the line takes the line-break branch
                    ' instead.
                    If getTextWidth(Text) >= l_Width Then
                        For lIndex = 1 To Len(Text)
                            DrawText(Mid(Text, lIndex, 1))
                        Next
                    Else
                        'Line break
                        szLineNumber = ""
                        ' An empty paragraph ends the current line, so what follows starts at the
                        ' left margin.
                        .Paragraph = ""


                        If m_PrintingCodeLine Then
                            If g_objOptions.LineNumbers.Print Then
                                ' While SQL is printed with line numbers on, a blank gutter of
                                ' spaces is written so the continued text lines up past the number
                                ' column.
                                szLineNumber = ("       ")
                            End If

                            SetFonts(enFONTS.FONT_LINE_NUMBER, False)


                            .CtlText = szLineNumber

                            'Wingdings 3 does not print and display well (filled arrows), so Times New Roman is used.
                            .FontName = "Times New Roman"
                            .FontSize = 8
                            .TextColor = Color.Black
                            ' A marker character drawn in 8-point black Times New Roman, so a
                            ' continuation is visible before the wrapped text.
                            .CtlText = Chr(187)
                            SetFonts(enFONTS.FONT_VISIBLE_WHITESPACE, False)
                            .CtlText = szLineNumber

                        End If

                        ' The saved font is put back so the rest of the token keeps its own style.
                        .FontName = sFontName
                        .FontSize = lFontSize
                        .FontBold = bFontBold
                        .FontItalic = bFontItalic


                        .TextColor = lFontColor
                        .CtlText = Text

                    End If
                Else
                    .CtlText = Text
                End If
            End With
            g_CurrentPageIsBlank = False
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the one-argument DrawText, but first applies the configured font for Font, always
    ''' without underline. The per-character recursion calls the one-argument overload, so each
    ''' character keeps the font applied here.
    ''' </summary>
    Friend Sub DrawText(ByVal Text As String, ByVal Font As enFONTS)
        Dim lResult As String = ""
        Dim bFontBold As Boolean
        Dim lFontColor As Color
        Dim bFontItalic As Boolean
        Dim sFontName As String
        Dim lFontSize As Integer
        Dim lIndex As Integer
        Dim l_Width As Integer
        Dim oFont As clsFont
        Dim szLineNumber As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "DrawText", "")
            sFontName = ""
            szLineNumber = ""
            If Text = "" Then
                Exit Sub
            End If
            If g_OperationCancelled Then Exit Sub
            oFont = g_objOptions.Fonts.Font(Font)
            SetFont(oFont.Name, oFont.Size, oFont.Foreground, oFont.Bold, oFont.Italic, False)
            With g_vsPrinter

                .GetMargins()
                l_Width = CInt(.X2 - .X1 - m_LineNumberMargin)

                Dim lCurrentRemainingWidth As Integer

                lCurrentRemainingWidth = CInt(.X2 - .CurrentX)
                If getTextWidth(Text) > lCurrentRemainingWidth Then


                    bFontBold = .FontBold
                    bFontItalic = .FontItalic
                    sFontName = .FontName 'FontName
                    lFontSize = CInt(.FontSize) 'FontSize
                    lFontColor = g_vsPrinter.TextColor

                    If getTextWidth(Text) >= l_Width Then
                        For lIndex = 1 To Len(Text)
                            DrawText(Mid(Text, lIndex, 1))
                        Next
                    Else
                        'Line break
                        szLineNumber = ""
                        .Paragraph = ""


                        If m_PrintingCodeLine Then
                            If g_objOptions.LineNumbers.Print Then
                                szLineNumber = ("       ")
                            End If

                            SetFonts(enFONTS.FONT_LINE_NUMBER, False)


                            .CtlText = szLineNumber
                            'Wingdings 3 does not print and display well (filled arrows), so Times New Roman is used.
                            .FontName = "Times New Roman"
                            .FontSize = 8
                            .TextColor = Color.Black
                            .CtlText = Chr(187)
                            SetFonts(enFONTS.FONT_VISIBLE_WHITESPACE, False)
                            .CtlText = szLineNumber
                        End If


                        'cleanup
                        .FontName = sFontName
                        .FontSize = lFontSize
                        .FontBold = bFontBold
                        .FontItalic = bFontItalic

                        .TextColor = lFontColor
                        .CtlText = Text

                    End If
                Else
                    .CtlText = Text
                End If
            End With
            g_CurrentPageIsBlank = False
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the page footer as raw RTF into the export stream, only when an export file is set
    ''' and ExportFormat is vpxRTF.
    ''' </summary>
    Friend Sub ExportFooter()
        Dim lResult As String = ""
        ' Keeps its value between calls and holds the last page a footer was exported for, so each
        ' page's footer is written at most once.
        Static m_lLastFooterPageIndexed As Integer
        Dim strFooter As String
        Dim szExportRaw As String
        Dim strHdrFtr As Object
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ExportFooter", "")
            If Not (Len(g_vsPrinter.ExportFile) = 0) And g_vsPrinter.ExportFormat = ExportFormatSettings.vpxRTF Then
                If Not (m_lLastFooterPageIndexed = g_vsPrinter.CurrentPage) Then
                    strFooter = ""
                    szExportRaw = ""
                    strFooter = g_vsPrinter.Footer
                    If Not (Len(strFooter) = 0) Then
                        ' Backslashes are doubled so they stay literal text in RTF. %d becomes a
                        ' PAGE field so the exported document shows its own page numbers.
                        strFooter = Replace(strFooter, "\", "\\")
                        strFooter = Replace(strFooter, "%d", "{\field{\*\fldinst PAGE}}")
                        ' The footer's parts separated by "|" are left, centre and right; "A|Page
                        ' %d|B" fills all three slots.
                        strHdrFtr = Split(strFooter, "|")
                        szExportRaw = "{\rtf1\viewkind4\uc1\pard\lang2057\b\f0\fs17 {{left}} \tab {{center}} \tab {{right}}\par }"
                        szExportRaw = Replace(szExportRaw, "{{left}}", strHdrFtr(0))
                        If UBound(strHdrFtr) >= 1 Then
                            szExportRaw = Replace(szExportRaw, "{{center}}", strHdrFtr(1))
                        End If
                        If UBound(strHdrFtr) >= 2 Then
                            szExportRaw = Replace(szExportRaw, "{{right}}", strHdrFtr(2))
                        End If
                        ' Slots the footer did not supply are emptied: a footer with no "|" fills
                        ' only the left slot.
                        szExportRaw = Replace(szExportRaw, "{{center}}", "")
                        szExportRaw = Replace(szExportRaw, "{{right}}", "")
                        g_vsPrinter.ExportRaw = szExportRaw
                        m_lLastFooterPageIndexed = g_vsPrinter.CurrentPage
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Header counterpart of ExportFooter, with its own static page marker. It writes the header as
    ''' raw RTF only when an export file is set and the format is vpxRTF, at most once per page.
    ''' </summary>
    Friend Sub ExportHeader()
        Dim lResult As String = ""
        Static m_lLastHeaderPageIndexed As Integer
        Dim strHeader As String
        Dim szExportRaw As String
        Dim strHdrFtr As Object
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ExportHeader", "")
            If Not (Len(g_vsPrinter.ExportFile) = 0) And g_vsPrinter.ExportFormat = ExportFormatSettings.vpxRTF Then
                If Not (m_lLastHeaderPageIndexed = g_vsPrinter.CurrentPage) Then
                    strHeader = ""
                    szExportRaw = ""
                    strHeader = g_vsPrinter.Header
                    If Not (Len(strHeader) = 0) Then
                        ' The same escaping and PAGE-field step as the footer, for the same
                        ' reasons.
                        strHeader = Replace(strHeader, "\", "\\")
                        strHeader = Replace(strHeader, "%d", "{\field{\*\fldinst PAGE}}")
                        strHdrFtr = Split(strHeader, "|")
                        szExportRaw = "{\rtf1\viewkind4\uc1\pard\lang2057\b\f0\fs17 {{left}} \tab {{center}} \tab {{right}}\par }"
                        szExportRaw = Replace(szExportRaw, "{{left}}", strHdrFtr(0))
                        If UBound(strHdrFtr) >= 1 Then
                            szExportRaw = Replace(szExportRaw, "{{center}}", strHdrFtr(1))
                        End If
                        If UBound(strHdrFtr) >= 2 Then
                            szExportRaw = Replace(szExportRaw, "{{right}}", strHdrFtr(2))
                        End If
                        szExportRaw = Replace(szExportRaw, "{{center}}", "")
                        szExportRaw = Replace(szExportRaw, "{{right}}", "")
                        g_vsPrinter.ExportRaw = szExportRaw
                        m_lLastHeaderPageIndexed = g_vsPrinter.CurrentPage
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Binds Vp as the shared g_vsPrinter and applies the printer, page and preview options to it,
    ''' logging each value to the trace. Margins are built as text with a unit suffix and reset when
    ''' larger than the page. Zoom limits differ between the options preview (25-100) and the main
    ''' preview (25-400, plus the saved zoom and mode). The left edge of the current column is then
    ''' stored in g_ColumnStart. An ArithmeticException anywhere switches the device to "Display".
    ''' </summary>
    Friend Sub InitialisePrinter(ByVal Vp As AxVSPrinter7Lib.AxVSPrinter, Optional ByVal OptionsPreview As Boolean = False)
        Dim lResult As String = ""
        Dim Measure As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "InitialisePrinter", "")
            g_vsPrinter = Vp
            With g_vsPrinter
                g_objTrace.LogTrace("Device = " & Trim(g_objOptions.Printer.Device))
                Try
                    ' The device name is trimmed; if the control refuses it, the device is set to
                    ' a single space.
                    .Device = Trim(g_objOptions.Printer.Device)
                Catch ex As Exception
                    'An error occurs when the device is a tele fax application
                    .Device = " "
                End Try

                g_objTrace.LogTrace("PaperSize = " & CStr(g_objOptions.Printer.PaperSize))
                .PaperSize = g_objOptions.Printer.PaperSize

                g_objTrace.LogTrace("Columns = " & g_objOptions.PageLayout.Columns)
                .Columns = g_objOptions.PageLayout.Columns

                .AutoRTF = False

                Measure = g_objOptions.PageLayout.Margins.MeasuringSystem
                g_objTrace.LogTrace("MarginTop = " & g_objOptions.PageLayout.Margins.Top & Measure)
                ' Margins are given as text with the unit from MeasuringSystem appended, so Top =
                ' 2 with unit "cm" gives "2cm".
                .MarginTop = CStr(g_objOptions.PageLayout.Margins.Top) & Measure

                g_objTrace.LogTrace("MarginBottom = " & g_objOptions.PageLayout.Margins.Bottom & Measure)
                .MarginBottom = CStr(g_objOptions.PageLayout.Margins.Bottom) & Measure

                g_objTrace.LogTrace("MarginLeft = " & g_objOptions.PageLayout.Margins.Left & Measure)
                .MarginLeft = CStr(g_objOptions.PageLayout.Margins.Left) & Measure

                g_objTrace.LogTrace("MarginRight = " & g_objOptions.PageLayout.Margins.Right & Measure)
                .MarginRight = CStr(g_objOptions.PageLayout.Margins.Right) & Measure

                'FIX FOR USERS WHO HAVE SET MARGINS GREATER THAN PAPER SIZE
                If .MarginTop > .PageHeight Then .MarginTop = "1cm"
                ' Margins larger than the page dimension are reset: the top margin to 1cm, and the
                ' bottom, left and right margins to 1 of the configured unit.
                If .MarginBottom > .PageHeight Then .MarginBottom = "1" & Measure
                If .MarginLeft > .PageWidth Then .MarginLeft = "1" & Measure
                If .MarginRight > .PageWidth Then .MarginRight = "1" & Measure

                g_objTrace.LogTrace("CurrentY = " & .MarginTop)
                ' Output starts at the top margin.
                .CurrentY = .MarginTop

                g_objTrace.LogTrace("Landscape = " & g_objOptions.PageLayout.Landscape)
                If g_objOptions.PageLayout.Landscape Then
                    .Orientation = OrientationSettings.orLandscape
                Else
                    .Orientation = OrientationSettings.orPortrait
                End If

                g_objTrace.LogTrace("LineSpacing = " & g_objOptions.Printer.LineSpacing)
                .LineSpacing = g_objOptions.Printer.LineSpacing

                g_objTrace.LogTrace("Duplex = " & g_objOptions.Printer.Duplex)
                .Duplex = g_objOptions.Printer.Duplex

                g_objTrace.LogTrace("PrintQuality = " & g_objOptions.Printer.PrintQuality)
                .PrintQuality = g_objOptions.Printer.PrintQuality

                g_objTrace.LogTrace("ZoomMax = 100")
                ' These limits cover the options preview; the main preview widens them below and
                ' restores the saved zoom and zoom mode.
                .ZoomMax = 100

                g_objTrace.LogTrace("ZoomMin = 25")
                .ZoomMin = 25
                If Not OptionsPreview Then
                    g_objTrace.LogTrace("ZoomMax = 400")
                    .ZoomMax = 400
                    g_objTrace.LogTrace("ZoomMin = 25")
                    .ZoomMin = 25
                    g_objTrace.LogTrace("Zoom = " & g_objOptions.Preview.Zoom)
                    .Zoom = g_objOptions.Preview.Zoom

                    g_objTrace.LogTrace("ZoomMode = " & g_objOptions.Preview.ZoomMode)
                    .ZoomMode = g_objOptions.Preview.ZoomMode
                End If
                g_objTrace.LogTrace("PageBorder = " & g_objOptions.PageLayout.Border)
                .PageBorder = g_objOptions.PageLayout.Border

                g_objTrace.LogTrace("PenWidth=1")
                .PenWidth = 1

                g_objTrace.LogTrace("PenColor = " & Color.Black.ToString)

                .PenColor = Color.Black

                g_objTrace.LogTrace("IndentLeft =0")
                .IndentLeft = 0

                g_objTrace.LogTrace("SpaceAfter = 0")
                .SpaceAfter = 0

                g_objTrace.LogTrace("ScaleOutput = " & g_objOptions.Printer.ScaleOutput)
                .ScaleOutput = g_objOptions.Printer.ScaleOutput

                'Added debug for visualisation. Enum failed
                g_objTrace.LogTrace("Navigation = " & 7)
                .Navigation = 7

                g_objTrace.LogTrace("PhysicalPage =True ")
                .PhysicalPage = True

                g_objTrace.LogTrace("TrueType = " & 1)
                .TrueType = 1

                g_objTrace.LogTrace("ZoomMode = 0")
                ' Header and footer margins are set to 0.
                .MarginFooter = 0

                g_objTrace.LogTrace("ZoomMode = 0")
                .MarginHeader = 0

                ' FIX FOR EZD-290
                ' NOTE: We MUST set these values before we set ColumnStart or ColumnEnd for some reason
                .GetMargins()
                g_objTrace.LogTrace("Device =" & .Device)
                g_objTrace.LogTrace(".X1 = " & .X1)
                g_objTrace.LogTrace(".X2 = " & .X2)
                g_objTrace.LogTrace(".Y1 = " & .Y1)
                g_objTrace.LogTrace(".Y2 = " & .Y1)

                g_objTrace.LogTrace("g_ColumnStart(.CurrentColumn) = " & .X1)

                Try
                    ' g_ColumnStart keeps the left X of each column. If reading X1 fails, the
                    ' device becomes "Display" and X1 and Y1 are forced from the margins before
                    ' being stored.
                    g_ColumnStart(.CurrentColumn) = .X1     '.X1 is changed to MarginLeft because the printing event is lost in Windows Vista/Windows 7
                Catch ex As Exception
                    .Device = "Display"
                    .X1 = .MarginLeft
                    .Y1 = .MarginTop
                    g_ColumnStart(.CurrentColumn) = .X1
                End Try
                .ShowGuides = 1
            End With
            g_objTrace.LogTrace("Printer initialised")

        Catch ex As ArithmeticException
            ' Fix for infrequent "Arithmetic overflow error converting Long to Integer" in Vista and Win7. We need to convert .Device to "Display" as when printing is not possible in Win7
            g_vsPrinter.Device = "Display"
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Prints a plain index on a new page: one line per contents entry, in key order, showing
    ''' server, database, kind, name and "page - line". It then prints the table of contents through
    ''' OutputTOC and ignores the page range that call returns.
    ''' </summary>
    Friend Sub OutputIndex()
        Dim lResult As String = ""
        Dim lCount As Integer
        Dim oIndex As tocEntry
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputIndex", "")
            NewPage(False)
            For lCount = 0 To CInt(m_tocEntries.Count - 1)
                oIndex = CType(m_tocEntries.GetByIndex(lCount), tocEntry)
                DrawPara(String.Format("{0}   {1}   {2}   {3}    {4} - {5}", oIndex.ServerName, oIndex.DatabaseName, oIndex.KindName, oIndex.Name, oIndex.PageNumber, oIndex.LineNumber))
            Next
            Dim startPage As Integer
            Dim endPage As Integer
            OutputTOC(startPage, endPage)
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    'Code to handle Line Number
    Friend Sub OutputLineNumber()
        ' Writes the next printed line number, or blanks, at the start of a code line, and then
        ' adds 1 to g_LineNumber whether or not a number was shown. When line numbers are off it
        ' only sets m_LineNumberMargin to 0, updates the status and counts the line.
        Dim lResult As String = ""
        Dim szLineNumber As String

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputLineNumber", "")
            szLineNumber = ""
            m_LineNumberMargin = 0
            If g_objOptions.LineNumbers.Print Then
                With g_vsPrinter
                    g_objTrace.LogTrace("Setfonts")
                    SetFonts(enFONTS.FONT_LINE_NUMBER, False)

                    ' "Tg" is measured so the height check covers both tall letters and letters
                    ' that drop below the line.
                    .CalcText = "Tg"

                    ' Unlike DrawPara, a line that would cross the bottom margin moves to the next
                    ' column in multi-column layouts and to a new page only with one column.
                    If .CurrentY + .TextHei > .PageHeight - .MarginBottom Then
                        If .Columns > 1 Then
                            .NewColumn()
                        Else
                            .NewPage()
                        End If
                        .GetMargins()
                        .CurrentX = .X1
                    End If

                    ' The gutter width given to DrawText is the width of nine digits in the
                    ' line-number font.
                    m_LineNumberMargin = CInt(.TextWidth("999999999"))
                    ' A LineStep of 0 is stored back as 1, so the Mod below never divides by zero.
                    If g_objOptions.LineNumbers.LineStep = 0 Then g_objOptions.LineNumbers.LineStep = 1
                    If (g_LineNumber Mod g_objOptions.LineNumbers.LineStep) = 0 Then
                        szLineNumber = g_LineNumber.ToString("00000")
                    Else
                        szLineNumber = "           "
                    End If
                    .CtlText = szLineNumber 'Show line number
                    szLineNumber = " "
                    ' A single space separates the number from the code that follows.
                    .CtlText = szLineNumber 'Add right margin for line number
                End With
            End If
            UpdateCurrentObjectActivity("Generated line " & CStr(g_LineNumber))
            g_LineNumber = g_LineNumber + 1
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the page-header font from the options (black in monochrome mode) and sets the header
    ''' and footer texts. On a new page it also exports the header for RTF. Unlike SetHeaderFooter
    ''' it does this in every printing mode.
    ''' </summary>
    Friend Sub OutputPageHeaderFooter(ByVal PageEvent As PAGE_EVENTS)
        Dim lResult As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputPageHeaderFooter", "")
            With g_vsPrinter

                .HdrFontName = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Name
                .HdrFontSize = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Size
                If g_objOptions.Printer.ColorMode Then
                    .HdrColor = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Foreground
                Else
                    .HdrColor = Color.Black
                End If
                .HdrFontBold = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Bold
                .HdrFontItalic = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Italic
                .HdrFontUnderline = g_objOptions.Fonts.Font(enFONTS.FONT_PAGE_HEADER).Underline

                .Header = GetHeaderText()
                .Footer = GetFooterText()
                If PageEvent = PAGE_EVENTS.PAGE_EVENT_NEW_PAGE Then
                    ExportHeader()
                End If
            End With
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one grid row for each entry in oPIS whose permission type text equals szPersmission and
    ''' whose grantee equals szGrantee. The columns are type, grantor, grant, with-grant and deny,
    ''' each with "X" or "". GrantWithGrant marks both the grant and the with-grant columns; Deny
    ''' marks only the deny column. Under Option Compare Text both comparisons ignore case.
    ''' </summary>
    Friend Sub OutputPermission(ByVal oGrid As clsGrid, ByVal szPersmission As String, ByVal szGrantee As String, ByVal oPIS As ObjectPermissionInfo())
        Dim lResult As String = ""
        Dim szGrant As String
        Dim szDeny As String
        Dim szWithGrant As String
        Dim opi As ObjectPermissionInfo
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputPermission", "")

            For Each opi In oPIS
                If ((opi.PermissionType.ToString = szPersmission) And (opi.Grantee = szGrantee)) Then
                    szDeny = IIf(opi.PermissionState = PermissionState.Deny, "X", "")
                    szWithGrant = IIf(opi.PermissionState = PermissionState.GrantWithGrant, "X", "")
                    szGrant = IIf(opi.PermissionState = PermissionState.Grant, "X", "")
                    If Not (szWithGrant = "") Then szGrant = szWithGrant
                    With oGrid
                        .AddColumns(opi.PermissionType.ToString, opi.Grantor, szGrant, szWithGrant, szDeny)
                    End With
                End If
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Prints an explicit-permissions section: a heading, then "None" if oPIS is empty. Otherwise,
    ''' for each distinct grantee in name order, it prints the grantee's name and type and a grid.
    ''' The grid rows come from ten OutputPermission calls in a fixed order, so rows are grouped by
    ''' permission kind. Entries whose type text matches none of the ten names do not appear.
    ''' </summary>
    Friend Sub OutputPermissions(ByVal oPIS As ObjectPermissionInfo())
        Dim lResult As String = ""
        Dim sortUsers As SortedList
        Dim intCount As Integer
        Dim oFont As clsFont
        Dim opi As ObjectPermissionInfo
        Dim oGrid As clsGrid
        Dim opiHolder As ObjectPermissionInfo

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputPermissions", "")
            oGrid = New clsGrid

            sortUsers = New SortedList
            OutputHeading(0, getControlMessageText("OutputLayout", "ExplicitPermissions"))
            If oPIS.Length = 0 Then
                OutputNone()
                Exit Sub
            End If
            For Each opi In oPIS
                Try
                    If Not sortUsers.Contains(opi.Grantee) Then
                        ' The first entry seen for each grantee is kept, and its GranteeType
                        ' labels that grantee's block.
                        sortUsers.Add(opi.Grantee, opi)
                    End If
                Catch ex As Exception

                End Try
            Next
            For intCount = 0 To sortUsers.Count - 1

                opiHolder = CType(sortUsers.GetByIndex(intCount), ObjectPermissionInfo)
                oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                SetFont(oFont.Name, 9, oFont.Foreground, True, oFont.Italic, False)
                DrawPara(opiHolder.Grantee & " [" & opiHolder.GranteeType.ToString & "]")

                With oGrid
                    ' The same clsGrid object is initialised again for each grantee, so every
                    ' block gets its own header and body.
                    .Initialise(g_vsPrinter)
                    .ColumnSeparator = vbTab
                    .RowSeparator = vbCr
                    .TableBorder = TableBorderSettings.tbAll
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TEXT)
                    SetFont(oFont.Name, oFont.Size, oFont.Foreground, False, oFont.Italic, False)
                    .SetFormatUsingString(True, getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnFormat"))
                    .SetHeaderUsingString(getControlMessageText("OutputLayout", "SchemaExplicitPermissionsColumnHeading"))
                    .OutputHeader(8)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Alter"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Control"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Delete"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Execute"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Insert"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "References"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Select"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "TakeOwnership"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "Update"), opiHolder.Grantee, oPIS)
                    OutputPermission(oGrid, getControlMessageText("OutputLayout", "ViewDefinition"), opiHolder.Grantee, oPIS)
                    .OutputBody(enFONTS.FONT_TEXT, -1)
                End With
                ' A blank paragraph separates one grantee's block from the next.
                DrawPara("")
            Next
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses what separates one object from the next, using that object kind's options. A new
    ''' page is started when the kind asks for PrintOnNewPage or the export format is DHTML or paged
    ''' HTML. Otherwise a divider line is drawn if PrintSeparatorLine is set. An unknown object name
    ''' ends in ShowError.
    ''' </summary>
    Friend Sub OutputSeparator(ByVal ObjectBeingPrinted As String)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "", "")
            g_objTrace.LogTrace("Check print separator for '" & ObjectBeingPrinted & "'")
            Dim oOO As stObjectOption = g_objOptions.ObjectOptions.Item(ObjectBeingPrinted)
            If (oOO.isRequired("PrintOnNewPage") Or (g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML) Or (g_objOptions.Export.Format = ExportFormatSettings.vpxPagedHTML)) Then
                'PrintNewPage
                PrepareNewPage()
            ElseIf oOO.isRequired("PrintSeparatorLine") Then
                OutputDividerline(enDividers.OBJECT_DIVIDER, 0)
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    'Code from VB 5.0 Syntax Highlighter
    Friend Sub OutputSQL(ByVal szSQL As String, Optional ByVal ResetLineNumber As Boolean = True)
        Dim lResult As String = ""
        Dim Current As String = ""
        Dim Size As Long
        Dim szSource As String
        Dim TokenText As String
        Dim olSpaces As Long
        Dim pStringName As String()
        Dim lui As Long
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputSQL", "")
            TokenText = ""
            pStringName = "".Split(ControlChars.NullChar)
            If g_OperationCancelled Then Exit Sub
            ' Passing False continues the numbering from the previous call, so several SQL blocks
            ' can share one sequence.
            If ResetLineNumber Then
                g_LineNumber = 1
            End If
            ' CRLF and a lone LF each become a single CR, which the vbCr branch treats as the line
            ' break.
            szSource = Replace(Replace(szSQL, vbCrLf, vbCr), vbLf, vbCr)
            ' Current always holds the character being classified; every branch must move past
            ' what it draws, so the next pass of the loop sees a new character.
            Current = GetNextChar(szSource)
            ' Set before the first line number, so every wrapped line in this block gets the
            ' continuation marker from DrawText.
            m_PrintingCodeLine = True
            g_CurrentIndentLevel = 1
            OutputLineNumber()
            Do While szSource <> "" Or Current <> vbCr
                ' Runs once per character so a cancel from the preview form can end the loop at
                ' the next check.
                DoEvents()
                If g_OperationCancelled Then
                    Exit Do
                End If
                Select Case Current
                    ' A line break ends the paragraph, writes the next line number and works out
                    ' the new line's indent level.
                    Case vbCr
                        DrawPara("")
                        OutputLineNumber()
                        g_CurrentIndentLevel = 1
                        ' The count includes the first non-space character: "   SELECT" (three
                        ' spaces) gives level 5, and a line with no leading space gives level 2.
                        For olSpaces = 1 To Len(szSource)
                            g_CurrentIndentLevel = g_CurrentIndentLevel + 1
                            If Mid(szSource, olSpaces, 1) <> " " Then Exit For

                        Next
                        Current = GetNextChar(szSource)
                    Case "/"
                        If PeekNextChar(szSource) = "*" Then ' A comment begins

                            SetFonts(enFONTS.FONT_COMMENT, False)
                            DrawText(Current)

                            Do While szSource <> ""
                                Current = GetNextChar(szSource)
                                If Current = vbCr Then
                                    DrawPara("")
                                    OutputLineNumber()
                                    ' The comment font is applied again because OutputLineNumber
                                    ' switched to the line-number font.
                                    SetFonts(enFONTS.FONT_COMMENT, False)
                                Else
                                    DrawText(Current)
                                End If
                                If StartsWith(szSource, "*/") Then ' Check for end of comment

                                    DrawText("*/")
                                    Current = GetNextChar(szSource)
                                    Current = GetNextChar(szSource)
                                    Current = GetNextChar(szSource)
                                    Exit Do

                                End If
                            Loop
                        Else
                            SetFonts(enFONTS.FONT_IDENTIFIER, False)
                            DrawText(Current)
                            Current = GetNextChar(szSource)
                        End If

                    ' A run of spaces is counted and drawn as one string: four spaces give Size 4
                    ' and "    ".
                    Case " "
                        Size = 0

                        Do While Current = " " And Not Current = vbCr
                            Current = GetNextChar(szSource)
                            Size = Size + 1
                        Loop
                        DrawText(" ".PadLeft(Size))
                    ' An identifier starts with @, a letter or _ and continues through letters,
                    ' digits, _, . and $, so "dbo.Orders" and "@p1" are each one token.
                    Case "@", "a" To "z", "A" To "Z", "_"
                        TokenText = Current

                        Do
                            Current = GetNextChar(szSource)
                            Select Case Current
                                Case "a" To "z", "A" To "Z", "0" To "9", "_", ".", "$"
                                    TokenText = TokenText & Current
                                Case Else
                                    Exit Do
                            End Select
                        Loop
                        ' The whole token, dots included, is looked up as a SQL keyword to choose
                        ' between the keyword and identifier fonts.
                        If g_objKeywords.isKeyword(TokenText, enSupportedLanguages.SQL) Then
                            SetFonts(enFONTS.FONT_KEYWORD, False)
                        Else
                            SetFonts(enFONTS.FONT_IDENTIFIER, False)
                        End If

                        DrawText(TokenText)
                    ' If the next character is "-", the rest of the line is drawn in the comment
                    ' font. The ending CR is left in Current, so the line-break branch handles it
                    ' next.
                    Case "0" To "9", "$", "-", "+"
                        Select Case PeekNextChar(szSource)
                            Case "-" 'Ignore negative signs unless they start a comments.
                                SetFonts(enFONTS.FONT_COMMENT, False)
                                DrawText(Current)
                                Do
                                    Current = GetNextChar(szSource)
                                    Select Case Current
                                        Case vbCr, ""
                                            Exit Do
                                        Case Else
                                            DrawText(Current)
                                    End Select
                                Loop
                            Case Else
                                ' Otherwise a number-like token is built from digits, the letters
                                ' a-f and "-", so "1e-3" stays one token; "0x1F" ends at "x",
                                ' which then starts an identifier.
                                TokenText = Current
                                Do
                                    Current = GetNextChar(szSource)
                                    Select Case Current
                                        Case "0" To "9", "a" To "f", "A" To "F", "-"
                                            TokenText = TokenText & Current
                                        Case Else
                                            Exit Do
                                    End Select
                                Loop
                                SetFonts(enFONTS.FONT_TEXT, False)
                                DrawText(TokenText)
                        End Select
                    ' A single-quoted string is drawn in the string font. A doubled quote stays
                    ' inside the string: in 'it''s' the second quote is followed by another, so
                    ' drawing continues. A quote followed by anything else ends the string, and
                    ' that character becomes Current. A CR also ends the string and is left for
                    ' the line-break branch.
                    Case "'" ' A quoted string (or part of one) want characters in the string to remain unchanged

                        SetFonts(enFONTS.FONT_STRING, False)
                        DrawText(Current)
                        Do
                            Current = GetNextChar(szSource)
                            Select Case Current
                                Case "'"
                                    DrawText(Current)
                                    Current = GetNextChar(szSource)
                                    If Current <> "'" Then Exit Do
                                    DrawText(Current)
                                Case vbCr, ""
                                    Exit Do
                                Case Else
                                    DrawText(Current)
                            End Select
                        Loop
                    ' A double-quoted string ends at the next double quote or line end; doubled
                    ' quotes get no special handling.
                    Case """" ' A quoted string (or part of one) want characters in the string to remain unchanged

                        SetFonts(enFONTS.FONT_STRING, False)
                        DrawText(Current)
                        Do
                            Current = GetNextChar(szSource)
                            Select Case Current
                                Case """"
                                    DrawText(Current)
                                    Current = GetNextChar(szSource)
                                    Exit Do
                                Case vbCr, ""
                                    Exit Do
                                Case Else
                                    DrawText(Current)
                            End Select
                        Loop
                    Case "$"
                        SetFonts(enFONTS.FONT_IDENTIFIER, False)
                        DrawText(Current)
                        Do
                            Current = GetNextChar(szSource)
                            Select Case Current
                                Case " ", ","
                                    DrawText(Current)
                                    Current = GetNextChar(szSource)
                                    Exit Do
                                Case vbCr, ""
                                    Exit Do
                                Case Else
                                    DrawText(Current)
                            End Select
                        Loop
                        lui = lui + 1
                        pStringName(lui) = TokenText
                    ' Any other character, such as punctuation or operators, is drawn by itself in
                    ' the identifier font.
                    Case Else
                        SetFonts(enFONTS.FONT_IDENTIFIER, False)
                        DrawText(Current)
                        Current = GetNextChar(szSource)
                End Select
            Loop
            ' Ends the last line; the continuation-marker flag is then cleared.
            DrawPara("")
            m_PrintingCodeLine = False
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a new page, refreshes header and footer, and moves X back to the left edge. The
    ''' static flag makes a call that arrives while a page break is already running return at once.
    ''' </summary>
    Friend Sub PrepareNewPage()
        Dim lResult As String = ""
        Static g_BeginNewPage As Boolean
        Try
            If g_BeginNewPage Then Exit Sub
            g_BeginNewPage = True
            NewPage(False)
            SetHeaderFooter(PAGE_EVENTS.PAGE_EVENT_NEW_PAGE)
            With g_vsPrinter
                .GetMargins()
                .CurrentX = .X1
            End With
            g_BeginNewPage = False
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of FindString. Each pass searches from the start of the control
    ''' and overwrites the match through SelectedText, so only the text changes and the formatting
    ''' around it is kept. The loop ends when Find returns -1. Setting lFindPos to 1 only makes sure
    ''' the loop runs once.
    ''' </summary>
    Private Sub rtfReplace(ByRef ctrl As System.Windows.Forms.RichTextBox, ByVal FindString As String, ByVal ReplaceString As String)
        Dim lFindPos As Integer
        Dim lResult As String = ""
        lFindPos = 1
        While lFindPos >= 0
            lFindPos = ctrl.Find(FindString, RichTextBoxFinds.None)
            If (lFindPos >= 0) Then
                ctrl.Select(lFindPos, FindString.Length)
                ctrl.SelectedText = ReplaceString
            End If
        End While
    End Sub
    ''' <summary>
    ''' Replaces each "&lt;NAME&gt;" in the control with the value of environment variable NAME when
    ''' Environ returns a value, and leaves it in place otherwise. After a replacement the search
    ''' resumes at the same start, so the inserted text is scanned too. An unmatched tag, or an
    ''' empty "&lt;&gt;", moves the start one past the "&lt;". A "&lt;" with no later "&gt;" ends
    ''' the scan.
    ''' </summary>
    Friend Sub rtfReplaceEnvironmentVariables(ByRef ctrl As System.Windows.Forms.RichTextBox)
        Dim bContinue As Boolean
        Dim loc_start, loc_end, lStart As Integer
        Dim szEnv As String = ""
        Dim sVariable As String
        Dim lResult As String = ""
        Dim szEnvValue As String

        sVariable = ""
        bContinue = True
        lStart = 0
        While (bContinue = True)
            lStart = ctrl.Find("<", lStart, RichTextBoxFinds.None)
            If lStart >= 0 Then
                loc_start = lStart
                loc_end = ctrl.Find(">", loc_start + 1, RichTextBoxFinds.None)
                If loc_end <= 0 Then
                    bContinue = False
                ElseIf loc_end > loc_start + 1 Then
                    ctrl.SelectionStart = loc_start + 1
                    ctrl.SelectionLength = loc_end - loc_start - 1
                    szEnv = ctrl.SelectedText
                    ctrl.SelectionStart = loc_start
                    ctrl.SelectionLength = loc_end - loc_start + 1
                    szEnvValue = Environ(szEnv)

                    If Not (szEnvValue Is Nothing) Then
                        ctrl.SelectedText = szEnvValue
                    Else
                        lStart = lStart + 1
                    End If
                Else
                    lStart = lStart + 1
                End If
            Else
                bContinue = False
            End If
        End While
    End Sub

    ''' <summary>
    ''' Applies name, size, bold, italic and underline to the control. The colour is used only in
    ''' colour mode; otherwise text is black.
    ''' </summary>
    Friend Sub SetFont(ByVal fntName As String, ByVal fntSize As Integer, ByVal fntColor As Color,
                        Optional ByVal fntBold As Boolean = False, Optional ByVal fntItalic As Boolean = False, Optional ByVal fntUnderline As Boolean = False)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetFont", "")
            With g_vsPrinter
                .FontName = fntName
                .FontSize = fntSize
                If g_objOptions.Printer.ColorMode Then
                    .TextColor = fntColor
                Else
                    .TextColor = Color.Black
                End If
                .FontBold = fntBold
                .FontItalic = fntItalic
                .FontUnderline = fntUnderline
            End With
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the configured font for FontFor through SetFont, then forces black text in
    ''' monochrome mode.
    ''' </summary>
    Friend Sub SetFonts(ByVal FontFor As enFONTS, ByVal Header As Boolean)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetFonts", "")
            Dim vFont As clsFont = g_objOptions.Fonts.Font(FontFor)
            SetFont(vFont.Name, vFont.Size, vFont.Foreground, vFont.Bold, vFont.Italic, vFont.Underline)

            'set font bold and italic accordingly
            'for headers
            If Header Then
                vFont = Nothing
                If Not vFont Is Nothing Then
                    With g_vsPrinter
                        If vFont.Bold Then .FontBold = vFont.Bold
                        If vFont.Italic Then .FontItalic = vFont.Italic
                    End With
                End If
            End If
            If g_objOptions.Printer.ColorMode = False Then
                g_vsPrinter.TextColor = Color.Black
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes header and footer only in object-details mode, so cover-sheet and contents pages
    ''' keep what they set. A new page's header also goes into an RTF export.
    ''' </summary>
    Friend Sub SetHeaderFooter(ByVal PageEvent As PAGE_EVENTS)
        Dim lResult As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "SetHeaderFooter", "")

            If g_CurrentPrintingMode = enPrinting.PRINTING_OBJECT_DETAILS Then

                With g_vsPrinter
                    .Header = GetHeaderText()
                    .Footer = GetFooterText()
                    If PageEvent = PAGE_EVENTS.PAGE_EVENT_NEW_PAGE Then ExportHeader()

                End With
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the control's style table: it clears all styles, then adds one style for each
    ''' configured font through UpdateStyle.
    ''' </summary>
    Friend Sub UpdatePrinterStyles()
        Dim lResult As String = ""
        Dim sf As IDictionaryEnumerator
        Dim vFont As clsFont
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "UpdatePrinterStyles", "")
            g_vsPrinter.Styles.Clear()
            sf = g_objOptions.Fonts.GetEnumerator
            While sf.MoveNext()
                vFont = sf.Value
                UpdateStyle(vFont.FontFor)
            End While
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the named font to the control first and then adds a style under that name, so the
    ''' control is set to that font when the style is added. The control is left with this font
    ''' selected afterwards.
    ''' </summary>
    Friend Sub UpdateStyle(ByVal Name As String)
        Dim lResult As String = ""
        Dim vFont As clsFont
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "UpdateStyle", "")
            vFont = g_objOptions.Fonts.Font(Name)
            With vFont
                SetFont(.Name, .Size, .Foreground, .Bold, .Italic, .Underline)
            End With
            g_vsPrinter.Styles.Add(Name.ToString, 1)
            vFont = Nothing
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the exported document with its associated program. For DHTML exports the path comes
    ''' from g_ExportFile. For paged output the first page file is tried first: "report.htm" becomes
    ''' "report1.htm" in the same folder, falling back to the base name. Any other format opens
    ''' DocName. A ShellExecute result from 0 to 32 is an error: "no association" offers the Open
    ''' With dialog, and other codes show a message.
    ''' </summary>
    Friend Sub ViewExportedFile(ByVal DocName As String)
        Dim lResult As String = ""
        Dim bLength As Long
        Dim rc2 As Long
        Dim szMessage As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "ViewExportedFile", "")

            If (g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML) Or (g_objOptions.Export.Format = ExportFormatSettings.vpxPagedDHMTL) Then
                Dim strFileNameOnly As String
                Dim strPath As String = ""
                strPath = IO.Path.GetDirectoryName(IO.Path.GetFullPath(g_ExportFile))
                strFileNameOnly = IO.Path.GetFileNameWithoutExtension(g_ExportFile)

                Dim strExt As String = ""
                strExt = IO.Path.GetExtension(g_ExportFile)

                If g_objOptions.Export.Format = ExportFormatSettings.vpxDHTML Then
                    rc2 = ShellExecute(0, "Open", strPath + "\" + strFileNameOnly & strExt, 0, 0, SW_SHOWNORMAL)
                Else
                    'paginated DHMTL
                    If (IO.File.Exists(strPath & "\" & strFileNameOnly & "1" & strExt)) Then
                        rc2 = ShellExecute(0, "Open", strPath + "\" + strFileNameOnly & "1" & strExt, 0, 0, SW_SHOWNORMAL)
                    Else
                        rc2 = ShellExecute(0, "Open", strPath + "\" + strFileNameOnly & strExt, 0, 0, SW_SHOWNORMAL)
                    End If
                End If
            Else
                rc2 = ShellExecute(0, "Open", DocName, 0, 0, SW_SHOWNORMAL)
            End If
            If rc2 = SE_ERR_NOASSOC Then
                rc2 = MsgBox("The exported file cannot be viewed as there is no application associated with this file type. " & vbCr & vbCr & "Do you want to locate an application for viewing this file?", vbYesNo + vbQuestion)
                If rc2 = vbYes Then
                    'Show the user the default dialog box for opening a file.
                    Shell("rundll32.exe shell32.dll,OpenAs_RunDLL " & DocName, AppWinStyle.NormalFocus)
                End If
            Else
                ' Only results from 0 to 32 count as errors; any larger value means the document
                ' was opened, and nothing more happens.
                If rc2 >= 0& And rc2 <= 32 Then
                    Select Case rc2
                        Case 0 : bLength = 7& : szMessage = "Out of memory"
                        Case ERROR_FILE_NOT_FOUND : bLength = 53 : szMessage = "File not found"
                        Case ERROR_PATH_NOT_FOUND : bLength = 76 : szMessage = "Path not found"
                        Case ERROR_BAD_FORMAT : szMessage = "The executable file is invalid or corrupt"
                        Case SE_ERR_ACCESSDENIED : bLength = 75 : szMessage = "Path/file access error"
                        Case 27 : szMessage = "This file type does not have a valid file association."
                        Case SE_ERR_DDEBUSY : bLength = 285
                            szMessage = "The file could not be opened because the target application is busy. Please try again in a moment."
                        Case SE_ERR_DDEFAIL : bLength = 285
                            szMessage = "The file could not be opened because the DDE transaction failed. Please try again in a moment."
                        Case SE_ERR_DDETIMEOUT
                            bLength = 286
                            szMessage = "The file could not be opened due to time out. Please try again in a moment."
                        Case SE_ERR_DLLNOTFOUND : bLength = 48 : szMessage = "The specified dynamic-link library was not found."
                        Case SE_ERR_NOASSOC : szMessage = "No application is associated with this file type."
                        Case SE_ERR_OOM : bLength = 7& : szMessage = "Out of memory"
                        Case SE_ERR_SHARE : bLength = 75 : szMessage = "A sharing violation occurred."
                        Case Else
                            If rc2 <> 33 Then
                                szMessage = "An error occurred occurred whilst trying to open or print the selected file."
                            End If
                    End Select
                    If Trim(szMessage) <> "" Then
                        MsgBox("Failure to open the exported file. " & szMessage, vbCritical)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a divider kind in m_OutputDivider; OutputDividerline takes its divider as a parameter
    ''' rather than reading this property.
    ''' </summary>
    Public Property DrawDivider() As enDividers
        Get
            Return m_OutputDivider
        End Get
        Set(ByVal Value As enDividers)
            m_OutputDivider = Value
        End Set
    End Property

    ''' <summary>
    ''' Prints the table of contents from m_tocEntries when PrintTOC is on, on a new single-column
    ''' page titled "Table of Contents". Each entry's Path is split on "." into levels (server,
    ''' database, kind, name). A level is printed, indented three spaces per level with a dotted
    ''' leader and the entry's page number, only when it differs from the previous entry's segment
    ''' at that level. For example, "S.D.Table.A" prints four lines, a following "S.D.Table.B"
    ''' prints only "B", and "S.D.View.V" prints "View" and "V". StartPage is -1 on error.
    ''' </summary>
    Friend Sub OutputTOC(ByRef StartPage As Integer, ByRef EndPage As Integer)

        'Accumulate the IDs for each level and create child entries.
        'Need to init the list of IDs with empty strings.
        'We do not forget the ID entry that existed previously.
        'When the new ID does not match the previous one, we output a line for it.
        'Whenever we do so, we must reinitialise everything below that level.

        Dim lResult As String = ""
        Dim lFillChar As Char = "."
        Dim lPadding As Double
        Dim oFont As clsFont
        Dim szPageNumber As String = ""
        Dim lLevel As Integer = -1
        Dim cnt As Integer
        Dim xCnt As Integer
        Dim tocPath As String = ""
        Dim ss() As String = Nothing
        Dim toc As tocEntry
        Dim s() As String
        Dim objTag As DictionaryEntry
        Dim refreshIDs As Integer
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "OutputTOC", "")
            If g_objOptions.General.PrintTOC Then
                g_CurrentPrintingMode = enPrinting.PRINTING_TOC
                g_TocPageNumber = 0
                With g_vsPrinter
                    .Columns = 1
                    .NewPage()
                    ' After NewPage the page count is this contents page's number, which is
                    ' returned as StartPage.
                    StartPage = .PageCount
                    oFont = g_objOptions.Fonts.Font(enFONTS.FONT_TABLE_OF_CONTENTS)
                    ' The title uses the contents font's face at size 14, bold and dark blue,
                    ' whatever that font's own settings are.
                    SetFont(oFont.Name, 14, Color.DarkBlue, True, False, False)
                    .Paragraph = "Table of Contents"
                    SetFonts(enFONTS.FONT_TABLE_OF_CONTENTS, False)
                    For Each objTag In m_tocEntries
                        toc = CType(objTag.Value, tocEntry)
                        s = Split(toc.Path, ".")
                        ' For the first entry the "previous" segments are all empty, so every
                        ' level of it counts as changed and is printed.
                        If ss Is Nothing Then
                            ss = Split(toc.Path, ".")
                            For cnt = 0 To ss.Length - 1
                                ss(cnt) = ""
                            Next
                        End If
                        ' Only the levels both paths have are compared; levels the current path
                        ' has beyond those are printed by the second loop.
                        refreshIDs = ss.Length - 1
                        If ss.Length > s.Length Then refreshIDs = s.Length - 1
                        For cnt = 0 To refreshIDs
                            ' A tab inside a segment is printed as a dot.
                            s(cnt) = s(cnt).Replace(vbTab, ".")
                            If s(cnt) <> ss(cnt) Then
                                .TextAlign = TextAlignSettings.taLeftBottom
                                DrawText(Space(cnt * 3) & s(cnt))
                                szPageNumber = toc.PageNumber
                                .GetMargins()
                                ' X2 and CurrentX are this module's wrappers over the control. The
                                ' leader length is the space left after the page number, counted
                                ' in dot widths: 3000 left, a page number 200 wide and a dot 100
                                ' wide give 28. PadLeft(28) then produces 26 dots before "12". A
                                ' negative result becomes 1, which adds no dots.
                                lPadding = (X2 - CurrentX - .TextWidth(szPageNumber)) / .TextWidth(".")
                                If (lPadding < 0) Then lPadding = 1
                                .TextAlign = TextAlignSettings.taCenterBottom
                                DrawPara(szPageNumber.PadLeft(lPadding, lFillChar))


                                ' A changed level makes every deeper level print again, even if
                                ' its text matches the previous entry's, so a new database lists
                                ' its kind again.
                                For xCnt = cnt + 1 To refreshIDs
                                    ss(xCnt) = ""
                                Next
                            End If
                        Next

                        ' After the comparison loop, cnt is one past the last compared level, so
                        ' this prints only extra levels of a longer path.
                        For xCnt = cnt To s.Length - 1
                            .TextAlign = TextAlignSettings.taLeftBottom
                            DrawText(Space(xCnt * 3) & s(xCnt))
                            .TextAlign = TextAlignSettings.taCenterBottom
                            szPageNumber = toc.PageNumber
                            .GetMargins()
                            lPadding = (X2 - CurrentX - .TextWidth(szPageNumber)) / .TextWidth(".")
                            If (lPadding < 0) Then lPadding = 1
                            DrawPara(szPageNumber.PadLeft(lPadding, lFillChar))
                        Next
                        ' The current segments become the "previous" ones for the next entry, with
                        ' tabs turned into dots the same way as in the printed text.
                        ss = Split(toc.Path, ".")
                        'Remove tabs
                        For xCnt = 0 To ss.Length - 1
                            ss(xCnt) = ss(xCnt).Replace(vbTab, ".")
                        Next
                    Next
                    EndPage = .CurrentPage
                End With
            End If
        Catch ex As Exception
            ShowError(ex, lResult)
            StartPage = -1
        End Try
    End Sub

    ''' <summary>
    ''' Read-only wrappers over the control's position and edges, so OutputTOC's formulas can use
    ''' bare names such as X2 and CurrentX.
    ''' </summary>
    Private ReadOnly Property CurrentY() As Double
        Get
            Return g_vsPrinter.CurrentY
        End Get
    End Property
    Private ReadOnly Property CurrentX() As Double
        Get
            Return g_vsPrinter.CurrentX
        End Get
    End Property

    Private ReadOnly Property X1() As Double
        Get
            Return g_vsPrinter.X1
        End Get
    End Property

    Private ReadOnly Property Y1() As Double
        Get
            Return g_vsPrinter.Y1
        End Get
    End Property

    Private ReadOnly Property Y2() As Double
        Get
            Return g_vsPrinter.Y2
        End Get
    End Property
    Private ReadOnly Property X2() As Double
        Get
            Return g_vsPrinter.X2
        End Get
    End Property

#Region "Printer property getters"

    ''' <summary>
    ''' Read-only wrappers over the control's margins, page size and left indent, returned as
    ''' Double.
    ''' </summary>
    Private ReadOnly Property MarginLeft() As Double
        Get
            Return g_vsPrinter.MarginLeft
        End Get
    End Property

    Private ReadOnly Property MarginTop() As Double
        Get
            Return g_vsPrinter.MarginTop
        End Get
    End Property

    Private ReadOnly Property MarginBottom() As Double
        Get
            Return g_vsPrinter.MarginBottom
        End Get
    End Property
    Private ReadOnly Property MarginRight() As Double
        Get
            Return g_vsPrinter.MarginRight
        End Get
    End Property

    Private ReadOnly Property PageWidth() As Double
        Get
            Return g_vsPrinter.PageWidth
        End Get
    End Property
    Private ReadOnly Property PageHeight() As Double
        Get
            Return g_vsPrinter.PageHeight
        End Get
    End Property

    Private ReadOnly Property IndentLeft() As Double
        Get
            Return g_vsPrinter.IndentLeft
        End Get
    End Property

#End Region

End Module
