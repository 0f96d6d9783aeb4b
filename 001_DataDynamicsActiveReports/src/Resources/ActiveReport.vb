Imports System
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Namespace [!output SAFE_NAMESPACE_NAME]
    Public Class [!output SAFE_CLASS_NAME]
        Inherits ActiveReport3

        Public Sub New()
            MyBase.New()
            InitializeReport()
        End Sub

#Region "ActiveReports Designer generated code"
        Private Sub InitializeReport()
        End Sub
#End Region
    End Class
End Namespace
