' Holds the application's option settings in memory and moves them to and from the XML document
' held in g_xmlOptions. LoadOptions loads a file into that document and fills each settings
' structure through LoadOption, which reads one attribute of one node, converts it to the type of
' the supplied default and range-checks numbers. Fonts and per-object options are rebuilt as
' collections from repeated nodes. SaveOptions runs the reverse path: SaveOption writes each field
' as an attribute onto an already existing node, and the whole document is then written to
' config\options.xml under the application directory. Because saving only updates existing nodes,
' a document with all expected nodes must have been loaded before SaveOptions runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Friend Class clsOptions
	
	''' <summary>
	''' Passed to g_objTrace.SetContext at the start of every method, so trace lines name this
	''' class.
	''' </summary>
	Private Const COMPONENT_NAME As String = "clsOptions"
	
	' General Options settings
	Friend Bitmaps As basMain.stBitmaps
	' Connection Options settings
	Friend Connection As basMain.stConnection
	' Dividers Options settings
	Friend Dividers() As basMain.stDivider
	' Export Options settings
	Friend Export As basMain.stExport
	' Fonts Options settings
	Friend Fonts As New clsFonts()
	' General Options settings
	Friend General As basMain.stGeneral
	' LineNumbers Options settings
	Friend LineNumbers As basMain.stLineNumbers
	' Lines Options settings
	Friend Lines As basMain.stLine
	' MainWindow Options settings
	Friend MainWindow As basMain.stMainWindow
	' ObjectOptions Options settings
	Friend ObjectOptions As New clsObjectOptions()
	' PageLayout Options settings
	Friend PageLayout As basMain.stPageLayout
	' Preview Options settings
	Friend Preview As basMain.stPreview
	' Printer Options settings
	Friend Printer As basMain.stPrinter
	' Registration Options settings
	Friend Registration As basMain.stRegistration
	' Trace
	Friend Trace As Boolean
	
	''' <summary>
	''' Writes Booleans as "1"/"0", the form LoadOption reads back; there, only "0" is treated as
	''' False.
	''' </summary>
	Friend Function BooleanToString(ByVal bValue As Boolean) As String
		BooleanToString = VB.IIf(bValue, "1", "0")
	End Function
	
	' Description: Colors in .NET are represented as ARGB (A=alpha, R=red, G=green, B=blue)
	' This function converts a color defined as A, R, G, B to a unique 32-bit integer.
	' There are 3 elements in conversion
	' - color structure in .NET - represented as A, R, G, B
	' - one unique number that represent the color.
	' - System.Drawing.ColorTranslator.ToOle
	' converts .NET color to windows (OLE) color.
	' BitConverter.GetBytes: converts the OLE color value to 4-bytes array byte structure
	' BitConverter.ToUInt32: converts the 4-bytes array byte structure to UInt32 (32-bit)
	' unique number
	Public Function ColorToUint32(ByVal C As System.Drawing.Color) As UInt32
		' ToOle packs red, green and blue into the low three bytes, so Color.Red gives the OLE
		' value 255; system colors come back with the high bit set, which makes the Integer
		' negative.
		Dim nOle As Integer
		Dim bytes() As Byte
		nOle = System.Drawing.ColorTranslator.ToOle(C)
		bytes = System.BitConverter.GetBytes(nOle)
		' GetBytes followed by ToUInt32 keeps the same 32 bits, so a negative OLE Integer comes
		' out as a large unsigned value rather than failing on overflow.
		ColorToUint32 = BitConverter.ToUInt32(bytes, 0)
	End Function
	
	''' <summary>
	''' Returns DefaultValue whenever the node or attribute is missing or the text is empty. The
	''' runtime type of DefaultValue picks the conversion: Integer and Double are parsed and
	''' range-checked, Boolean maps only "0" to False, and any other type (strings included) returns
	''' the raw trimmed text. So a string default such as "60" gives back text with no range check.
	''' </summary>
	Friend Function LoadOption(ByRef Key As String, ByRef Keyword As String, ByRef DefaultValue As Object, Optional ByVal minValue As Long = - 1, Optional ByVal maxValue As Long = - 1) As Object
		' Description: loads one option from the Options XML file
		Const PROCEDURE_NAME As String = "LoadOption"
		Dim szDescription As String = ""
		
		Dim dValue As Double
		Dim xmlElement As Xml.XmlElement
		Dim sTemp As String
		Dim szMessage As String
		Dim iRetCode As Integer
		
		Try
			
			g_objTrace.SetContext(COMPONENT_NAME, "LoadOption", "")
			
			' Key is an XPath relative to the document root, such as "Options/Printer"; a missing
			' node gives Nothing, and the default is returned.
			xmlElement = g_xmlOptions.SelectSingleNode(Key)
			If xmlElement Is Nothing Then
				LoadOption = DefaultValue
				Exit Function
			End If
			
			' 1. For Integer, Decimal, Boolean types, only store 1 or 0
			sTemp = xmlElement.GetAttribute(Keyword).Trim
			szMessage = "LoadOption('" & Key & "', '" & Keyword & "') = " & sTemp
			g_objTrace.LogTrace(szMessage)
			
			' An attribute that is absent reads back as an empty string, so absent and blank are
			' handled the same way.
			If sTemp = "" Then
				LoadOption = DefaultValue
			Else
				' 2. The default value can be of Integer, Decimal, String types.
				' 2a. For Integer, Decimal, values - check right range of values.
				' Both MinValue and MaxValue are passed as parameters for
				' these types. If no range is defined - pass -1.
				' 2b. For String values - no restrictions.
				If TypeOf DefaultValue Is Integer Then
					' Check that value is within range (if range is set up).
					' Return default value if out of range
					If IsNumeric(sTemp) Then
						Try
							' IsNumeric accepts text that Integer.Parse rejects: "1.5" passes the
							' check, the parse throws, and the default is used instead.
							iRetCode = Integer.Parse(sTemp)
						Catch ex As Exception
							iRetCode = DefaultValue
						End Try
						' The range is applied only when both bounds are given. A -1 in either one
						' turns the check off, which also means -1 can never be used as a real
						' bound.
						If Not (minValue = -1 Or maxValue = -1) Then
							' Example: Zoom with range 50 to 300 and stored value "400" gives 400
							' > 300, so the default 100 is returned. The bounds are inclusive.
							If (iRetCode < minValue) Or (iRetCode > maxValue) Then
								LoadOption = DefaultValue
							Else
								LoadOption = iRetCode
							End If
						Else
							LoadOption = iRetCode
						End If
					Else
						LoadOption = DefaultValue
					End If
					
				ElseIf TypeOf DefaultValue Is Double Then 
					' Check that value is within range (if range is set up).
					' Return default value if out of range
					If IsNumeric(sTemp) Then
						Try
							' Double.Parse uses the current culture, and so does the CStr in
							' SaveOption, so a decimal separator written on this machine parses
							' back here.
							dValue = Double.Parse(sTemp)
						Catch ex As Exception
							dValue = DefaultValue
						End Try
						If Not (minValue = -1 Or maxValue = -1) Then
							' Doubles are compared against whole-number bounds, so with a range of
							' 1 to 5 a value of 5.5 is out of range and 0.5 is too.
							If (dValue < minValue) Or (dValue > maxValue) Then
								LoadOption = DefaultValue
							Else
								LoadOption = dValue
							End If
						Else
							LoadOption = dValue
						End If
					Else
						LoadOption = DefaultValue
					End If

				ElseIf TypeOf DefaultValue Is Boolean Then
					' Any text other than "0" counts as True, including "False" or "no"; only
					' BooleanToString's "0" gives False.
					If sTemp = "0" Then
						LoadOption = False
					Else
						LoadOption = True
					End If
				Else
					' Reached for String defaults and for any other default type; the text is
					' returned unconverted and is left to the caller's assignment.
					LoadOption = sTemp
				End If
				
			End If
			
		Catch ex As Exception
			ShowError(ex, szDescription)
			' On an unexpected error the caller gets an empty string, not DefaultValue, and its
			' assignment then has to convert that.
			LoadOption = ""
		End Try
		
	End Function
	
	''' <summary>
	''' Fills every settings structure from Filename. If a step throws, the outer Catch reports it
	''' and returns False, and fields after the failing one keep their earlier values. LoadFonts and
	''' LoadObjectOptions catch their own errors instead. RestoreRegistration decides whether
	''' Registration is overwritten from the file or kept as it is in memory.
	''' </summary>
	Friend Function LoadOptions(ByVal Filename As String, ByVal RestoreRegistration As Boolean) As Boolean
		' Description: this procedure reads option values from the options XML file
		' and updates all structures from basOptions.
		' Returns:
		' If load is failed, return the structures values set up in the Set procedure.
		'         TRUE = options are loaded successfully
		'         FALSE = option load fails. Need to reinstalle/change IniPath, IniFile in basOptions.bas
		Const PROCEDURE_NAME As String = "LoadOptions"
		Dim szDescription As String = ""
		
		Dim szSystemRoot As String
		Dim szBrush As String
		Dim szColor() As String
		Dim dLength As Double
		Dim dMinLength As Double
		Dim szMessage As String
		
		Try
			
			g_objTrace.SetContext(COMPONENT_NAME, "LoadOptions", "")
			
			' Make sure that Dividers structure is dimensioned first
			ReDim Dividers(15)
			
			' Dividers has just been re-dimensioned to 16 cleared entries (0 to 15) even when the
			' file is missing, so later lookups by divider kind do not go out of bounds.
			If File.Exists(Filename) Then
				
				' Replaces the whole shared document; every LoadOption call below and SaveOptions
				' later work on this document.
				g_xmlOptions.Load(Filename)
				
				' Trace options
				szSystemRoot = "Options/Trace"
				' The default is the string "0", so the String branch returns the raw text; any
				' other text, such as "2", turns tracing on.
				Trace = (LoadOption(szSystemRoot, "Level", "0") <> "0")
				
				' Connection Options page
				szSystemRoot = "Options/Connection"
				Connection.Authentication = LoadOption(szSystemRoot, "Authentication", "Windows Authentication")
				Connection.ServerName = LoadOption(szSystemRoot, "ServerName", ".")
				Connection.UserName = LoadOption(szSystemRoot, "UserName", "")
				' Timeout, ServerTypes and similar fields use string defaults, so LoadOption
				' returns their text without a numeric check.
				Connection.Timeout = LoadOption(szSystemRoot, "Timeout", "60")
				Connection.WorkingDatabase = LoadOption(szSystemRoot, "WorkingDatabase", " ")
				Connection.ServerTypes = LoadOption(szSystemRoot, "ServerTypes", "2")
				Connection.LastRun = LoadOption(szSystemRoot, "LastRun", "")
				
				' Export page
				szSystemRoot = "Options/Export"
				Export.Format = LoadOption(szSystemRoot, "Format", basMain.ExportFormatSettings.vpxRTF, 0, 100)
				Export.Path = LoadOption(szSystemRoot, "Path", "")
				Export.ExportDirectory = LoadOption(szSystemRoot, "ExportDirectory", "")
				Export.ViewExportedFile = LoadOption(szSystemRoot, "ViewExportedFile", True)
				
				' Application window options
				szSystemRoot = "Options/MainWindow"
				MainWindow.Top = LoadOption(szSystemRoot, "Top", 0)
				MainWindow.Left = LoadOption(szSystemRoot, "Left", 0)
				' This default is a Double (65 percent of the working area), so the Double branch
				' parses the value; with no range, any number is accepted.
				MainWindow.Width = LoadOption(szSystemRoot, "Width", System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.65)
				MainWindow.Height = LoadOption(szSystemRoot, "Height", System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.65)
				MainWindow.HSplitter = LoadOption(szSystemRoot, "HSplitter", 200)
				MainWindow.VSplitter = LoadOption(szSystemRoot, "VSplitter", 200)
				MainWindow.FontName = LoadOption(szSystemRoot, "FontName", "Microsoft Sans Serif")
				' A stored 0 is still a valid number, so it is replaced here. Example: with a
				' 1920-pixel-wide working area the width becomes 1248.
				If MainWindow.Width = 0 Then MainWindow.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.65
				If MainWindow.Height = 0 Then MainWindow.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.65
				
				' General page
				szSystemRoot = "Options/General"
				General.CoverSheetFileName = LoadOption(szSystemRoot, "CoverSheetFileName", "")
				General.PrintIndex = LoadOption(szSystemRoot, "PrintIndex", True)
				General.PrintTOC = LoadOption(szSystemRoot, "PrintTOC", True)
				General.TabSize = LoadOption(szSystemRoot, "TabSize", 2)
				General.WatermarkBitmapFile = LoadOption(szSystemRoot, "WatermarkBitmapFile", "")
				
				' Line color for border and table lines
				szSystemRoot = "Options/Lines"
				Lines.Thickness = LoadOption(szSystemRoot, "Thickness", "0")
				szBrush = LoadOption(szSystemRoot, "Color", "LightSeaGreen")
				' Colors are stored either as a known color name or as a comma list. Three parts
				' are read as R,G,B. Any other count uses parts 1 to 3, which matches the A,R,G,B
				' form SaveDivider writes, with alpha dropped.
				If Includes(szBrush, ",") Then
					szColor = Split(szBrush, ",")
					If UBound(szColor) = 2 Then
						Lines.Color = System.Drawing.Color.FromArgb(CByte(szColor(0)), CByte(szColor(1)), CByte(szColor(2)))
					Else
						' Example: "255,32,178,170" gives FromArgb(32,178,170), an opaque color. A
						' part above 255 makes CByte throw, and LoadOptions then returns False.
						Lines.Color = System.Drawing.Color.FromArgb(CByte(szColor(1)), CByte(szColor(2)), CByte(szColor(3)))
					End If
				Else
					Lines.Color = System.Drawing.Color.FromName(szBrush)
				End If
				
				' LineNumbers options - this options
				szSystemRoot = "Options/LineNumbers"
				' The With block targets the global g_objOptions instance, not Me, so these two
				' values are set on that object.
				With g_objOptions.LineNumbers
					.LineStep = LoadOption(szSystemRoot, "Step", 1, 1, 100)
					.Print = LoadOption(szSystemRoot, "Print", True)
				End With
				
				' Page Layout Options page
				szSystemRoot = "Options/PageLayout"
				' Columns is limited to 1 to 5. Example: a stored "7" falls back to 1, and
				' g_ColumnStart is then sized with indexes 0 to 1.
				PageLayout.Columns = LoadOption(szSystemRoot, "Columns", 1, 1, 5)
				ReDim g_ColumnStart(PageLayout.Columns)
				PageLayout.Border = LoadOption(szSystemRoot, "Border", VSPrinter7Lib.PageBorderSettings.pbTopBottom, 0, 9)
				PageLayout.Landscape = LoadOption(szSystemRoot, "Landscape", False)
				
				' Header settings
				szSystemRoot = "Options/PageLayout/HeaderCodes"
				PageLayout.HeaderCodes.Center = LoadOption(szSystemRoot, "Center", "{Server Name}")
				PageLayout.HeaderCodes.Left = LoadOption(szSystemRoot, "Left", "{Blank}")
				PageLayout.HeaderCodes.Right = LoadOption(szSystemRoot, "Right", "{Database Name}")
				
				' Footer settings
				szSystemRoot = "Options/PageLayout/FooterCodes"
				PageLayout.FooterCodes.Center = LoadOption(szSystemRoot, "Center", "{Object Name}")
				PageLayout.FooterCodes.Left = LoadOption(szSystemRoot, "Left", "{Page Number}")
				PageLayout.FooterCodes.Right = LoadOption(szSystemRoot, "Right", "{Datetime}")
				
				' Margin settings: measuring system and values
				szSystemRoot = "Options/PageLayout/Margins"
				' The measuring system decides the margin default: 1 for "cm", 0.5 for anything
				' else.
				PageLayout.Margins.MeasuringSystem = LoadOption(szSystemRoot, "MeasuringSystem", "in")
				If PageLayout.Margins.MeasuringSystem = "cm" Then
					dMinLength = 1
					dLength = 5
				Else
					dMinLength = 0.5
					dLength = 3
				End If
				' The third argument is the default, and dLength is passed as minValue with
				' maxValue left at -1. With a -1 bound the range check is off, so any stored
				' number is accepted, and dMinLength is returned only when the attribute is
				' missing or not numeric.
				PageLayout.Margins.Bottom = Convert.ToDecimal(LoadOption(szSystemRoot, "Bottom", dMinLength, dLength))
				PageLayout.Margins.Left = Convert.ToDecimal(LoadOption(szSystemRoot, "Left", dMinLength, dLength))
				PageLayout.Margins.Right = Convert.ToDecimal(LoadOption(szSystemRoot, "Right", dMinLength, dLength))
				PageLayout.Margins.Top = Convert.ToDecimal(LoadOption(szSystemRoot, "Top", dMinLength, dLength))
				
				' Logs each margin after conversion, with the unit text appended, for example
				' "0.5in".
				g_objTrace.LogTrace("LoadOptions: Set Top    Margin=" & CStr(g_objOptions.PageLayout.Margins.Top) & g_objOptions.PageLayout.Margins.MeasuringSystem)
				g_objTrace.LogTrace("LoadOptions: Set Bottom Margin=" & CStr(g_objOptions.PageLayout.Margins.Bottom) & g_objOptions.PageLayout.Margins.MeasuringSystem)
				g_objTrace.LogTrace("LoadOptions: Set Left   Margin=" & CStr(g_objOptions.PageLayout.Margins.Left) & g_objOptions.PageLayout.Margins.MeasuringSystem)
				g_objTrace.LogTrace("LoadOptions: Set Right  Margin=" & CStr(g_objOptions.PageLayout.Margins.Right) & g_objOptions.PageLayout.Margins.MeasuringSystem)
				
				' Preview options
				szSystemRoot = "Options/Preview"
				Preview.WindowCoordinates = LoadOption(szSystemRoot, "WindowCoordinates", "0,0,400,500")
				Preview.ZoomMode = LoadOption(szSystemRoot, "ZoomMode", VSPrinter7Lib.ZoomModeSettings.zmTwoPages, 0, 5)
				' Each enumerated or numeric printer and preview setting carries its own inclusive
				' range; out-of-range stored values fall back to the default given here.
				Preview.Zoom = LoadOption(szSystemRoot, "Zoom", 100, 50, 300)
				
				' Printer options
				szSystemRoot = "Options/Printer"
				Printer.ColorMode = LoadOption(szSystemRoot, "ColorMode", True)
				' A missing Device attribute gives the default " ", which Trim turns into an empty
				' string.
				szMessage = Trim(LoadOption(szSystemRoot, "Device", " "))
				If szMessage = "Display" Then
					Printer.Device = "Display"
				Else
					Printer.Device = szMessage
				End If
				Printer.Duplex = LoadOption(szSystemRoot, "Duplex", VSPrinter7Lib.DuplexSettings.dpSimplex, 1, 3)
				Printer.LineSpacing = LoadOption(szSystemRoot, "LineSpacing", 100, 50, 100)
				Printer.PaperBin = LoadOption(szSystemRoot, "PaperBin", VSPrinter7Lib.PaperBinSettings.binAuto, 1, 256)
				Printer.PaperSize = LoadOption(szSystemRoot, "PaperSize", VSPrinter7Lib.PaperSizeSettings.pprLetter, 0, 255)
				' Only the first time set up PaperSize
				' Use can manually set it up to TabLoid and this setting will be remembered
				' Set up Printer.PaperSize only the first time the tool is used
				If Connection.LastRun = "" Then
					Connection.LastRun = Now.ToString
					' An empty LastRun marks a first run. The current time is stamped, and
					' PaperSize is chosen from the culture, replacing the value just loaded:
					' Letter for LCID 1033 (en-US), A4 otherwise. LastRun is written back by
					' SaveOptions, so later loads keep the user's PaperSize.
					If g_CurrentCultureInfo.LCID = 1033 Then
						' Letter
						Printer.PaperSize = VSPrinter7Lib.PaperSizeSettings.pprLetter
					Else
						' A4
						Printer.PaperSize = VSPrinter7Lib.PaperSizeSettings.pprA4
					End If
				End If
				' Both bounds are -1 here, so any number is accepted for PrintQuality.
				Printer.PrintQuality = LoadOption(szSystemRoot, "PrintQuality", VSPrinter7Lib.PrintQualitySettings.pqHigh, -1, -1)
				Printer.ScaleOutput = LoadOption(szSystemRoot, "ScaleOutput", 100, 25, 400)
				
				' When False, registration values already in memory are kept; SaveOptions writes
				' them back either way.
				If RestoreRegistration Then
					' Registration page
					szSystemRoot = "Options/Registration"
					g_objOptions.Registration.RegistrationCode = LoadOption(szSystemRoot, "RegistrationCode", "")
					g_objOptions.Registration.UpgradeRegistrationCode = LoadOption(szSystemRoot, "UpgradeRegistrationCode", "")
					g_objOptions.Registration.UserName = LoadOption(szSystemRoot, "UserName", "Evaluation Copy")
				End If

				' Objects options
				LoadObjectOptions()
				
				' Fonts
				LoadFonts()

				' Object options
				LoadObjectOptions()

				' Reached only when no exception escaped the steps above. A bad Font or
				' ObjectOption node is caught inside its own loader, so it does not stop this from
				' returning True.
				LoadOptions = True

			Else
				' A missing file is reported to the user and returns False, leaving every
				' structure as it was except the freshly cleared Dividers.
				MsgBox("Options file '" & Filename & " ' does not exist. Reinstall ")
				LoadOptions = False
			End If

		Catch ex As Exception
			' The exception is reported, and the fields loaded before it keep their new values.
			ShowError(ex, szDescription)
			LoadOptions = False
		End Try

	End Function

	Friend Function StringToBoolean(ByVal szValue As String) As Boolean
		' Accepts the VB True value "-1", the stored "1" and the text "True". The comparison is
		' case-sensitive, so "true" gives False.
		If szValue = "-1" Or szValue = "1" Or szValue = "True" Then
			StringToBoolean = True
		Else
			StringToBoolean = False
		End If
	End Function

	''' <summary>
	''' Reads one divider's Kind and line settings into Dividers(DividerFor). Dividers must already
	''' be dimensioned, which LoadOptions does first.
	''' </summary>
	Private Sub LoadDivider(ByVal DividerFor As basMain.enDividers)
		Const PROCEDURE_NAME As String = "LoadDivider"
		Dim szDescription As String = ""

		Dim szDividerXPath As String
		Dim szColor() As String
		Dim szBrush As String

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "LoadDivider", "")

			szDividerXPath = "Options/Dividers"
			' Only OBJECT_DIVIDER has its own sub-node; every other value reads directly from
			' "Options/Dividers".
			Select Case DividerFor
				Case basMain.enDividers.OBJECT_DIVIDER : szDividerXPath = szDividerXPath & "/ClassModules"
			End Select

			With Dividers(DividerFor)
				' Kind is limited to 0 to 4; anything else falls back to DIVIDER_NONE.
				.Kind = LoadOption(szDividerXPath, "Kind", basMain.enDividerKind.DIVIDER_NONE, 0, 4)
			End With
			szDividerXPath = szDividerXPath & "/Line"
			szBrush = LoadOption(szDividerXPath, "Color", "LightSeaGreen")
			' Same color format as the Lines option: a color name, three parts read as R,G,B, or
			' four parts read as A,R,G,B with alpha dropped.
			If Includes(szBrush, ",") Then
				szColor = Split(szBrush, ",")
				If UBound(szColor) = 2 Then
					Dividers(DividerFor).Line.Color = System.Drawing.Color.FromArgb(CByte(szColor(0)), CByte(szColor(1)), CByte(szColor(2)))
				Else
					Dividers(DividerFor).Line.Color = System.Drawing.Color.FromArgb(CByte(szColor(1)), CByte(szColor(2)), CByte(szColor(3)))
				End If
			Else
				Dividers(DividerFor).Line.Color = System.Drawing.Color.FromName(szBrush)
			End If

			With Dividers(DividerFor).Line
				' The default is a string, so Thickness gets the raw attribute text and relies on
				' the assignment to convert it.
				.Thickness = LoadOption(szDividerXPath, "Thickness", "0")
			End With

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds Fonts from every Options/Fonts/Font node. All twelve attributes must be present: a
	''' missing one makes GetNamedItem return Nothing, the .Value access throws, and loading stops
	''' with only the earlier fonts added.
	''' </summary>
	Private Sub LoadFonts()
		' Description: Loads Fonts node from Options.xml
		Const PROCEDURE_NAME As String = "LoadFonts"

		Dim szDescription As String = ""

		Dim sDisplayName As String
		Dim sFontName As String
		Dim sFontSize As String
		Dim sFontForegroundColor As String
		Dim sFontBackgroundColor As String
		Dim sFontBold As String
		Dim sFontItalic As String
		Dim sFontUnderline As String
		Dim sName As String
		Dim sIndividuallySet As String
		Dim sInternalName As String
		Dim nFontForegroundColor, nFontBackgroundColor As System.Drawing.Color
		Dim iFontId As Integer

		Dim xmlNode As Xml.XmlNode
		Dim xmlNodeList As Xml.XmlNodeList

		Try
			g_objTrace.SetContext(COMPONENT_NAME, "LoadFonts", "")

			xmlNodeList = g_xmlOptions.SelectNodes("Options/Fonts/Font")

			' Remove all fonts: in case user is using restore to load options file.
			Fonts.RemoveAll()

			' Fonts are added in document order after the collection has been cleared, so a reload
			' never keeps stale entries.
			For Each xmlNode In xmlNodeList
				sName = xmlNode.Attributes.GetNamedItem("Name").Value
				' With Option Strict Off the Id text converts to Integer implicitly; non-numeric
				' text throws and ends the loop.
				iFontId = xmlNode.Attributes.GetNamedItem("Id").Value
				sDisplayName = xmlNode.Attributes.GetNamedItem("DisplayName").Value
				sFontName = xmlNode.Attributes.GetNamedItem("FontName").Value
				sFontSize = xmlNode.Attributes.GetNamedItem("FontSize").Value
				sFontForegroundColor = xmlNode.Attributes.GetNamedItem("Foreground").Value
				sFontBackgroundColor = xmlNode.Attributes.GetNamedItem("Background").Value
				sFontBold = xmlNode.Attributes.GetNamedItem("Bold").Value
				sFontItalic = xmlNode.Attributes.GetNamedItem("Italic").Value
				sFontUnderline = xmlNode.Attributes.GetNamedItem("Underline").Value
				sIndividuallySet = xmlNode.Attributes.GetNamedItem("IndividuallySet").Value
				sInternalName = xmlNode.Attributes.GetNamedItem("InternalName").Value

				' Colors are stored as Win32 COLORREF numbers, the same form SaveFonts writes with
				' ToWin32.
				nFontForegroundColor = System.Drawing.ColorTranslator.FromWin32(sFontForegroundColor)
				nFontBackgroundColor = System.Drawing.ColorTranslator.FromWin32(sFontBackgroundColor)

				' FontSize must be a whole number ("10.5" throws). Bold, Italic and Underline are
				' True for anything but "0", while IndividuallySet is True only for exactly "1".
				Fonts.Add(sName, iFontId, sDisplayName, sInternalName, sFontName, Integer.Parse(sFontSize), nFontForegroundColor, nFontBackgroundColor, sFontBold <> "0", sFontItalic <> "0", sFontUnderline <> "0", sIndividuallySet = "1")

			Next xmlNode

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds ObjectOptions from every ObjectOption node. Each entry gets all of its node's
	''' attributes, Name included, plus the node's Property children.
	''' </summary>
	Private Sub LoadObjectOptions()
		' Description: load XML option item into ObjectOptions collection
		Const PROCEDURE_NAME As String = "LoadObjectOptions"
		Dim szDescription As String = ""

		' XML elements
		Dim objNodeList As Xml.XmlNodeList
		Dim xmlNode As Xml.XmlNode
		Dim xmlNodeObjOpt As Xml.XmlNode

		Dim xmlAtr As Xml.XmlAttribute
		Dim objAtrCol As Hashtable
		Dim clsAtr As clsAttribute
		Dim szObjectName As String

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "LoadObjectOptions", "")

			objNodeList = g_xmlOptions.SelectNodes("Options/ObjectOptions/ObjectOption")

			' Clear existing values
			ObjectOptions.Clear()

			For Each xmlNode In objNodeList

				xmlNodeObjOpt = xmlNode

				' Collect attributes into ObjectOptionAttributes Hashtable
				szObjectName = xmlNodeObjOpt.Attributes.GetNamedItem("Name").Value
				' A fresh table per node. Attribute names are unique within one XML element, so
				' the Add below cannot hit a duplicate key.
				objAtrCol = New Hashtable()

				' Each attribute is wrapped in a clsAttribute keyed by its name; SaveObjectOptions
				' later walks these same keys to write the values back.
				For Each xmlAtr In xmlNodeObjOpt.Attributes
					clsAtr = New clsAttribute()
					clsAtr.Name = xmlAtr.Name
					clsAtr.Value = xmlAtr.Value
					objAtrCol.Add(clsAtr.Name, clsAtr)
				Next xmlAtr
				xmlNodeObjOpt = Nothing

				' Add the HashTable of attributes with the list of collection of PropertyName nodes
				ObjectOptions.Add(szObjectName, objAtrCol, xmlNode.SelectNodes("Properties/Property"))
			Next xmlNode

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try
	End Sub

	''' <summary>
	''' Writes one divider's Kind and line settings back to the node that LoadDivider reads, using
	''' the same path rule.
	''' </summary>
	Private Sub SaveDivider(ByVal DividerFor As basMain.enDividers)
		Const PROCEDURE_NAME As String = "SaveDivider"
		Dim szDescription As String = ""

		Dim stDivider As basMain.stDivider
		Dim szDividerXPath As String
		Dim szBrush As String

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "SaveDivider", "")

			szDividerXPath = "Options/Dividers"
			Select Case DividerFor
				Case basMain.enDividers.OBJECT_DIVIDER : szDividerXPath = szDividerXPath & "/ClassModules"
			End Select

			stDivider = Dividers(DividerFor)
			With stDivider
				SaveOption(szDividerXPath, "Kind", Dividers(DividerFor).Kind)
			End With

			szDividerXPath = szDividerXPath & "/Line"
			With Dividers(DividerFor).Line
				' Color.ToString gives "Color [Red]" for a named color and "Color [A=255, R=..,
				' G=.., B=..]" for others, and that text decides the stored form below.
				szBrush = .Color.ToString()
				szBrush = After(szBrush, "color [")
				szBrush = Before(szBrush, "]")
				' Colors without a name are stored as four numbers A,R,G,B; LoadDivider reads this
				' four-part form using parts 1 to 3.
				If szBrush.StartsWith("A=") Then
					SaveOption(szDividerXPath, "Color", .Color.A.ToString & "," & .Color.R.ToString & "," & .Color.G.ToString & "," & .Color.B.ToString)
				Else
					SaveOption(szDividerXPath, "Color", szBrush)
				End If
				SaveOption(szDividerXPath, "Thickness", .Thickness)
			End With

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Writes each font in Fonts back to the Font node whose Name equals its FontFor. Only face,
	''' size, colors and style flags are written; Id, DisplayName, InternalName and IndividuallySet
	''' keep their values in the document.
	''' </summary>
	Private Sub SaveFonts()
		' Description: Saves Fonts node into Options.xml
		Const PROCEDURE_NAME As String = "SaveFonts"
		Dim szDescription As String = ""

		Dim szFontPath, szFontBackClr As String
		Dim e As IDictionaryEnumerator
		Dim f As clsFont

		Try
			g_objTrace.SetContext(COMPONENT_NAME, "SaveFonts", "")

			e = Fonts.GetEnumerator

			Do While e.MoveNext
				f = e.Value
				' If no node matches this Name, SaveOption only logs it, so a font with no
				' matching node is not saved.
				szFontPath = "Options/Fonts/Font[@Name='" & f.FontFor & "']"

				SaveOption(szFontPath, "FontName", f.Name)
				SaveOption(szFontPath, "FontSize", f.Size)

				' ToWin32 produces the COLORREF number that LoadFonts turns back into a color with
				' FromWin32.
				szFontBackClr = CStr(System.Drawing.ColorTranslator.ToWin32(f.Foreground))
				SaveOption(szFontPath, "Foreground", szFontBackClr)

				szFontBackClr = CStr(System.Drawing.ColorTranslator.ToWin32(f.Background))
				SaveOption(szFontPath, "Background", szFontBackClr)

				SaveOption(szFontPath, "Bold", f.Bold)
				SaveOption(szFontPath, "Italic", f.Italic)
				SaveOption(szFontPath, "Underline", f.Underline)
			Loop

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Writes every attribute held in ObjectOptions back onto the ObjectOption node selected by its
	''' Name.
	''' </summary>
	Private Sub SaveObjectOptions()
		' Description: save ObjectOptions collection into XML option items
		Const PROCEDURE_NAME As String = "SaveObjectOptions"
		Dim szDescription As String = ""

		' XML elements
		Dim clsAttr As clsAttribute
		Dim clsObjOp As basMain.stObjectOption
		Dim objKey As Object
		Dim szXPath As String
		Dim szAttrName As String

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "SaveObjectOptions", "")

			szXPath = ""
			szAttrName = ""

			For Each objKey In g_objOptions.ObjectOptions.Keys

				szXPath = "Options/ObjectOptions/ObjectOption" & "[@Name='" & CStr(objKey) & "']"
				' Item returns the stObjectOption structure for this key; its Attributes table is
				' the one built in LoadObjectOptions.
				clsObjOp = g_objOptions.ObjectOptions.Item(CStr(objKey))
				For Each szAttrName In clsObjOp.Attributes.Keys
					clsAttr = clsObjOp.Attributes.Item(szAttrName)
					' Name is skipped because it is the key in the XPath selector used to find the
					' node.
					If clsAttr.Name <> "Name" Then
						SaveOption(szXPath, clsAttr.Name, clsAttr.Value)
					End If
				Next

			Next objKey

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Sets one attribute on an existing node. SetAttribute adds the attribute if it is missing,
	''' but the node itself is never created, so a Key missing from the document means the value is
	''' dropped. Booleans are written as "1"/"0"; all other values as trimmed CStr text.
	''' </summary>
	Friend Sub SaveOption(ByRef Key As String, ByRef Keyword As String, ByRef Value As Object)
		' Description: Find the correct Key node in OptionsXML and set up Keyword=Value
		Const PROCEDURE_NAME As String = "SaveOption"
		Dim szDescription As String = ""

		Dim szMessage As String
		Dim xmlElement As Xml.XmlElement

		Dim strValue As String

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "SaveOption", "")

			szMessage = "SaveOption('" & Key & "', '" & Keyword & "', '" & Value & "')"
			g_objTrace.LogTrace(szMessage)

			' VarType reports the runtime type of Value, so only real Booleans take the "1"/"0"
			' path; a Boolean stored as text goes through CStr.
			Select Case VarType(Value)
				Case VariantType.Boolean
					xmlElement = g_xmlOptions.SelectSingleNode(Key.Trim)
					If xmlElement Is Nothing Then
						' A missing node for a Boolean option is shown to the user, while the
						' other branch only traces it.
						MsgBox("Option for key '" & Key & "' is not found")
						Exit Sub
					End If
					xmlElement.SetAttribute(Keyword.Trim, BooleanToString(CBool(Value)))
				Case Else
					xmlElement = g_xmlOptions.SelectSingleNode(Key)
					If xmlElement Is Nothing Then
						g_objTrace.LogTrace("Option for key '" & Key & "' is not found")
						Exit Sub
					End If
					' CStr formats with the current culture. Example: a margin of 0.5 becomes
					' "0.5" or "0,5" depending on the culture, and LoadOption's Double.Parse reads
					' it back under the same rule.
					strValue = CStr(Value)
					xmlElement.SetAttribute(Keyword.Trim, strValue.Trim)
			End Select

		Catch ex As Exception
			ShowError(ex, szDescription)
		End Try

	End Sub

	''' <summary>
	''' Copies every field into the in-memory document, then writes the document to
	''' config\options.xml under the application directory. This path does not depend on the
	''' Filename given to LoadOptions.
	''' </summary>
	Friend Sub SaveOptions()
		' Description: writes all option values into the options XML file and saves it
		Const PROCEDURE_NAME As String = "SaveOptions"
		Dim szDescription As String = ""

		Dim bRetry As Boolean
		Dim szPath As String
		Dim szOptionsPath As String
		Dim iRetryCount As Short

		Try

			g_objTrace.SetContext(COMPONENT_NAME, "SaveOptions", "")

			' Connection Options page
			szOptionsPath = "Options/Connection"
			' Each SaveOption call only updates an attribute on a node that already exists in the
			' loaded document.
			SaveOption(szOptionsPath, "Authentication", Connection.Authentication)
			SaveOption(szOptionsPath, "ServerName", Connection.ServerName)
			SaveOption(szOptionsPath, "UserName", Connection.UserName)
			SaveOption(szOptionsPath, "Timeout", Connection.Timeout)
			SaveOption(szOptionsPath, "WorkingDatabase", Connection.WorkingDatabase)
			SaveOption(szOptionsPath, "ServerTypes", Connection.ServerTypes)
			SaveOption(szOptionsPath, "LastRun", Connection.LastRun)
			g_objTrace.LogTrace("Working Database saved in Options XML:" & Connection.WorkingDatabase)

			' Export page
			szOptionsPath = "Options/Export"
			SaveOption(szOptionsPath, "Format", Export.Format)
			SaveOption(szOptionsPath, "Path", Export.Path)
			SaveOption(szOptionsPath, "ViewExportedFile", Export.ViewExportedFile)
			SaveOption(szOptionsPath, "ExportDirectory", Export.ExportDirectory)

			' Application window options
			szOptionsPath = "Options/MainWindow"
			SaveOption(szOptionsPath, "Top", MainWindow.Top)
			SaveOption(szOptionsPath, "Width", MainWindow.Width)
			SaveOption(szOptionsPath, "Left", MainWindow.Left)
			SaveOption(szOptionsPath, "Height", MainWindow.Height)
			SaveOption(szOptionsPath, "HSplitter", MainWindow.HSplitter)
			SaveOption(szOptionsPath, "VSplitter", MainWindow.VSplitter)
			SaveOption(szOptionsPath, "FontName", MainWindow.FontName)

			' General page
			szOptionsPath = "Options/General"
			SaveOption(szOptionsPath, "CoverSheetFileName", General.CoverSheetFileName)
			SaveOption(szOptionsPath, "PrintIndex", General.PrintIndex)
			SaveOption(szOptionsPath, "PrintTOC", General.PrintTOC)
			SaveOption(szOptionsPath, "TabSize", General.TabSize)
			SaveOption(szOptionsPath, "WatermarkBitmapFile", General.WatermarkBitmapFile)

			' LineNumbers Options page
			szOptionsPath = "Options/LineNumbers"
			SaveOption(szOptionsPath, "Print", LineNumbers.Print)
			SaveOption(szOptionsPath, "Step", LineNumbers.LineStep)

			' Page Layout Options page
			szOptionsPath = "Options/PageLayout"
			SaveOption(szOptionsPath, "Border", PageLayout.Border)
			SaveOption(szOptionsPath, "Columns", PageLayout.Columns)
			SaveOption(szOptionsPath, "Landscape", PageLayout.Landscape)

			' Header and Footer settings
			szOptionsPath = "Options/PageLayout/HeaderCodes"
			SaveOption(szOptionsPath, "Center", PageLayout.HeaderCodes.Center)
			SaveOption(szOptionsPath, "Left", PageLayout.HeaderCodes.Left)
			SaveOption(szOptionsPath, "Right", PageLayout.HeaderCodes.Right)

			szOptionsPath = "Options/PageLayout/FooterCodes"
			SaveOption(szOptionsPath, "Center", PageLayout.FooterCodes.Center)
			SaveOption(szOptionsPath, "Left", PageLayout.FooterCodes.Left)
			SaveOption(szOptionsPath, "Right", PageLayout.FooterCodes.Right)

			' Margin settings: measuring system and values
			szOptionsPath = "Options/PageLayout/Margins"
			SaveOption(szOptionsPath, "MeasuringSystem", PageLayout.Margins.MeasuringSystem)
			SaveOption(szOptionsPath, "Bottom", PageLayout.Margins.Bottom)
			SaveOption(szOptionsPath, "Left", PageLayout.Margins.Left)
			SaveOption(szOptionsPath, "Right", PageLayout.Margins.Right)
			SaveOption(szOptionsPath, "Top", PageLayout.Margins.Top)

			' Preview options
			szOptionsPath = "Options/Preview"
			SaveOption(szOptionsPath, "WindowCoordinates", Preview.WindowCoordinates)
			SaveOption(szOptionsPath, "ZoomMode", Preview.ZoomMode)
			SaveOption(szOptionsPath, "Zoom", Preview.Zoom)

			' Printer options
			szOptionsPath = "Options/Printer"
			With g_objOptions
				SaveOption(szOptionsPath, "ColorMode", .Printer.ColorMode)
				SaveOption(szOptionsPath, "Device", .Printer.Device)
				SaveOption(szOptionsPath, "Duplex", .Printer.Duplex)
				SaveOption(szOptionsPath, "LineSpacing", .Printer.LineSpacing)
				SaveOption(szOptionsPath, "PaperBin", .Printer.PaperBin)
				SaveOption(szOptionsPath, "PaperSize", .Printer.PaperSize)
				SaveOption(szOptionsPath, "PrintQuality", .Printer.PrintQuality)
				SaveOption(szOptionsPath, "ScaleOutput", .Printer.ScaleOutput)
			End With

			' Registration page: this options are used for regular version only
			szOptionsPath = "Options/Registration"
			' Registration is written even when LoadOptions was told not to restore it, so the
			' values in memory replace what the file held.
			SaveOption(szOptionsPath, "RegistrationCode", Registration.RegistrationCode)
			SaveOption(szOptionsPath, "UpgradeRegistrationCode", Registration.UpgradeRegistrationCode)
			SaveOption(szOptionsPath, "UserName", Registration.UserName)

			' Objects options
			SaveObjectOptions()

			' Fonts
			SaveFonts()

			' A document that was never loaded has no child nodes and is not written, so a failed
			' load does not replace the file with an empty document.
			If Not g_xmlOptions Is Nothing Then
				If g_xmlOptions.HasChildNodes Then
					iRetryCount = 1
					bRetry = True
					' Up to 10 attempts with no delay between them. If the last attempt fails,
					' its error is reported.
					Do While bRetry And iRetryCount <= 10
						iRetryCount = iRetryCount + 1
						bRetry = False
						Try
							szPath = Path.Combine(My.Application.Info.DirectoryPath, "config\options.xml")
							g_xmlOptions.Save(szPath)
						Catch ex As Exception
							bRetry = True
							' The rethrown error leaves the retry loop and reaches the outer
							' Catch, where ShowError reports it.
							If iRetryCount > 10 Then Throw
						End Try
					Loop
				End If
			End If

		Catch ex As Exception
			' Values already copied into g_xmlOptions stay there in memory even when the file
			' write fails.
			ShowError(ex, szDescription)
		End Try

	End Sub
End Class
