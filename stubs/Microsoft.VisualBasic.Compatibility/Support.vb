' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support of the Visual Basic 6 compatibility
' library: the ItemData of list and combo boxes, a number kept with each entry.
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    <Microsoft.VisualBasic.HideModuleName()>
    Public Module Support

        ' The numbers of each list, by entry index; an entry without a number has 0.
        Private ReadOnly ItemData As New ConditionalWeakTable(Of ListControl, Dictionary(Of Integer, Integer))

        Private Function Items(ByVal list As ListControl) As IList
            If TypeOf list Is ComboBox Then Return DirectCast(list, ComboBox).Items
            If TypeOf list Is ListBox Then Return DirectCast(list, ListBox).Items
            Throw New ArgumentException("Not a list box or combo box.", NameOf(list))
        End Function

        Private Sub CheckIndex(ByVal list As ListControl, ByVal index As Integer)
            If index < 0 OrElse index >= Items(list).Count Then
                Throw New ArgumentOutOfRangeException(NameOf(index))
            End If
        End Sub

        Public Sub SetItemData(ByVal list As ListControl, ByVal index As Integer, ByVal data As Integer)
            CheckIndex(list, index)
            ItemData.GetOrCreateValue(list)(index) = data
        End Sub

        Public Function GetItemData(ByVal list As ListControl, ByVal index As Integer) As Integer
            CheckIndex(list, index)
            Dim numbers As Dictionary(Of Integer, Integer) = Nothing
            Dim data As Integer
            If ItemData.TryGetValue(list, numbers) AndAlso numbers.TryGetValue(index, data) Then Return data
            Return 0
        End Function

    End Module

End Namespace
