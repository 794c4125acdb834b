<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Workspace_Form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DiagramWS = New CodeBase.AFTGoView()
        Me.LVW_Objects = New System.Windows.Forms.ListView()
        Me.COL_Object = New System.Windows.Forms.ColumnHeader()
        Me.COL_Name = New System.Windows.Forms.ColumnHeader()
        Me.COL_Type = New System.Windows.Forms.ColumnHeader()
        Me.COL_Connections = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'LVW_Objects
        '
        Me.LVW_Objects.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.COL_Object, Me.COL_Name, Me.COL_Type, Me.COL_Connections})
        Me.LVW_Objects.Dock = System.Windows.Forms.DockStyle.Left
        Me.LVW_Objects.FullRowSelect = True
        Me.LVW_Objects.GridLines = True
        Me.LVW_Objects.HideSelection = False
        Me.LVW_Objects.Location = New System.Drawing.Point(0, 0)
        Me.LVW_Objects.MultiSelect = True
        Me.LVW_Objects.Name = "LVW_Objects"
        Me.LVW_Objects.Size = New System.Drawing.Size(440, 500)
        Me.LVW_Objects.TabIndex = 1
        Me.LVW_Objects.UseCompatibleStateImageBehavior = False
        Me.LVW_Objects.View = System.Windows.Forms.View.Details
        '
        'COL_Object
        '
        Me.COL_Object.Text = "Number"
        Me.COL_Object.Width = 60
        '
        'COL_Name
        '
        Me.COL_Name.Text = "Name"
        Me.COL_Name.Width = 140
        '
        'COL_Type
        '
        Me.COL_Type.Text = "Type"
        Me.COL_Type.Width = 110
        '
        'COL_Connections
        '
        Me.COL_Connections.Text = "Connections"
        Me.COL_Connections.Width = 120
        '
        'DiagramWS
        '
        Me.DiagramWS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DiagramWS.Location = New System.Drawing.Point(0, 0)
        Me.DiagramWS.Name = "DiagramWS"
        Me.DiagramWS.Size = New System.Drawing.Size(800, 500)
        Me.DiagramWS.TabIndex = 0
        '
        'Workspace_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 500)
        Me.Controls.Add(Me.DiagramWS)
        Me.Controls.Add(Me.LVW_Objects)
        Me.Name = "Workspace_Form"
        Me.Text = "Workspace"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DiagramWS As CodeBase.AFTGoView
    Friend WithEvents LVW_Objects As System.Windows.Forms.ListView
    Friend WithEvents COL_Object As System.Windows.Forms.ColumnHeader
    Friend WithEvents COL_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents COL_Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents COL_Connections As System.Windows.Forms.ColumnHeader
End Class
