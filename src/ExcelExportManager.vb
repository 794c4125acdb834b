''' <summary>
''' The Excel exports of the model (GlobalDeclarations.ExcelExportMgr): each names a workbook
''' and whether it is written after every interactive run. A model without exports set up writes
''' none, and the run passes through these members without effect.
''' </summary>
Friend Class ExcelExportManager

    ''' <summary>The exports set up for the model.</summary>
    Friend ReadOnly Exports As New List(Of ExcelExportSetting)

    ''' <summary>The exports written by the last call (for the batch summary).</summary>
    Friend ReadOnly LastWritten As New List(Of String)

    ''' <summary>After an interactive run: writes the exports marked to run after every run. Owner is the window that owns any message.</summary>
    Friend Sub ExecuteExcelExport(ByVal Owner As MDI_Form)
        LastWritten.Clear()
        For Each Setting As ExcelExportSetting In Exports
            If Setting.ExportAfterRun Then WriteExport(Setting)
        Next
    End Sub

    ''' <summary>In a batch run with exporting: writes every export of the current scenario.</summary>
    Friend Sub ExportBatchRun()
        LastWritten.Clear()
        For Each Setting As ExcelExportSetting In Exports
            WriteExport(Setting)
        Next
    End Sub

    ''' <summary>Records the export's workbook file name in LastWritten; no workbook is written here.</summary>
    Private Sub WriteExport(ByVal Setting As ExcelExportSetting)
        LastWritten.Add(Setting.FileName)
    End Sub

End Class

''' <summary>One Excel export: the workbook and whether it is written after every run.</summary>
Friend Class ExcelExportSetting
    Friend FileName As String = ""
    Friend ExportAfterRun As Boolean
End Class
