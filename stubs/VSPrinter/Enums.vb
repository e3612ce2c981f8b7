' Stand-in for the VSPrinter7 ActiveX type library enums (VSPrinter7Lib) and the VSFlex7 namespace.
Namespace VSPrinter7Lib

    Public Enum TextAlignSettings
        taLeftTop = 0
        taRightTop = 1
        taCenterTop = 2
        taJustTop = 3
        taLeftMiddle = 4
        taRightMiddle = 5
        taCenterMiddle = 6
        taJustMiddle = 7
        taLeftBottom = 8
        taRightBottom = 9
        taCenterBottom = 10
        taJustBottom = 11
        taLeftBaseline = 12
        taRightBaseline = 13
        taCenterBaseline = 14
        taJustBaseline = 15
        taLeftJustify = 3
    End Enum

    Public Enum TableBorderSettings
        tbNone = 0
        tbBottom = 1
        tbTop = 2
        tbTopBottom = 3
        tbBox = 4
        tbColumns = 5
        tbColTopBottom = 6
        tbAll = 7
        tbBoxRows = 8
        tbBoxColumns = 9
        tbBelowHeader = 10
        tbRows = 11
    End Enum

    Public Enum TableCellSettings
        tcIndent = 1
        tcBackColor = 2
        tcForeColor = 3
    End Enum

    Public Enum PageBorderSettings
        pbNone = 0
        pbBottom = 1
        pbTop = 2
        pbTopBottom = 3
        pbBox = 4
        pbColumns = 5
        pbColTopBottom = 6
        pbAll = 7
    End Enum

    Public Enum OrientationSettings
        orPortrait = 0
        orLandscape = 1
    End Enum

    Public Enum ZoomModeSettings
        zmPercentage = 0
        zmPageWidth = 1
        zmWholePage = 2
        zmTwoPages = 3
        zmThumbnail = 4
        zmStretch = 5
    End Enum

    Public Enum PrintQualitySettings
        pqDraft = -1
        pqLow = -2
        pqMedium = -3
        pqHigh = -4
    End Enum

    Public Enum DuplexSettings
        dpSimplex = 1
        dpHorizontal = 2
        dpVertical = 3
        vbPRDPSimplex = 1
        vbPRDPHorizontal = 2
        vbPRDPVertical = 3
    End Enum

    Public Enum PaperSizeSettings
        pprLetter = 1
        pprLegal = 5
        pprA4 = 9
        pprUser = 256
    End Enum

    Public Enum PaperBinSettings
        binUpper = 1
        binLower = 2
        binManual = 4
        binAuto = 7
    End Enum

    Public Enum ReadyStateSettings
        vsPRNotOpen = 0
        vsPRReady = 1
        vsPRBusy = 2
    End Enum

End Namespace

Namespace VSFlex7
    ''' <summary>
    ''' VSFlex7 holds only this empty class in this stub, whereas the real VSFlex7 library defines
    ''' the VSFlexGrid control and its types.
    ''' </summary>
    Friend Class VSFlexPlaceholder
    End Class
End Namespace
