Imports System.Windows.Forms

Namespace ComponentModel
    Public Class PropertyGridUtils

        ' SELECT 1ST ITEM IN PROPERTY GRID
        ' UNFORTUNATELY 'PropertyGrid'.SelectedGridItem MUST BE SET TO NOTHING BEFORE A NEW OBJECT IS SELECTED
        Public Shared Sub Select1stItem(ByRef PropGrid As PropertyGrid)
            ' Walks up from the current selection to the nearest category item, or stops at the
            ' root item if none is found. Nothing happens when no item is selected.
            Dim Item As GridItem = PropGrid.SelectedGridItem
            If IsNothing(Item) Then Exit Sub
            Do
                If Item.GridItemType = GridItemType.Category Then Exit Do
                Item = Item.Parent
                If IsNothing(Item.Parent) Then Exit Do
            Loop
            PropGrid.SelectedGridItem = Item
        End Sub

    End Class

End Namespace
