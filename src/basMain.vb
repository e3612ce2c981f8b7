Imports System.Xml

Module basMain

#Region " Contant and Dll Definitions "
    Const COMPONENT_NAME As String = "basMain"

    Declare Function HTMLHelp_ContextId Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWnd As IntPtr, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer
    Friend Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Friend Declare Function GetDesktopWindow Lib "user32" () As IntPtr
    Friend Declare Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hwndCaller As IntPtr, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As IntPtr
    Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Integer
    Declare Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Structure BITMAPINFOHEADER
        Public biSize As Long
        Public biWidth As Long
        Public biHeight As Long
        Public biPlanes As Integer
        Public biBitCount As Integer
        Public biCompression As Long
        Public biSizeImage As Long
        Public biXPelsPerMeter As Long
        Public biYPelsPerMeter As Long
        Public biClrUsed As Long
        Public biClrImportant As Long
    End Structure

    Public Structure RGBQUAD
        Friend rgbBlue As Byte
        Friend rgbGreen As Byte
        Friend rgbRed As Byte
        Friend rgbReserved As Byte
    End Structure

    Public Structure BITMAPINFO
        Public bmiHeader As BITMAPINFOHEADER
        Public bmiColors As RGBQUAD
    End Structure
    Friend Enum enDividerKind
        MIN
        DIVIDER_NONE
        DIVIDER_LINE
        DIVIDER_NEW_PAGE
        MAX
    End Enum
    Friend Enum AdjustmentReason
        MIN
        NEW_COLUMN
        NEW_PAGE
        MAX
    End Enum
    Friend Enum enFormBitmapsPrintLocations
        MIN
        PRINT_BEFORE_FORM_CODE
        PRINT_AFTER_FORM_CODE
        MAX
    End Enum
    Friend Enum enFormBitmapsAlignments
        MIN
        ALIGN_LEFT
        ALIGN_CENTER
        ALIGN_RIGHT
        MAX
    End Enum
    Friend Enum enFormBitmapsNewPage
        NEW_PAGE_AFTER_BITMAP
        NEW_PAGE_BEFORE_BITMAP
    End Enum
    Friend Enum enDividers
        MIN
        OBJECT_DIVIDER
        MAX
    End Enum
    Friend Enum enPrintProcedureIndex
        MIN
        pxa_NEVER
        pxa_END_OF_CLASS_MODULE
        pxa_END_OF_PROJECT_ITEM
        pxa_END_OF_PROJECT
        pxa_END_OF_SOLUTION
        MAX
    End Enum
    Friend Enum enResetLineNumber
        MIN
        RESET_LINE_NUMBER__NEVER
        RESET_LINE_NUMBER_START_OF_PAGE
        RESET_LINE_NUMBER_START_OF_PROCEDURE
        RESET_LINE_NUMBER_START_OF_PROJECT_ITEM
        MAX
    End Enum
    Friend Enum ExportFormatSettings
        vpxHTML
        vpxDHTML
        vpxPagedHTML
        vpxPagedDHMTL
        vpxRTF

        vpxPDF = 99
        MAX = 100
    End Enum
    Friend Enum PAGE_EVENTS
        PAGE_EVENT_NEW_PAGE
        PAGE_EVENT_END_PAGE
    End Enum
    Friend Enum Parsing_State
        Parsing_selector = 1
        Parsing_property_name = 2
        Parsing_property_value = 3
        Parsing_element = 4
    End Enum
    Friend Enum enOptionsTabs
        TBMAIN_PAGE_SETUP
        TBMAIN_MARGINS
        TBMAIN_ORIENTATION
        TBMAIN_ADVANCED
        TBMAIN_HEADER_FOOTER
        TBMAIN_FONTS
        TBMAIN_GENERAL
        TBMAIN_DIVIDERS
        TBMAIN_OBJECT_OUTPUT_OPTIONS
    End Enum
    Friend Enum enOperations
        NO_OPERATION
        PRINT_OPERATION
        PREVIEW_OPERATION
        EXPORT_OPERATION
    End Enum
    Friend Enum enOutputType
        EXPORT
        PREVIEW
        [Print]
    End Enum
    Friend Enum enProgressMeter
        pmPROJECT
        pmPROJECT_ITEM
        pmMEMBER
        pmINDEX
    End Enum
    Friend Enum enSupportedLanguages
        BASIC = 1
        CSHARP = 2
        JSHARP = 3
        JSCRIPT = 4
        HTML = 5
        CSS = 6
        SQL = 7
        NONE = 8
    End Enum
    Friend Enum enPrinting
        PRINTING_OBJECT_DETAILS = 1
        PRINTING_INDEX = 2
        PRINTING_ORDER_FORM = 3
        PRINTING_COVER_SHEET = 4
        PRINTING_TOC = 5
        PRINTING_NOTHING = 6
    End Enum
    Public Enum enHTMTagKind
        HTMLTagKind_HTML
        HTMLTagKind_Script
    End Enum


#End Region
#Region " Option Managed Constants "
    Public Enum enDetailLevel
        dlPrintBoundColumns
        dlPrintBoundDataTypes
        dlPrintChecks
        dlPrintDependencies
        dlPrintExtendedProperties
        dlPrintIndices
        dlPrintKeys
        dlPrintMembers
        dlPrintOnNewPage
        dlPrintOwnedObjects
        dlPrintOwnedSchemas
        dlPrintPermissions
        dlPrintProperties
        dlPrintRoles
        dlPrintScript
        dlPrintSecurables
        dlPrintServerRoles
        dlPrintTriggers
        dlPrintUserMapping
        dlSortFields
    End Enum
#End Region
#Region " Data Types "
    Public Enum enApplicationStates
        STATE_CONNECTED
        STATE_DISCONNECTED
        STATE_PRINTING
        STATE_LOADING

    End Enum
#Region " Structures "

    Public Structure stMainWindow
        Public Left As Integer
        Public Top As Integer
        Public Height As Integer
        Public Width As Integer
        Public HSplitter As Integer
        Public VSplitter As Integer
        Public FontName As String
    End Structure
    Public Structure stHeaderCodes
        Public Center As String
        Public Left As String
        Public Right As String
    End Structure
    Public Structure stFooterCodes
        Public Center As String
        Public Left As String
        Public Right As String
    End Structure
    Public Structure stLine
        Public Color As Color
        Public Thickness As Long
    End Structure

    Public Structure stMargins
        Public Bottom As Decimal
        Public Left As Decimal
        Public MeasuringSystem As String
        Public Right As Decimal
        Public Top As Decimal
    End Structure
    Public Structure clsFont
        Dim Name As String
        Dim Size As Short
        Dim Color As System.Drawing.Color
        Dim Bold As Boolean
        Dim Italic As Boolean
        Dim Underline As Boolean
        Dim CanUseEditorSetting As Boolean
    End Structure
    '********************************************************************
    ' Structures used to store bitmap settings
    '********************************************************************
    Public Structure stBitmaps
        Dim IncludeBitmaps As Boolean
        Dim Directory As String
        Dim FileExtension As String
        Dim Alignment As enFormBitmapsAlignments
        Dim NewPageAfter As Boolean
    End Structure

    Public Structure stExport
        Dim Format As ExportFormatSettings
        Dim ViewExportedFile As Boolean
        Dim Path As String
        Dim ExportDirectory As String
    End Structure

    Public Structure stGeneral
        Dim CoverSheetFileName As String
        Dim PrintIndex As Boolean
        Dim PrintTOC As Boolean
        Dim TabSize As Integer
        Dim WatermarkBitmapFile As String
    End Structure

    Public Structure stLineNumbers
        Dim LineStep As Integer
        Dim Print As Boolean
    End Structure

    Public Structure stPreview
        Dim WindowCoordinates As String
        Dim Zoom As Double
        Dim ZoomMode As VSPrinter7Lib.ZoomModeSettings
    End Structure

    Public Structure stPrinter
        Dim PrintQuality As VSPrinter7Lib.PrintQualitySettings
        Dim ScaleOutput As Integer
        Dim LineSpacing As Integer
        Dim Device As String
        Dim ColorMode As Boolean
        Dim PaperSize As VSPrinter7Lib.PaperSizeSettings
        Dim Duplex As VSPrinter7Lib.DuplexSettings
        Dim PaperBin As VSPrinter7Lib.PaperBinSettings
    End Structure

    Public Structure clsFontsFor
        Dim Name As String
        Dim DisplayName As String
        Dim InternalName As String
        Dim UerCustomizable As Boolean
        Dim Font As clsFont
    End Structure

    Public Structure stRegistration
        Dim UserName As String
        Dim RegistrationCode As String
        Dim Registered As Boolean
        Dim UpgradeRegistrationCode As String
    End Structure

    Public Structure stPageLayout
        Dim Columns As Integer
        Dim Landscape As Boolean
        Dim Border As VSPrinter7Lib.PageBorderSettings
        Dim HeaderCodes As stHeaderCodes
        Dim FooterCodes As stFooterCodes
        Dim Margins As stMargins
    End Structure

    Public Structure stConnection
        Dim ServerName As String
        Dim UserName As String
        Dim State As enApplicationStates
        Dim Timeout As Integer
        Dim WorkingDatabase As String
        Dim Authentication As String
        Dim ServerTypes As Integer
        Dim LastRun As String
    End Structure

    Public Structure stDatabaseObject
        Dim Name As String
        Dim Checked As Boolean
        Dim Show As Boolean
        Public Sub New(ByVal Name As String, ByVal Checked As Boolean, ByVal Show As Boolean)
            Me.Name = Name
            Me.Checked = Checked
            Me.Show = Show
        End Sub
    End Structure

    Public Structure stTreeNodeTag
        Dim PopulateOnExpand As Boolean
        Dim NodeKind As String
        Dim DatabaseObject As Object
    End Structure

    Public Structure stObjectOption
        Private m_Name As String
        Private m_Attributes As Hashtable
        Private m_Properties As Hashtable

        Default Friend Property DetailLevel(ByVal DetailID As enDetailLevel) As Boolean
            Get
                Dim DetailName As String
                DetailName = DetailID.ToString.Substring(2)

                If Attributes.ContainsKey(DetailName) Then
                    Dim value As clsAttribute = CType(Attributes(DetailName), clsAttribute)
                    If value.Value.Trim = "0" Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End Get
            Set(ByVal Value As Boolean)
                Dim DetailName As String
                DetailName = DetailID.ToString.Substring(2)

                If Attributes.ContainsKey(DetailName) Then
                    Dim attr As clsAttribute = CType(Attributes(DetailName), clsAttribute)
                    If Value Then
                        attr.Value = "1"
                    Else
                        attr.Value = "0"
                    End If
                End If
            End Set
        End Property

        Friend Function isRequired(ByVal DetailID As enDetailLevel)
            Dim DetailName As String
            Try
                DetailName = DetailID.ToString.Substring(2)

                If Attributes.ContainsKey(DetailName) Then
                    Dim attr As clsAttribute = CType(Attributes(DetailName), clsAttribute)
                    Return (attr.Value.Trim <> "0")
                Else
                    Return False
                End If
            Catch ex As Exception
                Return True
            End Try
        End Function
        Friend ReadOnly Property isPropertyToOutput(ByVal Name As String)
            Get
                Dim prop As stProperty
                If m_Properties Is Nothing Then
                    Return True
                End If
                If m_Properties.ContainsKey(Name) Then

                    prop = CType(m_Properties(Name), stProperty)
                    Return prop.Output
                Else
                    Return False
                End If
            End Get
        End Property
        Friend Property Attributes() As Hashtable
            Get
                Return m_Attributes
            End Get
            Set(ByVal value As Hashtable)
                m_Attributes = value
            End Set
        End Property
        Friend Property Properties() As Hashtable
            Get
                Return m_Properties
            End Get
            Set(ByVal value As Hashtable)
                m_Properties = value
            End Set
        End Property
        Friend Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal Value As String)
                m_Name = Value
            End Set
        End Property

    End Structure

    Public Structure stObjectOptions
        Friend IncludeSystemObjects As Boolean
        Friend PrintChecks As Boolean
        ' Dependencies is the equivalent of Disables
        Friend PrintDependencies As Boolean
        Friend PrintIndex As Boolean
        Friend PrintIndices As Boolean
        Friend PrintKeys As Boolean
        Friend PrintOnNewPage As Boolean
        Friend PrintOwnedObjects As Boolean
        Friend PrintPermissions As Boolean
        Friend PrintProperties As Boolean
        Friend PrintSeparatorLine As Boolean
        Friend PrintTriggers As Boolean
        Friend SortFields As Boolean
    End Structure

    Friend Structure stDivider
        Public Kind As enDividerKind
        Public Line As stLine
    End Structure

#End Region
#End Region

    Friend Enum enCustomImages
        imgClass ' key of the class signature image
        imgProjectItem  ' key of the bitmap to use for the class projec item
        imgMethod '     key of the method icon
        imgModule '     key of the module icon
        imgNamespace ' key of the namespace icon
        imgProject '     key of the project icon
        imgProperty '    key of the property icon
        imgSolution '    key of the solution icon
        imgStructure '  key of the structure icon
        imgVariable '    key of the variable icon
        imgOpenFolder '  key of the open folder icon
        imgClosedFolder ' key of the closed folder icon
    End Enum
    Friend Enum enCommonMessages
        COMMON_MESSAGE_NOTHING_SELECTED_TO_PROCESS = 106
    End Enum
    Friend Structure TokenEntry
        Public Kind As TOKEN_KINDS
        Public Attribute As Boolean
        Public Header As Boolean
        Public Value As String

        Public Sub New(ByVal kind As TOKEN_KINDS, ByVal value As String, ByVal Header As Boolean, ByVal Attribute As Boolean)
            Me.Kind = kind
            Me.Value = value
            Me.Attribute = Attribute
            Me.Header = Header
        End Sub

        Public Property inAttribute() As Boolean
            Get
                Return Attribute
            End Get
            Set(ByVal value As Boolean)
                Attribute = value
            End Set
        End Property
        Public Property inHeader() As Boolean
            Get
                Return Header
            End Get
            Set(ByVal value As Boolean)

                Header = value
            End Set
        End Property

    End Structure
    Friend Enum TOKEN_KINDS
        TOKEN_TEXT = 1
        TOKEN_COMMENT = 2
        TOKEN_IDENTIFIER = 3
        TOKEN_KEYWORD = 4
        TOKEN_LINE_NUMBER = 5
        TOKEN_NUMBER = 6
        TOKEN_OPERATOR = 7
        TOKEN_PLAIN_TEXT = 8
        TOKEN_STRING = 9
        TOKEN_USER_KEYWORD = 10
        TOKEN_VISIBLE_WHITESPACE = 11
        TOKEN_PAGE_HEADER = 12
        TOKEN_PROCEDURE_HEADER = 13
        TOKEN_TABLE_OF_CONTENTS = 14
        TOKEN_EOL = 15
    End Enum

#Region " Primary Module Constants, external Win32 calls and Windows constants "

    Friend Const g_PRODUCT_CODE_SQL7Print As Integer = 4698
    Friend Const g_PRODUCT_CODE_SQL2000Print = 4862
    Friend Const g_PRODUCT_CODE_SQLServerPrint2005 = 7000 ' Registration keys can be generated by both the KEY Generator Utility and SQLServerPrint2005_RegCode project

    Friend Const g_PRODUCT_CODE_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT = 7001 ' Upgrade codes can only be generated by the Key Generator Codes program
    Friend Const g_PRODUCT_CODE_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT = 7002 ' Upgrade codes can only be generated by the Key Generator Codes program

    Friend Const g_PRODUCT_SQLServerPrint2005_1 = "193E2B3A0B1613172131001F"
    Friend Const g_PRODUCT_SQLServerPrint2005_2 = "041D5461595D5852425A555C44"
    Friend Const g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT_1 = "193E2B3A0B161317213100"
    Friend Const g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL7PRINT_2 = "1F041D5461595D5852425A545C44"
    Friend Const g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT_1 = "193E2B3A0B161317213100"
    Friend Const g_PRODUCT_SQLServerPrint2005_UPGRADE_FROM_SQL2000PRINT_2 = "1F041D5461595D5852425A575C44"

    Friend Const g_PRODUCT_SQL7PRINT_1 = "193E2B5E3E160C"
    Friend Const g_PRODUCT_SQL7PRINT_2 = "1C2755444F525E4567"
    Friend Const g_PRODUCT_SQL2000PRINT_1 = "193E2B5B5E54552221D"
    Friend Const g_PRODUCT_SQL2000PRINT_2 = "081C025E514261585C5"

    Friend Const SW_SHOWNORMAL As Short = 1

    Private Structure BrowseInfo
        Private hwndOwner As Long
        Private pIDLRoot As Long
        Private pszDisplayName As Long
        Private lpszTitle As Long
        Private ulFlags As Long
        Private lpfnCallback As Long
        Private lParam As Long
        Private iImage As Long
    End Structure

    Private Declare Function SHBrowseForFolder Lib "shell32" (ByVal lpbi As BrowseInfo) As Long
    '
    '' API Constants
    '
    Friend Const BIF_BROWSEFORCOMPUTER As Integer = &H1000   ' Added to avoid COM object error
    Friend Const BIF_DONTGOBELOWDOMAIN As Integer = &H2
    Friend Const BIF_RETURNONLYFSDIRS As Integer = &H1
    Friend Const HH_DISPLAY_TEXT_POPUP As Integer = &HE
    Friend Const HH_DISPLAY_TOPIC As Integer = &H0
    Friend Const HH_GET_WIN_HANDLE As Integer = &H6
    Friend Const HH_GET_WIN_TYPE As Integer = &H5
    Friend Const HH_HELP_CONTEXT As Integer = &HF
    Friend Const HH_SET_WIN_TYPE As Integer = &H4
    Friend Const HH_TP_HELP_CONTEXTMENU As Integer = &H10
    Friend Const HH_TP_HELP_WM_HELP As Integer = &H11
    Friend Const MAX_PATH As Integer = 260
    Friend Const vbSrcCopy As Integer = 13369376
    Friend Const ERROR_FILE_NOT_FOUND As Integer = 2
    Friend Const ERROR_PATH_NOT_FOUND As Integer = 3
    Friend Const ERROR_BAD_FORMAT As Integer = 11
    Friend Const SE_ERR_ACCESSDENIED As Integer = 5
    Friend Const SE_ERR_OOM As Integer = 8
    Friend Const SE_ERR_SHARE As Integer = 26
    Friend Const SE_ERR_DDETIMEOUT As Integer = 28
    Friend Const SE_ERR_DDEFAIL As Integer = 29
    Friend Const SE_ERR_DDEBUSY As Integer = 30
    Friend Const SE_ERR_NOASSOC As Integer = 31
    Friend Const SE_ERR_DLLNOTFOUND As Integer = 32

#End Region

#Region " Public Variable Definitions "
    Friend Fonts() As clsFont
    Friend g_CancelledDueToUnregisteredVersion As Boolean
    Friend g_ClosePreview As Boolean
    Friend g_ColumnStart() As Long
    Friend g_Connected As Boolean
    Friend g_CurrentCultureInfo As Globalization.CultureInfo
    Friend g_CurrentDatabase As Microsoft.SqlServer.Management.Smo.Database
    Friend g_CurrentIndentLevel As Integer
    Friend g_CurrentObject As Object
    Friend g_CurrentOperation As enOperations
    Friend g_CurrentPageIsBlank As Boolean
    Friend g_CurrentPrintingMode As basMain.enPrinting
    Friend g_ExportFile As String
    Friend g_frmConnectLoaded As Boolean
    Friend g_frmPreview As frmPreview
    Friend g_LineNumber As Integer
    Friend g_LoadingOptions As Boolean ' Loading_Options
    Friend g_objMessages As clsMessages
    Friend g_objOptions As clsOptions
    Friend g_objServer As Microsoft.SqlServer.Management.Smo.Server
    Friend g_objTrace As clsTrace
    Friend g_OperationCancelled As Boolean
    Friend g_PreviewSampleData As SortedList
    Friend g_ProductCode As String ' PRODUCT_CODE
    Friend g_ProductDisplayName As String ' PRODUCT_DISPLAY_NAME
    Friend g_ProductName As String ' PRODUCT_NAME
    Friend g_ProductVersion As String
    Friend g_SomeOutputGenerated As Boolean
    Friend g_TocPageNumber As Integer
    Friend g_vsPrinter As AxVSPrinter7Lib.AxVSPrinter
    Friend g_xmlOptions As XmlDocument
    Private m_LineNumberMargin As Integer
    Private m_PrintingCodeLine As Boolean
#End Region

#Region " Options Dialog Variables "
    Friend Lines As stLine   ' used to manipulate lines
#End Region

#Region " Encryption Values "
    Friend chorkey As Byte() = New Byte(31) {}
    Friend saltValue As String = "SALT_VALUE_PLACEHOLDER"        ' Salt value genereated using clsEncryption.GetSaltValue()
    Friend initVector As String = "IV_PLACEHOLDER16"
#End Region

#Region " Public and Pravate Variables "
    'Collection holding all the keywords
    Friend g_colKeywords As New Microsoft.VisualBasic.Collection
    'collection holding all the styles
    Friend g_colStyles As New Microsoft.VisualBasic.Collection

    '*****************************************************
    'Structure used to store indexentries
    '*****************************************************
    Friend g_indexEntries As New SortedList

    Friend g_objKeywords As New clsKeywords()

    Friend g_objSQLDMOServer As New SQLDMO.SQLServer

    '*************************************************************************************
    'Structure to store the TOC entries
    '*************************************************************************************
    Friend g_tocEntries As New SortedList
#End Region

#Region " General support Procedures "

    '*************************************************************
    'Sorts the items in a collection by a property value
    '*************************************************************
    Public Sub SortCollection(ByVal col As Microsoft.VisualBasic.Collection, ByVal psSortPropertyName As String, Optional ByVal pbAscending As Boolean = True, Optional ByVal psKeyPropertyName As String = "")
        Dim sKey As String
        Dim lKeyIndex As Integer
        Dim lStartIndex As Integer
        Dim lLastObjectIndex As Integer
        Dim vData As Object
        Dim vReference As Object
        Dim vCurrent As Object
        Dim bResult As Boolean
        Dim bUseKeys As Boolean
        '
        'perform Selection sort.
        'Loop through items in collection starting with
        'first and then compare to all items below it.
        'if find an item that is lower/higher (depending on
        'sort order) then make this the new item to put first
        'assuming we will put it in the correct location.
        'Check if need to use keys also.
        '
        bUseKeys = (psKeyPropertyName <> vbNullString)
        For lStartIndex = 1 To col.Count - 1
            'value to check against the rest of the items in the collection.
            vData = col.Item(lStartIndex)
            vReference = CallByName(vData, psSortPropertyName, vbGet)
            'If we find a value that is higher/lower
            'then we make this the new value to place first in the collection
            lLastObjectIndex = lStartIndex 'we need to know if we need to file the discovered smallest value above it
            For lKeyIndex = (lStartIndex + 1) To col.Count
                'get data value to check our current value against
                '
                vData = col.Item(lKeyIndex)
                vCurrent = CallByName(vData, psSortPropertyName, vbGet)
                If pbAscending Then
                    bResult = (vCurrent < vReference)
                Else
                    bResult = (vCurrent > vReference)
                End If
                If bResult Then
                    'we have found the current smallest value
                    'hold on to it so it can be switched with the first location
                    vReference = vCurrent
                    lLastObjectIndex = lKeyIndex
                End If
                vData = Nothing
            Next lKeyIndex
            'If changed then must swap item at lStartIndex with lLastObjectIndex
            If (lLastObjectIndex <> lStartIndex) Then
                'make the swap
                vData = col.Item(lLastObjectIndex)
                col.Remove(lLastObjectIndex)
                If bUseKeys Then
                    sKey = CStr(CallByName(vData, psKeyPropertyName, vbGet))
                    col.Add(vData, sKey, lStartIndex, Nothing)
                Else
                    col.Add(vData, Nothing, lStartIndex, Nothing)
                End If
                vData = Nothing
            End If
            vData = Nothing
        Next lStartIndex
    End Sub

#End Region

#Region " Text Related Functions "

    Friend Function ToDisplayText(ByVal msg As String) As String
        Dim i As Integer
        Dim s As String = ""
        Dim cc() As Char = msg.ToCharArray

        '====================================================================================================
        ' In some procedures such as GetTOC we want to convert the structure name to a friendly name
        For i = 0 To cc.Length - 1
            If cc(i).ToString Like "[A-Z]" AndAlso i > 0 Then
                s = s & " " & cc(i).ToString
            Else
                s = s & cc(i).ToString
            End If
        Next
        Return s
    End Function

    Friend Function After(ByRef Source As String, ByRef SearchString As String) As String
        Dim i As Integer
        '-----------------------------------
        i = InStr(1, Source, SearchString, CompareMethod.Text)
        If i = 0 Then
            After = ""
        Else
            After = Mid(Source, Len(SearchString) + i, Len(Source) - i)
        End If
    End Function

    Friend Function Before(ByRef Source As String, ByRef SearchString As String) As String
        Dim i As Integer
        '-----------------------------------
        i = InStr(1, Source, SearchString, CompareMethod.Text)
        If i = 0 Then
            Before = ""
        Else
            Before = Mid(Source, 1, i - 1)
        End If
    End Function

    Friend Function CompressPageRange(ByRef szPages As String) As String
        Dim szOriginalPageRanges As String = ""
        Dim szPageList() As String
        Dim iLastPageNumber As Integer
        Dim iCount As Integer
        Dim nConsecutivePages As Integer
        Dim szResults As String
        '
        CompressPageRange = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "CompressPageRange")
            szResults = ""
            If szPages = "" Then
                CompressPageRange = szPages
                GoTo Quick_exit
            End If
            '*********************************************************************************
            ' Check to ensure the pages were really entered
            '*********************************************************************************
            If szPages = "" Then
                CompressPageRange = ""
            Else
                szPageList = Split(szPages, ", ")
                iLastPageNumber = CInt(szPageList(0))
                szResults = CStr(iLastPageNumber)
                '*********************************************************************************
                ' Start with 1 since the first page in the sequence should be a consecutive
                ' range regardless of what follows
                '*********************************************************************************
                For iCount = 1 To szPageList.Length - 1
                    '******************************************************************************
                    ' If the page is one higher than the last page then we might have a
                    ' consecutive range
                    '******************************************************************************
                    If Val(szPageList(iCount)) = iLastPageNumber + 1 Then
                        nConsecutivePages = nConsecutivePages + 1
                    Else
                        If nConsecutivePages = 1 Then
                            '*****************************************************************************
                            ' Only two pages so do not want to treat as a range so we will add a
                            ' comma instead
                            '*****************************************************************************
                            szResults = szResults & ", " & CStr(iLastPageNumber)
                        End If
                        If nConsecutivePages > 1 Then
                            '*************************************************************
                            ' If the page is not the next consecutive page then add the
                            ' range character
                            '*************************************************************
                            szResults = szResults & "-" & CStr(iLastPageNumber)
                        End If
                        szResults = szResults & ", " & szPageList(iCount)
                        nConsecutivePages = 0
                    End If
                    iLastPageNumber = CInt(szPageList(iCount))
                Next
                If nConsecutivePages = 1 Then
                    '*****************************************************************************
                    ' Only two pages so do not want to treat as a range so we will add a
                    ' comma instead
                    '*****************************************************************************
                    szResults = szResults & ", " & CStr(iLastPageNumber)
                End If
                If nConsecutivePages > 1 Then
                    szResults = szResults & "-" & CStr(iLastPageNumber)
                End If
                CompressPageRange = szResults
            End If
        Catch ex As Exception
            ShowError(ex, szOriginalPageRanges)
        End Try
Quick_exit:
    End Function

    '********************************************************
    'Checks whether the string ends with the search string
    '********************************************************
    Friend Function EndsWith(ByRef Source As String, ByRef SearchString As String) As Boolean
        '-----------------------------------
        EndsWith = (SearchString = Microsoft.VisualBasic.Right(Source, Len(SearchString)))
    End Function


    Public Function ExpandEnvironmentVariables(ByVal Source As String) As String
        Dim szEnvironmentVariableValue As String
        Dim szEnvironmentVariableName As String
        '-----------------------------------
        szEnvironmentVariableValue = Source
        Do
            szEnvironmentVariableName = Before(After(szEnvironmentVariableValue, "%"), "%")
            If szEnvironmentVariableName = "" Then Exit Do
            szEnvironmentVariableValue = Replace(szEnvironmentVariableValue, "%" & szEnvironmentVariableName & "%", Environ(szEnvironmentVariableName))
        Loop
        ExpandEnvironmentVariables = szEnvironmentVariableValue
    End Function


    Friend Function FormatMyMessage(ByVal str As String, ByVal ParamArray args() As Object) As String
        Dim i As Integer
        Dim sArg As String
        Dim mStr As String
        '
        If str = "" Then
            FormatMyMessage = ""
            Exit Function
        End If
        mStr = str
        If Not args Is Nothing Then
            For i = 0 To UBound(args)
                sArg = CType(args(i), String)
                mStr = Replace(mStr, "%" & CStr(i + 1), sArg)
                mStr = Replace(mStr, "{" & CStr(i) & "}", sArg)
            Next
            mStr = Replace(mStr, " \n ", vbNewLine)
        End If
        'format could be just newlines and spaces
        '
        FormatMyMessage = mStr.Trim
    End Function

    Friend Function getCommonMessageText(ByVal MessageID As String, ByVal ParamArray Params() As Object) As String
        getCommonMessageText = FormatMyMessage(g_objMessages.getCommonMessageText(MessageID), Params)
    End Function
    '
    ' getControlMessageText function returns information that is common to a specific control type based on the
    ' Id parameter.
    '*****************************************************************
    Friend Function getControlMessageText(ByVal ControlName As String, ByVal ID As String, ByVal ParamArray args() As Object)
        Return FormatMyMessage(g_objMessages.getMessageForControl(ControlName, ID), args)
    End Function

    Friend Function GetFooterText() As String
        '********************************************************************************************
        ' The parsing supports only limited macros at this time. Details of the macros are specified
        ' in the Message.XML files
        '********************************************************************************************
        Dim resultString As String = ""
        Dim foot As stFooterCodes
        Dim centerString As String
        Dim leftString As String
        Dim rightString As String
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetFooterText")
            leftString = ""
            centerString = ""
            rightString = ""

            foot = g_objOptions.PageLayout.FooterCodes
            centerString = GetMacroValue(foot.Center)
            leftString = GetMacroValue(foot.Left)
            centerString = GetMacroValue(foot.Center)
            rightString = GetMacroValue(foot.Right)
            resultString = leftString & "|" & centerString & "|" & rightString

        Catch ex As Exception
            ShowError(ex, resultString)

        End Try
        Return resultString

    End Function

    Friend Function GetHeaderText() As String
        '********************************************************************************************
        ' The parsing supports only limited macros at this time. Details of the macros are specified
        ' in the Message.XML files
        '********************************************************************************************
        Dim centerString As String
        Dim leftString As String
        Dim resultsString As String = ""
        Dim rightString As String
        Dim head As stHeaderCodes
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetHeaderText")
            leftString = ""
            centerString = ""
            rightString = ""
            head = g_objOptions.PageLayout.HeaderCodes
            leftString = GetMacroValue(head.Left)
            centerString = GetMacroValue(head.Center)
            rightString = GetMacroValue(head.Right)
            resultsString = leftString & "|" & centerString & "|" & rightString
        Catch ex As Exception
            ShowError(ex, resultsString)

        End Try
        Return resultsString

    End Function

    Friend Function GetMacroValue(ByRef szElement As String) As String
        '********************************************************************************************
        ' Parse the string containing the header codes for the left, right and center
        ' The following macros will be supported
        '********************************************************************************************
        Dim szHeaderMessage As String = ""
        Dim sHeaderTextID As String
        Dim szMacrovalue As String
        '
        szMacrovalue = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetMacroValue")
            'only one database
            '
            '{Server Name} Replace with the name of the database server
            sHeaderTextID = "{Server Name}"

            If szElement.Contains(sHeaderTextID) Then
                If g_CurrentDatabase Is Nothing = False Then
                    szElement = szElement.Replace(sHeaderTextID, g_CurrentDatabase.Parent.Name)
                Else
                    '
                    'do not print 
                    szElement = ""
                End If
            End If
            '{Database Name} Replace with the name of the database with which the object belongs
            sHeaderTextID = getControlMessageText("OutputLayout", "hdrDatabaseName")
            If szElement.Contains(sHeaderTextID) Then
                If g_CurrentDatabase Is Nothing = False Then
                    szElement = szElement.Replace(sHeaderTextID, g_CurrentDatabase.Name)
                Else
                    '
                    szElement = "" 'do not print
                End If
            End If
            '{Object Name} Replace with the name of the current Object
            sHeaderTextID = getControlMessageText("OutputLayout", "hdrObjectName")
            If szElement.Contains(sHeaderTextID) Then
                If g_CurrentObject Is Nothing = False Then

                    szElement = szElement.Replace(sHeaderTextID, g_CurrentObject.ToString)
                Else
                    '
                    'do not print it
                    szElement = ""
                    '
                End If
            End If

            '
            '{Date} Replace with the current date
            sHeaderTextID = getControlMessageText("OutputLayout", "hdrDate")
            szElement = szElement.Replace(sHeaderTextID, FormatDateTime(Now, DateFormat.LongDate))
            '{Page Number} Replace with the current page number
            sHeaderTextID = getControlMessageText("OutputLayout", "hdrPageNumber")
            If (g_CurrentPrintingMode = enPrinting.PRINTING_TOC) Then
                szElement = szElement.Replace(sHeaderTextID, Roman.NumberToRoman(g_TocPageNumber))
            Else
                szElement = szElement.Replace(sHeaderTextID, CStr(g_vsPrinter.CurrentPage))
            End If

            'Page command was used for updating the page number in the header.

            sHeaderTextID = getControlMessageText("OutputLayout", "hdrPage")
            If g_CurrentPrintingMode = enPrinting.PRINTING_TOC Then
                szElement = szElement.Replace(sHeaderTextID, Roman.NumberToRoman(g_TocPageNumber))
            Else
                szElement = szElement.Replace(sHeaderTextID, CStr(g_vsPrinter.CurrentPage))
            End If

            '{Time} Replace with the current time of day
            sHeaderTextID = getControlMessageText("OutputLayout", "hdrTime")
            szElement = szElement.Replace(sHeaderTextID, FormatDateTime(Now, DateFormat.LongTime))

            sHeaderTextID = getControlMessageText("OutputLayout", "hdrDatetime")
            szElement = szElement.Replace(sHeaderTextID, FormatDateTime(Now, DateFormat.LongDate) + "  " + FormatDateTime(Now, DateFormat.LongTime))

            sHeaderTextID = getControlMessageText("OutputLayout", "hdrBlank")
            szElement = szElement.Replace(sHeaderTextID, "")
            Return szElement
        Catch ex As Exception
            ShowError(ex, szMacrovalue)
        End Try
        Return szMacrovalue

    End Function

    Friend Function getMessageText(ByVal ID As String)
        Return g_objMessages.getMessage(ID)
    End Function
    '
    '*********************************************************************
    'getTextHeight function returns the height of a string of characters.
    '*********************************************************************
    Friend Function getTextHeight(ByVal text As String) As Double
        Return g_vsPrinter.TextHeight(text)
    End Function
    Friend Function getTextWidth(ByVal text As String) As Double
        Return g_vsPrinter.TextWidth(text)
    End Function

    Friend Function GetNextChar(ByRef Buffer As String) As String
        '********************************************************
        ' Purpose: Returns the next character from the buffer

        'The carriage return is forced in since there may not
        ' be a new line and carriage return at the end of the
        ' line. In this case, a carriage return should be the
        ' last character parsed.
        '********************************************************
        If Len(Buffer) = 0 Then
            GetNextChar = vbCr
        ElseIf Len(Buffer) > 0 Then
            GetNextChar = Mid(Buffer, 1, 1)
            Buffer = Mid(Buffer, 2)
        Else
            'Could check to ensure there are no other trailing
            'characters such as Chr(10), etc. However, it is
            'assume that this function is used for simple parsing.
            GetNextChar = vbCr
        End If
        '=========================
    End Function
    Friend Function Includes(ByRef Source As String, ByRef SearchString As String) As Boolean
        '-----------------------------------
        Includes = (InStr(1, Source, SearchString, CompareMethod.Text) >= 1)
    End Function

    '***************************

    '***************************
    Public Function IsUnicode(ByVal s As String) As Boolean
        '***********************************************
        ' Checks whether a passed value is a valid Unicode String
        '***********************************************
    End Function
    Friend Function LineStartsWithComment(ByVal Line As String) As Boolean
        '-----------------------------------------------
        ' The sequence is important and should go from the longer sign to the smaller sign
        '-----------------------------------------------
        Dim szLine As String = ""

        szLine = Trim(Line)
        LineStartsWithComment = StartsWith(szLine, "'") Or StartsWith(szLine, "REM ")
    End Function
    Friend Function PeekNextChar(ByRef Buffer As String) As String
        '********************************************************
        ' Purpose: Returns the next character from the buffer
        'The carriage return is forced in since there may not
        'be a new line and carriage return at the end of the
        'line. In this case, a carriage return should be the
        'last character parsed.
        '********************************************************
        If Len(Buffer) = 0 Then
            PeekNextChar = vbCr
        ElseIf Len(Buffer) > 0 Then
            PeekNextChar = Mid(Buffer, 1, 1)
        Else
            PeekNextChar = vbCr
        End If
    End Function
    '**********************************************************************************************
    ' Synopsis: The fucntion will convert a number of pixels to twips (typographical points)
    '
    ' Input parameters:  Direction can be 0 or 1 for x or y directions.
    '
    ' Dependencies: No support objects
    '
    '
    ' Platform:  Windows is required. At this time you can not make this VB class
    ' cross platform
    '
    '
    '**********************************************************************************************
    Public Function PixelsToTwips(ByVal p As Integer, ByVal Direction As Integer) As Integer
        '**********************************************************************************************
        ' There are 1440 twips per inch, so twips per pixel depends on the screen resolution
        '************************************************************************************************
        '  VB .NET Class
        Using c As New System.Windows.Forms.Control, g As System.Drawing.Graphics = c.CreateGraphics()
            If Direction = 0 Then
                Return (1440 / g.DpiX) * p
            Else
                Return (1440 / g.DpiY) * p
            End If
        End Using

    End Function

    Friend Function ReplaceEnvironmentVariables(ByVal InputString As String) As String
        '
        ' Check for an ENVIRONMENT variable wrapped in %% characters.
        ' If a variable is found get its value, if it is a valid(
        '     ENVIRONMENT variable
        ' Replace it in the provided string
        ' This function supports references such as %Variable% used in the format used in the autoexec.bat files.
        '
        Dim nFirstCharacterPos As Integer
        Dim nNextCharacterPos As Integer
        Dim EnvironmentVariable As String = ""
        Dim EnvironmentVariableValue As String = ""
        Dim szTemp As String = ""
        Dim blnLoop As Boolean
        Dim nStartPos As Integer = 1

        '******************************************
        'If no % sign do nothing just exit
        '******************************************
        blnLoop = True
        Do While blnLoop = True
            nFirstCharacterPos = InStr(nStartPos, InputString, "%")
            If nFirstCharacterPos = 0 Then
                blnLoop = False
            Else
                nNextCharacterPos = InStr((nFirstCharacterPos + 1), InputString, "%")
                If nNextCharacterPos = 0 Then
                    blnLoop = False
                Else
                    If nNextCharacterPos > (nFirstCharacterPos + 1) Then
                        EnvironmentVariable = Mid(InputString, (nFirstCharacterPos + 1), (nNextCharacterPos - nFirstCharacterPos - 1))
                        EnvironmentVariableValue = Environ(EnvironmentVariable)
                        szTemp = Replace(InputString, ("%" & EnvironmentVariable & "%"), EnvironmentVariableValue)
                        InputString = szTemp
                    Else
                        ' This is to handle the possibility tht there is a second pair of adjacent %
                        ' characters: the pair is kept and the search goes on after it
                        If nNextCharacterPos < Len(InputString) Then
                            szTemp = Mid(InputString, nNextCharacterPos + 1)
                            nStartPos = nNextCharacterPos + 1
                            If szTemp = "" Then
                                blnLoop = False
                            Else
                                blnLoop = True
                            End If
                        Else
                            blnLoop = False
                        End If
                    End If
                End If
            End If
        Loop
        Return InputString
    End Function

    Friend Function StartsWith(ByRef Source As String, ByRef SearchString As String) As Boolean
        Return InStr(1, Source, SearchString, CompareMethod.Text) = 1
    End Function
    '*****************************************************
    ' Synopsis: Converts twips to pixels used for resizing
    ' Adds function to make windows resize and locate windows in a WYSIWYG mode
    ' Input parameters:
    ' t holds the x and y values in twips. The x and y directions are
    ' converted separately since there may be a difference in resolution
    ' between the two.
    ' Platform: This class works only with a Windows system. At this time
    ' there is no way to avoid this dependency.
    '*****************************************************
    Public Function TwipsToPixels(ByVal t As PointF) As PointF
        Dim c As New System.Windows.Forms.Control
        Dim g As System.Drawing.Graphics = c.CreateGraphics()
        Dim f As PointF = New PointF()
        f.X = t.X / 1440 * g.DpiX
        f.Y = t.Y / 1440 * g.DpiY
        g.Dispose()
        c.Dispose()
        Return f
    End Function

#End Region

#Region " Main Form Printing Code "
    Friend Sub DoEvents()
        Application.DoEvents()

    End Sub
    ''
    Friend Sub GetTagDetails(ByRef Node As TreeNode, ByRef ObjectType As Integer)
        'GetTagDetails is used to retrieve the objecttype from TreeNode
        Dim szErrMsg As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "GetTagDetails")
            Dim NodeValue As String = ""
            '
            'If Nothing TreeNode is passed do nothing
            If Node Is Nothing Then
                '
            Else
                NodeValue = CStr(Node.Tag)
                ObjectType = CInt(NodeValue)
            End If
        Catch ex As Exception
            ShowError(ex, szErrMsg)

        End Try
    End Sub


    Friend Sub NewColumn()
        '******************************
        If g_CurrentPageIsBlank Then
            '
        Else
            g_vsPrinter.NewColumn()
            g_CurrentPageIsBlank = True
            '
        End If
    End Sub

    Friend Sub NewPage(Optional ByVal Force As Boolean = False)

        Dim szErrMsg As String = ""

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "NewPage")
            '
            'Check for empty page and empty header
            With g_vsPrinter
                If Force Then
                    '
                    g_CurrentPageIsBlank = True
                    '
                    .NewPage()
                Else
                    If g_vsPrinter.CurrentLine > 1 Then
                        g_CurrentPageIsBlank = True
                        If .Columns > 1 And .CurrentColumn < .Columns Then
                            .NewColumn()
                        Else
                            .NewPage()
                            '
                        End If
                        '
                    End If 'If g_vsPrinter.CurrentLine > 1 Then
                End If 'If Force Then
                '
            End With 'g_vsPrinter
            '
        Catch ex As Exception
            ShowError(ex, szErrMsg)

        End Try
    End Sub
#End Region

#Region " Decryption of key "
    Friend Function getChor() As String()
        Dim chor(1) As String

        chor(0) = "KEY_PLACEHOLDER"
        chor(1) = "IV_PLACEHOLDER"
        Return chor
    End Function
#End Region

#Region " Error Report and Grid Column Widths "
    Friend Sub ShowError(ByVal e As Exception, Optional ByVal stage As String = Nothing)
        'Create class to handle errors
        Dim err As New frmError()
        Dim szStage As String = stage
        If stage Is Nothing Then
            szStage = ""
        End If
        err.ShowError(e, szStage)
    End Sub
    Public Structure stProperty
        Public Name As String
        Public Output As Boolean
    End Structure
    '
    Friend Function getIndent(ByVal oGrid As clsGrid, ByVal column As Integer) As Double
        Dim columnWidths() As String = oGrid.Format.Split(CChar(oGrid.ColumnSeparator))
        Dim iCount As Integer
        '****************************************************************
        getIndent = 0
        For iCount = 0 To column - 1
            getIndent = getIndent + Val(columnWidths(iCount).Replace("<", "").Replace(">", "").Replace("^", "").Trim())

        Next
    End Function

    Friend Function getColumnWidth(ByVal oGrid As clsGrid, ByVal column As Integer) As Double
        'Although the function does the same job as getIndent, just changed to avoid unnecessary confusion
        Dim columnWidths() As String = oGrid.Format.Split(CChar(oGrid.ColumnSeparator))
        '****************************************************************
        getColumnWidth = Val(columnWidths(column).Replace("<", "").Replace(">", "").Replace("^", "").Trim())

    End Function
    Friend Function getColumnWidthAfterColumn(ByVal oGrid As clsGrid, ByVal column As Integer) As Double

        Dim columnWidths() As String = oGrid.Format.Split(CChar(oGrid.ColumnSeparator))
        Dim iCount As Integer
        '****************************************************************
        getColumnWidthAfterColumn = 0
        For iCount = column To UBound(columnWidths)
            getColumnWidthAfterColumn = getColumnWidthAfterColumn + Val(columnWidths(iCount).Replace("<", "").Replace(">", "").Replace("^", "").Trim())

        Next
    End Function

#End Region

#Region " Help "
    Friend Sub HH_HELP_Click(ByVal ContextID As Integer)
        Dim HnDL As IntPtr = IntPtr.Zero
        Dim HelpFilePath As String
        Dim ReturnValue As Integer
        '*
        HelpFilePath = My.Application.Info.DirectoryPath() & "\" & My.Application.Info.AssemblyName & ".chm"
        '
        ReturnValue = HTMLHelp_ContextId(HnDL, HelpFilePath, HH_HELP_CONTEXT, ContextID)
    End Sub
#End Region
End Module
