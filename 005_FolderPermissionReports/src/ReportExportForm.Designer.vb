Partial Class ReportExportForm
    Inherits System.Windows.Forms.Form

End Class
