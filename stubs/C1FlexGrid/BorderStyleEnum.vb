' Stand-in for the ComponentOne FlexGrid: border styles of the grid.
Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None = 0
        XpThemes = 1
    End Enum
End Namespace
