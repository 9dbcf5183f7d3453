' A form for editing a saved grid layout: its description, its default flag, its share-with-all
' flag and the list of users it is assigned to. OnLoad copies Layout into the editors and binds
' the users grid to a BindingList that wraps Layout.Users. The save handler writes the editor
' values back into that same Layout object. When not saving as supervisor, ticking share-with-all
' raises PedidoUtilizadoresVisivelParaTodos instead, and OnRecebidosUtilizadoresVisivelParaTodos
' adds the received user ids to Layout.Users. Layout, ConnectionString, UserId and
' GravarComoSupervisor are read in OnLoad, so they must be set before the form loads.
Imports RalraVan.CommonComponents.Extensions
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports Lanletia.Shared.Libraries
Imports Lanletia.GalveTor.Shared.Libraries.BUtils

Public Class EditLayout

    ''' <summary>
    ''' When this is Nothing, the editors stay blank, the grid stays unbound, and saving changes
    ''' nothing.
    ''' </summary>
    Public Property Layout As LayoutManager.Layout = Nothing
    ''' <summary>
    ''' When True, the default checkbox is read-only and follows the share-with-all box, and every
    ''' validated grid row is marked as default.
    ''' </summary>
    Public Property GravarComoSupervisor As Boolean = False
    Private Property Users As List(Of Lanletia.Shared.Libraries.Users.User)
    Public Property ConnectionString As String
    Public Property UserId As Integer

    Public Event PedidoUtilizadoresVisivelParaTodos()

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        If GravarComoSupervisor = True Then
            editPredefinido.Properties.ReadOnly = True
        End If

        If Not IsNothing(Layout) Then
            txtDescription.EditValue = Layout.Description
            editPredefinido.EditValue = Layout.IsDefault
            editPartilharComTodos.EditValue = Layout.VisibleForAll
        End If

        ' This list is fetched with an empty filter. It serves as the lookup source for the UserId
        ' column and is narrowed per row in ShownEditor.
        Users = Lanletia.Shared.Libraries.Users.GetUsers(ConnectionString, New Lanletia.Shared.Libraries.Users.User.Filter)

        grdUsersView.AddColumn(New Extensions.Column With {.FieldName = "UserId", .Caption = My.Resources.Errors.Utilizador, .DataSource = Users, .DisplayMember = "Name", .ValueMember = "ID"})
        grdUsersView.AddColumn(New Extensions.Column With {.FieldName = "IsDefault", .Caption = "Predefinido", .Width = 135})
        grdUsersView.SetBaseConfiguration()

        grdUsersView.BestFitColumns()
        grdUsers.ShowIndicator = True
        grdUsers.AllowNew = True
        grdUsers.AllowUpdate = True
        grdUsers.ShowFindPanel = False

        If Not IsNothing(Layout) Then
            ' The BindingList wraps Layout.Users rather than copying it, so rows the grid adds or
            ' deletes change the layout's own list.
            grdUsers.DataSource = New BindingList(Of LayoutManager.Layout.User)(Layout.Users)
        End If

        ' IsDefault cannot be edited by hand. Only ValidateRow sets it, and only in supervisor
        ' mode.
        grdUsersView.Columns("IsDefault").OptionsColumn.AllowEdit = False

    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        If Not IsNothing(Layout) Then
            Me.Text = $"{DictionaryController.Instance.GetDictionaryValue("Alterar")} {Layout.Description}"
        End If
    End Sub

    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent
        ' The editor values are converted implicitly to the layout's property types.
        If IsNothing(Layout) Then Return
        Layout.Description = txtDescription.EditValue
        Layout.IsDefault = editPredefinido.EditValue
        Layout.VisibleForAll = editPartilharComTodos.EditValue
        Layout.GravadoPorSupervisor = GravarComoSupervisor
    End Sub

    Private Sub grdUsersView_KeyUp(sender As Object, e As KeyEventArgs) Handles grdUsersView.KeyUp
        ' Delete removes the selected rows only while updates are allowed. RefreshDataSource then
        ' redraws the grid from the changed list.
        If grdUsers.AllowUpdate AndAlso e.KeyCode = Keys.Delete Then
            grdUsersView.DeleteSelectedRows()
            grdUsers.RefreshDataSource()
        End If
    End Sub

    Private Sub grdUsersView_ShownEditor(sender As Object, e As EventArgs) Handles grdUsersView.ShownEditor
        Dim view As GridView = CType(sender, GridView)

        ' The lookup offers only users not yet in the layout, plus the row's current user so its
        ' value still shows. For example, if Layout.Users holds 3 and 7 and row 7 is being edited,
        ' the list offers 7 and every user except 3.
        If view.FocusedColumn.FieldName = "UserId" AndAlso TypeOf view.ActiveEditor Is SearchLookUpEdit Then
            Dim editor As SearchLookUpEdit = CType(view.ActiveEditor, SearchLookUpEdit)
            Dim IdUtilizadorEditado As Integer = view.GetFocusedRowCellValue("UserId")
            editor.Properties.DataSource = Users.Where(Function(u) u.ID = IdUtilizadorEditado Or Not Layout.Users.Any(Function(u2) u2.UserId = u.ID)).ToList
        End If

    End Sub

    Private Sub editPartilharComTodos_EditValueChanged(sender As Object, e As EventArgs) Handles editPartilharComTodos.EditValueChanged
        If GravarComoSupervisor Then
            editPredefinido.EditValue = editPartilharComTodos.EditValue
        ElseIf Not GravarComoSupervisor AndAlso Lanletia.GalveTor.Shared.Libraries.BUtils.ACBool(editPartilharComTodos.EditValue) Then
            If MessageController.Instance.ShowMessage("Não tem permissões de Supervisor. Quer adicionar todos os utilizadores na grelha abaixo?", MessageController.enumIcon.Question, MessageController.enumButtons.YesNo) = DialogResult.Yes Then
                WaitFormController.Instance.ShowWaitForm()
                RaiseEvent PedidoUtilizadoresVisivelParaTodos()
                WaitFormController.Instance.CloseWaitForm()
            End If
            editPartilharComTodos.EditValue = False
        End If
    End Sub

    Private Sub grdUsersView_ValidateRow(sender As Object, e As ValidateRowEventArgs) Handles grdUsersView.ValidateRow
        If GravarComoSupervisor Then
            Dim row As Object = grdUsersView.GetRow(e.RowHandle)
            ' The row is type-checked because GetRow can return something other than a
            ' Layout.User, such as Nothing.
            If TypeOf row Is LayoutManager.Layout.User Then
                CType(row, LayoutManager.Layout.User).IsDefault = True
            End If
        End If
    End Sub

    Public Sub OnRecebidosUtilizadoresVisivelParaTodos(utilizadores As IEnumerable(Of Integer))
        If utilizadores IsNot Nothing AndAlso Not IsNothing(Layout) Then
            ' BeginInvoke runs the additions and the grid refresh on the form's UI thread, so this
            ' method may be called from any thread.
            Me.BeginInvoke(Sub()
                               WaitFormController.Instance.ShowWaitForm()
                               ' Each id except the current user's is added once. SyncLock keeps
                               ' the check and the add together across parallel iterations, so ids
                               ' 5, 5 and UserId produce a single row for 5.
                               Parallel.ForEach(utilizadores.ToList, Sub(u)
                                                                         If u <> UserId Then
                                                                             SyncLock Layout.Users
                                                                                 If Not Layout.Users.Any(Function(u2) u2.UserId = u) Then
                                                                                     Layout.Users.Add(New LayoutManager.Layout.User With {.UserId = u})
                                                                                 End If
                                                                             End SyncLock
                                                                         End If
                                                                     End Sub)
                               grdUsers.RefreshDataSource()
                               WaitFormController.Instance.CloseWaitForm()
                           End Sub)

        End If
    End Sub

End Class
