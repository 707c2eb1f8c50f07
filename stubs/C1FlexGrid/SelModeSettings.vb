' Stand-in for the ComponentOne FlexGrid (classic): what a click selects.
Namespace C1.Win.C1FlexGrid.Classic
    Public Enum SelModeSettings
        flexSelectionFree = 0
        flexSelectionByRow = 1
    End Enum
End Namespace
