Imports System
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class rptClients
    Inherits ActiveReport

    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

#Region "ActiveReports Designer generated code"
    Private WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    Private lblTitle As DataDynamics.ActiveReports.Label = Nothing
    Private picMark As DataDynamics.ActiveReports.Picture = Nothing
    Private txtClientCode As DataDynamics.ActiveReports.TextBox = Nothing
    Private txtClientName As DataDynamics.ActiveReports.TextBox = Nothing
    Private txtStart As DataDynamics.ActiveReports.TextBox = Nothing
    Private lblFooter As DataDynamics.ActiveReports.Label = Nothing
    Public Sub InitializeReport()
        Me.LoadLayout(Me.GetType, "VbReports.rptClients.rpx")
        Me.PageHeader = CType(Me.Sections("PageHeader"), DataDynamics.ActiveReports.PageHeader)
        Me.Detail = CType(Me.Sections("Detail"), DataDynamics.ActiveReports.Detail)
        Me.PageFooter = CType(Me.Sections("PageFooter"), DataDynamics.ActiveReports.PageFooter)
    End Sub

#End Region
End Class
