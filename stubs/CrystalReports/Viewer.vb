' Stand-in for SAP's WPF report viewer control, which no registry serves: it shows the stand-in
' engine's plain-text rendering of the report given as its source.
Imports System.Windows.Controls
Imports CrystalDecisions.CrystalReports.Engine

Namespace SAPBusinessObjects.WPF.Viewer

    Public Class CrystalReportsViewer
        Inherits ContentControl

        Public ReadOnly Property ViewerCore As ViewerCore

        Public Sub New()
            ViewerCore = New ViewerCore(Me)
        End Sub
    End Class

    Public Class ViewerCore
        Private ReadOnly _viewer As CrystalReportsViewer
        Private _reportSource As Object

        Friend Sub New(viewer As CrystalReportsViewer)
            _viewer = viewer
        End Sub

        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(value As Object)
                _reportSource = value
                ' The whole rendering sits in one scrolling text box, where the real viewer shows
                ' the report page by page.
                _viewer.Content = New TextBox With {
                    .Text = String.Join(Environment.NewLine, CType(value, ReportDocument).RenderLines()),
                    .IsReadOnly = True,
                    .FontFamily = New System.Windows.Media.FontFamily("Courier New"),
                    .VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                    .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto}
            End Set
        End Property
    End Class

End Namespace
