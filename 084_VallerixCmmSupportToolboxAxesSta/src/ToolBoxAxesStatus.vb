' Designer half of a partial form class deriving from ServiceUI, which disposes the designer's
' component container and declares shared data-gathering and plot references, format strings and
' configuration values for the class.
#Region "using ..."
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Toolbox.Plot
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ToolBoxAxesStatus
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal; during finalization, when
            ' disposing is False, managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if releasing a component throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

#Region "declarations ..."
    'declarations => Form
    Private Shared _talkDG As DataGathering
    ''' <summary>
    ''' Shared like _talkDG, so one plot reference is common to every instance of the form.
    ''' </summary>
    Private Shared _plot As ToolBoxPlot

    Private formatPosition As String
    Private formatVelocity As String
    Private formatFollowingError As String

    Public Const CONFIG_FILE_NAME As String = "Vallerix.Cmm.Support.Config.ini"
    Public PRODUCT_NAME As String

    Private Const DefaultHeight As Integer = 374

#End Region
End Class
