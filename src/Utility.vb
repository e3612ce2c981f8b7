''' <summary>
''' Separators of the grid text that clsGrid splits into cells and rows.
''' </summary>
Friend Module Utility
    Friend Const cTAB As String = vbTab
    Friend Const cCR As String = vbCr
End Module
