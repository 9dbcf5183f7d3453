Namespace Extensibility
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class History
    Inherits APopUpForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(History))
        Me.txtOkCancelOperation = New RalraVan.CommonComponents.OkCancelOperation()
        Me.grdExtensibility = New RalraVan.CommonComponents.MyDXGrid()
        Me.grdViewExtensibility = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUsername = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.txtImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        CType(Me.grdExtensibility, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdViewExtensibility, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtOkCancelOperation
        '
        resources.ApplyResources(Me.txtOkCancelOperation, "txtOkCancelOperation")
        Me.txtOkCancelOperation.CancelText = "Fechar"
        Me.txtOkCancelOperation.ConfirmOnCancel = True
        Me.txtOkCancelOperation.HasCalcelButton = True
        Me.txtOkCancelOperation.HasSaveButton = False
        Me.txtOkCancelOperation.Mode = Lanletia.GalveTor.Shared.Libraries.BUtils.enumMode.View
        Me.txtOkCancelOperation.Name = "txtOkCancelOperation"
        Me.txtOkCancelOperation.SaveText = "OK"
        '
        'grdExtensibility
        '
        Me.grdExtensibility.AllowDelete = False
        Me.grdExtensibility.AllowFilter = False
        Me.grdExtensibility.AllowGroup = False
        Me.grdExtensibility.AllowNew = False
        Me.grdExtensibility.AllowSummaries = False
        Me.grdExtensibility.AllowUpdate = False
        resources.ApplyResources(Me.grdExtensibility, "grdExtensibility")
        Me.grdExtensibility.EntradaId = "0"
        Me.grdExtensibility.HasAdvancedFilters = True
        Me.grdExtensibility.HasColumnsAutoWidth = False
        Me.grdExtensibility.HasContextMenu = False
        Me.grdExtensibility.HasRowFilter = False
        Me.grdExtensibility.MainView = Me.grdViewExtensibility
        Me.grdExtensibility.Name = "grdExtensibility"
        Me.grdExtensibility.ShowIndicator = False
        Me.grdExtensibility.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        Me.grdExtensibility.StConnection = ""
        Me.grdExtensibility.UtilizadorId = CType(0, Short)
        Me.grdExtensibility.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grdViewExtensibility})
        '
        'grdViewExtensibility
        '
        Me.grdViewExtensibility.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDate, Me.colUsername, Me.colValue, Me.colUserId})
        Me.grdViewExtensibility.GridControl = Me.grdExtensibility
        Me.grdViewExtensibility.Name = "grdViewExtensibility"
        Me.grdViewExtensibility.OptionsView.ShowIndicator = False
        Me.grdViewExtensibility.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[True]
        '
        'colDate
        '
        resources.ApplyResources(Me.colDate, "colDate")
        Me.colDate.DisplayFormat.FormatString = "G"
        Me.colDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDate.FieldName = "Date"
        Me.colDate.Name = "colDate"
        '
        'colUsername
        '
        resources.ApplyResources(Me.colUsername, "colUsername")
        Me.colUsername.FieldName = "UserName"
        Me.colUsername.Name = "colUsername"
        '
        'colValue
        '
        resources.ApplyResources(Me.colValue, "colValue")
        Me.colValue.FieldName = "Value"
        Me.colValue.Name = "colValue"
        '
        'colUserId
        '
        resources.ApplyResources(Me.colUserId, "colUserId")
        Me.colUserId.FieldName = "UserId"
        Me.colUserId.Name = "colUserId"
        '
        'txtImageCollection
        '
        Me.txtImageCollection.ImageStream = CType(resources.GetObject("txtImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.txtImageCollection.InsertGalleryImage("additem_16x16.png", "images/actions/additem_16x16.png", DevExpress.Images.ImageResourceCache.Default.GetImage("images/actions/additem_16x16.png"), 0)
        Me.txtImageCollection.Images.SetKeyName(0, "additem_16x16.png")
        '
        'History
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.grdExtensibility)
        Me.Controls.Add(Me.txtOkCancelOperation)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "History"
        CType(Me.grdExtensibility, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdViewExtensibility, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtOkCancelOperation As CommonComponents.OkCancelOperation
    Friend WithEvents grdExtensibility As CommonComponents.MyDXGrid
    Friend WithEvents grdViewExtensibility As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colUserId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUsername As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents txtImageCollection As DevExpress.Utils.ImageCollection
End Class
End Namespace
