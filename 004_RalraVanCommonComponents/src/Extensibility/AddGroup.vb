' Popup form that shows the supplied Groups in txtGroup and exposes, through Group, the entry
' whose IDGrupo matches the editor's value.
Imports Lanletia.Shared.Libraries.Extensibility
Imports DevExpress.XtraEditors

Imports RalraVan.CommonComponents.Extensions.Extensions

Namespace Extensibility
Public Class AddGroup
    Inherits APopUpForm

#Region "Properties"

    Public Property Groups As List(Of Group)
    Public Property Group As Group

#End Region

#Region "Methods"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        txtGroup.SetBaseConfiguration()

        ' Groups must be set before the form loads, since its list is handed to the editor here.
        txtGroup.Inicia(Groups, NameOf(Group.IDGrupo), NameOf(Group.Descricao), My.Resources.Errors.Id, My.Resources.Errors.Description, "", "", 0, "", 0, "", 0)
    End Sub

    Private Sub txtGroup_EditValueChanged(sender As Object, e As EventArgs) Handles txtGroup.EditValueChanged
        ' Group becomes Nothing when no group's IDGrupo equals the editor value.
        Group = Groups.FirstOrDefault(Function(g) g.IDGrupo = txtGroup.EditValue)
    End Sub

#End Region

End Class
End Namespace
