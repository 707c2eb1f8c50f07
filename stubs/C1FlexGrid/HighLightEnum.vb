' Stand-in for the ComponentOne FlexGrid: when the selected rows are highlighted.
Namespace C1.Win.C1FlexGrid
    Public Enum HighLightEnum
        Always = 0
        Never = 1
    End Enum
End Namespace
