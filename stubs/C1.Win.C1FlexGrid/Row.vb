' Stand-in for the C1.Win.C1FlexGrid grid library, which can't be had here: a grid row as AddItem
' returns it.

Namespace C1.Win.C1FlexGrid

    ''' <summary>A row of a grid, by its index (0 the first row, fixed rows included).</summary>
    Public Class Row

        Public Sub New(ByVal Index As Integer)
            Me.Index = Index
        End Sub

        ''' <summary>The row's index in the grid when it was added.</summary>
        Public ReadOnly Property Index As Integer

    End Class

End Namespace
