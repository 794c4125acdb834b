<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Menus_Form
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
        Me.MNU_Main = New System.Windows.Forms.MenuStrip()
        Me.tb_View_GraphResults = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_PrintOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_ExportOutput = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_View_OutputControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_DesignRequirements = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_InitialGuesses = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_BatchRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Analysis_Transient = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Analysis_Steady = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Options_UserOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_SelectNFPAGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_PumpSuggestion = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_MapAPIObjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_AEXExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Tools_AEXImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Run_RunModel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Run = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_View_Checklist = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_View_Output = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Analysis_FluidGroups = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Analysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_View_SelectGraphData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Database = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Database_Review = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Database_CreateCost = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_WebSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_WebLatest_Release = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_UserGuides = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_HowtoOrder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_ChangeDemoOption = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_USBKeyDiag = New System.Windows.Forms.ToolStripMenuItem()
        Me.tb_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNU_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'MNU_Main
        '
        Me.MNU_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNU_File, Me.MNU_View, Me.MNU_Database, Me.MNU_Analysis, Me.MNU_Run, Me.MNU_Tools, Me.MNU_Options, Me.MNU_Help})
        Me.MNU_Main.Location = New System.Drawing.Point(0, 0)
        Me.MNU_Main.Name = "MNU_Main"
        Me.MNU_Main.Size = New System.Drawing.Size(400, 24)
        Me.MNU_Main.TabIndex = 0
        '
        'MNU_File
        '
        Me.MNU_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_File_New, Me.tb_File_Open, Me.tb_File_Save, Me.tb_File_SaveAs, Me.tb_File_ExportOutput, Me.tb_File_PrintOutput, Me.tb_File_Exit})
        Me.MNU_File.Name = "MNU_File"
        Me.MNU_File.Text = "&File"
        '
        'tb_File_New
        '
        Me.tb_File_New.Name = "tb_File_New"
        Me.tb_File_New.Text = "&New"
        '
        'tb_File_Open
        '
        Me.tb_File_Open.Name = "tb_File_Open"
        Me.tb_File_Open.Text = "&Open..."
        '
        'tb_File_Save
        '
        Me.tb_File_Save.Name = "tb_File_Save"
        Me.tb_File_Save.Text = "&Save"
        '
        'tb_File_SaveAs
        '
        Me.tb_File_SaveAs.Name = "tb_File_SaveAs"
        Me.tb_File_SaveAs.Text = "Save &As..."
        '
        'tb_File_Exit
        '
        Me.tb_File_Exit.Name = "tb_File_Exit"
        Me.tb_File_Exit.Text = "E&xit"
        '
        'MNU_View
        '
        Me.MNU_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_View_SelectGraphData, Me.tb_View_Output, Me.tb_View_Checklist, Me.tb_View_OutputControl, Me.tb_View_GraphResults})
        Me.MNU_View.Name = "MNU_View"
        Me.MNU_View.Text = "&View"
        '
        'tb_View_SelectGraphData
        '
        Me.tb_View_SelectGraphData.Enabled = False
        Me.tb_View_SelectGraphData.Name = "tb_View_SelectGraphData"
        Me.tb_View_SelectGraphData.Text = "Select Graph Data"
        '
        'MNU_Database
        '
        Me.MNU_Database.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Database_Review, Me.tb_Database_CreateCost})
        Me.MNU_Database.Name = "MNU_Database"
        Me.MNU_Database.Text = "&Database"
        '
        'tb_Database_Review
        '
        Me.tb_Database_Review.Name = "tb_Database_Review"
        Me.tb_Database_Review.Text = "&Review"
        '
        'tb_Database_CreateCost
        '
        Me.tb_Database_CreateCost.Name = "tb_Database_CreateCost"
        Me.tb_Database_CreateCost.Text = "&Create Cost Database"
        '
        'MNU_Analysis
        '
        Me.MNU_Analysis.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Analysis_FluidGroups, Me.tb_Analysis_Steady, Me.tb_Analysis_Transient})
        Me.MNU_Analysis.Name = "MNU_Analysis"
        Me.MNU_Analysis.Text = "&Analysis"
        '
        'tb_Analysis_FluidGroups
        '
        Me.tb_Analysis_FluidGroups.Name = "tb_Analysis_FluidGroups"
        Me.tb_Analysis_FluidGroups.Text = "Fluid Groups..."
        '
        'tb_View_Output
        '
        Me.tb_View_Output.Name = "tb_View_Output"
        Me.tb_View_Output.Text = "Output"
        '
        'tb_View_Checklist
        '
        Me.tb_View_Checklist.Name = "tb_View_Checklist"
        Me.tb_View_Checklist.Text = "Checklist"
        '
        'MNU_Run
        '
        Me.MNU_Run.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Run_RunModel})
        Me.MNU_Run.Name = "MNU_Run"
        Me.MNU_Run.Text = "&Run"
        '
        'tb_Run_RunModel
        '
        Me.tb_Run_RunModel.Name = "tb_Run_RunModel"
        Me.tb_Run_RunModel.Text = "Run Model"
        '
        'MNU_Tools
        '
        Me.MNU_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Tools_AEXImport, Me.tb_Tools_AEXExport, Me.tb_Tools_MapAPIObjects, Me.tb_Tools_SelectNFPAGroup, Me.tb_Tools_PumpSuggestion, Me.tb_Tools_BatchRun, Me.tb_Tools_InitialGuesses, Me.tb_Tools_DesignRequirements})
        Me.MNU_Tools.Name = "MNU_Tools"
        Me.MNU_Tools.Text = "&Tools"
        '
        'tb_Tools_AEXImport
        '
        Me.tb_Tools_AEXImport.Name = "tb_Tools_AEXImport"
        Me.tb_Tools_AEXImport.Text = "Import AEX Pump Datasheet..."
        '
        'tb_Tools_AEXExport
        '
        Me.tb_Tools_AEXExport.Name = "tb_Tools_AEXExport"
        Me.tb_Tools_AEXExport.Text = "Export AEX Pump Datasheet..."
        '
        'tb_Tools_MapAPIObjects
        '
        Me.tb_Tools_MapAPIObjects.Name = "tb_Tools_MapAPIObjects"
        Me.tb_Tools_MapAPIObjects.Text = "Map API Objects..."
        '
        'tb_Tools_SelectNFPAGroup
        '
        Me.tb_Tools_SelectNFPAGroup.Name = "tb_Tools_SelectNFPAGroup"
        Me.tb_Tools_SelectNFPAGroup.Text = "Select NFPA Group..."
        '
        'tb_Tools_PumpSuggestion
        '
        Me.tb_Tools_PumpSuggestion.Name = "tb_Tools_PumpSuggestion"
        Me.tb_Tools_PumpSuggestion.Text = "Pump Suggestion..."
        '
        'MNU_Options
        '
        Me.MNU_Options.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Options_UserOptions})
        Me.MNU_Options.Name = "MNU_Options"
        Me.MNU_Options.Text = "&Options"
        '
        'tb_Options_UserOptions
        '
        Me.tb_Options_UserOptions.Name = "tb_Options_UserOptions"
        Me.tb_Options_UserOptions.Text = "User Options..."
        '
        'tb_Analysis_Steady
        '
        Me.tb_Analysis_Steady.Name = "tb_Analysis_Steady"
        Me.tb_Analysis_Steady.Text = "Steady"
        '
        'tb_Analysis_Transient
        '
        Me.tb_Analysis_Transient.Name = "tb_Analysis_Transient"
        Me.tb_Analysis_Transient.Text = "Transient"
        '
        'tb_Tools_BatchRun
        '
        Me.tb_Tools_BatchRun.Name = "tb_Tools_BatchRun"
        Me.tb_Tools_BatchRun.Text = "Batch Run..."
        '
        'tb_Tools_InitialGuesses
        '
        Me.tb_Tools_InitialGuesses.Name = "tb_Tools_InitialGuesses"
        Me.tb_Tools_InitialGuesses.Text = "Transfer Results to Initial Guesses"
        '
        'tb_Tools_DesignRequirements
        '
        Me.tb_Tools_DesignRequirements.Name = "tb_Tools_DesignRequirements"
        Me.tb_Tools_DesignRequirements.Text = "Design Requirements..."
        '
        'tb_View_OutputControl
        '
        Me.tb_View_OutputControl.Name = "tb_View_OutputControl"
        Me.tb_View_OutputControl.Text = "Output Control..."
        '
        'tb_File_ExportOutput
        '
        Me.tb_File_ExportOutput.Name = "tb_File_ExportOutput"
        Me.tb_File_ExportOutput.Text = "Export Output..."
        '
        'tb_File_PrintOutput
        '
        Me.tb_File_PrintOutput.Name = "tb_File_PrintOutput"
        Me.tb_File_PrintOutput.Text = "Print Output to PDF..."
        '
        'tb_View_GraphResults
        '
        Me.tb_View_GraphResults.Name = "tb_View_GraphResults"
        Me.tb_View_GraphResults.Text = "Graph Results"
        '
        'MNU_Help
        '
        Me.MNU_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tb_Help_WebSupport, Me.tb_Help_WebLatest_Release, Me.tb_Help_UserGuides, Me.tb_Help_HowtoOrder, Me.tb_Help_ChangeDemoOption, Me.tb_Help_Support, Me.tb_Help_USBKeyDiag, Me.tb_Help_About})
        Me.MNU_Help.Name = "MNU_Help"
        Me.MNU_Help.Text = "&Help"
        '
        'tb_Help_WebSupport
        '
        Me.tb_Help_WebSupport.Name = "tb_Help_WebSupport"
        Me.tb_Help_WebSupport.Text = "Web Support"
        '
        'tb_Help_WebLatest_Release
        '
        Me.tb_Help_WebLatest_Release.Name = "tb_Help_WebLatest_Release"
        Me.tb_Help_WebLatest_Release.Text = "Latest Release"
        '
        'tb_Help_UserGuides
        '
        Me.tb_Help_UserGuides.Name = "tb_Help_UserGuides"
        Me.tb_Help_UserGuides.Text = "User Guides"
        '
        'tb_Help_HowtoOrder
        '
        Me.tb_Help_HowtoOrder.Name = "tb_Help_HowtoOrder"
        Me.tb_Help_HowtoOrder.Text = "How to Order"
        '
        'tb_Help_ChangeDemoOption
        '
        Me.tb_Help_ChangeDemoOption.Name = "tb_Help_ChangeDemoOption"
        Me.tb_Help_ChangeDemoOption.Text = "Change Demo Option"
        '
        'tb_Help_Support
        '
        Me.tb_Help_Support.Name = "tb_Help_Support"
        Me.tb_Help_Support.Text = "&Support"
        '
        'tb_Help_USBKeyDiag
        '
        Me.tb_Help_USBKeyDiag.Name = "tb_Help_USBKeyDiag"
        Me.tb_Help_USBKeyDiag.Text = "USB Key Diagnostics"
        '
        'tb_Help_About
        '
        Me.tb_Help_About.Name = "tb_Help_About"
        Me.tb_Help_About.Text = "&About"
        '
        'Menus_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 100)
        Me.Controls.Add(Me.MNU_Main)
        Me.MainMenuStrip = Me.MNU_Main
        Me.Name = "Menus_Form"
        Me.ShowInTaskbar = False
        Me.Text = "Menus_Form"
        Me.MNU_Main.ResumeLayout(False)
        Me.MNU_Main.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MNU_Main As System.Windows.Forms.MenuStrip
    Friend WithEvents MNU_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_View_SelectGraphData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Database As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Database_Review As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Database_CreateCost As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_WebSupport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_WebLatest_Release As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_UserGuides As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_HowtoOrder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_ChangeDemoOption As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_Support As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_USBKeyDiag As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Analysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Analysis_FluidGroups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_View_Output As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_View_Checklist As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Run As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Run_RunModel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_AEXImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_AEXExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_MapAPIObjects As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_SelectNFPAGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_PumpSuggestion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNU_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Options_UserOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Analysis_Steady As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Analysis_Transient As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_BatchRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_InitialGuesses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_Tools_DesignRequirements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_View_OutputControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_ExportOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_File_PrintOutput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tb_View_GraphResults As System.Windows.Forms.ToolStripMenuItem
End Class
