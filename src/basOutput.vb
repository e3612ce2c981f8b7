''' <summary>
''' Layout values the output modules pass to OutputHeading (the heading level) and to
''' clsGrid.OutputHeader.
''' </summary>
Friend Module basOutput
    Friend Const OutputLayout As Integer = 0
    Friend Const vsAlignLeft As Integer = VSPrinter7Lib.TextAlignSettings.taLeftTop
    Friend Const OUTPUT_HEADING_INDENT As Integer = 0
End Module
