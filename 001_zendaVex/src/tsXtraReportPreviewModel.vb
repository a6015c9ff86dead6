Imports DevExpress.Xpf.Printing

''' <summary>
''' The preview model of a report shown in a "visualizadorinformes" tab; when the tab closes,
''' ApCabLin disposes its Report and then the model.
''' </summary>
Public Class tsXtraReportPreviewModel
    Inherits XtraReportPreviewModel

    Public Sub New(Report As DevExpress.XtraReports.IReport)
        MyBase.New(Report)
    End Sub

End Class
