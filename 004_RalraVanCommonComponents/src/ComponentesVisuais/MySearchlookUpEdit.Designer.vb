Namespace ComponentesVisuais

    Partial Class MySearchlookUpEdit

        Friend WithEvents fProperties As DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit
        Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView

        Private Sub InitializeComponent()
            Me.fProperties = New DevExpress.XtraEditors.Repository.RepositoryItemSearchLookUpEdit()
            Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
            CType(Me.fProperties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'fProperties
            '
            Me.fProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.fProperties.Name = "fProperties"
            Me.fProperties.View = Me.GridView1
            '
            'GridView1
            '
            Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
            Me.GridView1.Name = "GridView1"
            Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
            Me.GridView1.OptionsView.ShowGroupPanel = False
            CType(Me.fProperties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
