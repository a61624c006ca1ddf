Namespace Global.PlotSettingsDto
    ''' <summary>
    ''' One drawing to plot, as a calling program passes it to frmPlotUtility.OnPlot_Click.
    ''' </summary>
    Public Class PlotSetting
        Public full_path As String
        Public file_name As String
        Public layout_name As String
        Public plot_area As String
        Public plot_window As String
        Public center_on_page As Boolean
        Public plot_offset As String
        Public fit_plot As Boolean
        Public scale As String
        Public plot_style As String
        Public paper_size As String
        Public orientation As String
    End Class
End Namespace
