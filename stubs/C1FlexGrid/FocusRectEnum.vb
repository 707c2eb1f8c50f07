' Stand-in for the ComponentOne FlexGrid: how the cell with the focus is marked.
Namespace C1.Win.C1FlexGrid
    Public Enum FocusRectEnum
        None = 0
    End Enum
End Namespace
