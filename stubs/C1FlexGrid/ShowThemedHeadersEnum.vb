' Stand-in for the ComponentOne FlexGrid: which header cells are drawn in the system theme.
Namespace C1.Win.C1FlexGrid
    Public Enum ShowThemedHeadersEnum
        None = 0
        Columns = 1
    End Enum
End Namespace
