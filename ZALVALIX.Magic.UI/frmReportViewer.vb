''' <summary>
''' Shows a local report. By default it prints the preview's validation errors held in
''' FileFormatErrorBindingSource; callers may load another embedded report into ReportViewer1.
''' </summary>
Public Class frmReportViewer

End Class
