' Pop-up form that lets the user tick entries from the supplied Attributes list and keeps
' SelectedAttributes matching the ticked codes.
Namespace Extensibility
Public Class AddAttributes : Inherits APopUpForm

    Public Property Attributes As List(Of Lanletia.Shared.Libraries.Extensibility.Attribute)

    Public Property SelectedAttributes As List(Of Lanletia.Shared.Libraries.Extensibility.Attribute)

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Attributes must be assigned before the form loads, because it is passed here.
        txtGroup.Inicia(Attributes, ", ", "CodAtributo", "Descricao", My.Resources.Errors.Id, My.Resources.Errors.Description)
        txtGroup.Properties.IncrementalSearch = True
    End Sub

    Private Sub txtGroup_EditValueChanged(sender As Object, e As EventArgs) Handles txtGroup.EditValueChanged
        Dim checkedCodes As String = txtGroup.Properties.GetCheckedItems()
        ' The list is rebuilt on each change, and it stays Nothing until the first change.
        SelectedAttributes = Attributes.Where(Function(attr) ContainsItem(checkedCodes, attr.CodAtributo.ToString)).ToList()
    End Sub

    Private Function ContainsItem(CheckedItems As String, Item As String)
        ' Matching compares whole trimmed codes, so "3, 12" matches 12 but not 1.
        Return CheckedItems.Split(",").Select(Function(i) Trim(i)).Contains(Item)
    End Function


End Class
End Namespace
