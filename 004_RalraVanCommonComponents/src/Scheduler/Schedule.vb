' Designer-generated part of a scheduler user control that disposes the designer component
' container and the refresh timer, then the base control, and declares the private state fields
' the control's other code shares.
Imports System.ComponentModel
Imports System.Threading
Imports RalraVan.Bases
Imports RalraVan.CommonComponents.Actions
Imports RalraVan.CommonComponents.Extensibility
Imports RalraVan.CommonComponents.Interfaces
Imports RalraVan.CommonComponents.Models.Scheduler
Imports RalraVan.CommonComponents.Services.Extensibility
Imports Lanletia.Shared.Libraries
Imports RalraVan.CommonComponents.Commands
Imports RalraVan.CommonComponents.Commands.Security
Imports RalraVan.CommonComponents.Commands.System
Imports Lanletia.Shared.Libraries.Exceptions
Imports Lanletia.Shared.Libraries.Scheduler
Imports RalraVan.CommonComponents.Helpers.ControlsSaveState
Imports RalraVan.CommonComponents.Models
Imports RalraVan.CommonComponents.Repositories.Scheduler
Imports RalraVan.CommonComponents.Services
Imports RalraVan.CommonComponents.Services.Scheduler
Imports RalraVan.CommonComponents.ViewModels
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.MVVM.Services
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Registrator
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.UI
Imports System.Data.SqlClient
Imports Lanletia.Shared.Libraries.Helpers
Imports RalraVan.CommonComponents.Scheduler.Models


Namespace Scheduler
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Schedule
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when disposing the container or the timer
        ' throws.
        Try
            ' The Nothing check skips the container when it was never assigned, and disposing is
            ' False on the finalizer path, where managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' The refresh timer is not one of the components: left running, it reloaded a closed control every minute.
            If disposing Then Timer.Dispose()
        Finally
            ' Base disposal comes last so the control's own resources are released before the base
            ' control tears down its handle and children.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Eventos"

#End Region


    Private extensibilityController As ExtensibilityController

    Private _Date As Date


    ''' <summary>
    ''' Generic over SearchFilter, so the layouts this controller handles carry the search filter
    ''' type.
    ''' </summary>
    Private _LayoutController As LayoutController(Of SearchFilter)

    ''' <summary>
    ''' A list rather than a single helper, so several NumericHelper instances can be held at once.
    ''' </summary>
    Private _ResourceTypeHelper As List(Of NumericHelper)

    Private _IsInDuplicateMode As Boolean

    Private lastAreasCount As Integer

    Private _IsInitialized As Boolean
    Private _IsFilterChanged As Boolean

    Private _AInicializarFiltros As Boolean

    Private AppointmentForm As AppointmentForm
End Class
End Namespace
