''' <summary>
''' The model checklist: the steps a model needs before it can run, each ticked when done. The
''' done flags are FORMMDI.ChecklistItemDone(1 to 3); SetupUCBeforeLoad brings them up to date
''' from the model and shows them.
''' </summary>
Friend Class CheckList_UC
    Inherits UserControl

    ''' <summary>The item texts, in checklist order (ChecklistItemDone index - 1).</summary>
    Private Shared ReadOnly ItemText() As String = {"Specify Analysis Type", "Specify Fluid Properties", "Define All Pipes and Junctions"}

    Friend WithEvents LBL_Title As New Label
    ''' <summary>One box per item, ticked when the item is done; the user cannot change them.</summary>
    Friend CHK_Item(2) As CheckBox

    Public Sub New()
        LBL_Title.Text = "Model Checklist"
        LBL_Title.Font = New Font(Font, FontStyle.Bold)
        LBL_Title.SetBounds(8, 8, 180, 18)
        Controls.Add(LBL_Title)
        For i As Integer = 0 To ItemText.Length - 1
            CHK_Item(i) = New CheckBox With {.Text = ItemText(i), .AutoCheck = False, .AutoSize = True}
            CHK_Item(i).SetBounds(12, 34 + 26 * i, 180, 22)
            Controls.Add(CHK_Item(i))
        Next
    End Sub

    ''' <summary>Brings the done flags up to date from the model and ticks the items that are done.</summary>
    Friend Sub SetupUCBeforeLoad()
        If FORMMDI Is Nothing Then Exit Sub
        FORMMDI.ChecklistItemDone(2) = Fluid_Mod.IsFluidAllDefined()
        FORMMDI.ChecklistItemDone(3) = ComponentData.AutoDefineAll()
        For i As Integer = 0 To ItemText.Length - 1
            CHK_Item(i).Checked = FORMMDI.ChecklistItemDone(i + 1)
        Next
    End Sub

End Class
