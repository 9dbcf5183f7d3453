' A dialog that edits one scanner's colour, DPI and zoom settings for a given user, machine and
' module. The constructor stores the connection, identifiers, scanner name and service, and copies
' any existing settings into the three editors. On save, each editor must hold a value. The
' service then creates a new record, or the existing record is updated, and the service persists
' it through the connection string. Only a save without errors sets the dialog result to OK.
Imports System.Windows.Forms
Imports Lanletia.GalveTor.Shared.Libraries
Imports Lanletia.Shared.Libraries.Interfaces
Imports Lanletia.Shared.Libraries.Helpers
Imports Lanletia.Shared

Public Class DefinicoesScannerForm

    Private Property Conexao As String
    Private Property UtilizadorId As Integer
    Private Property MaquinaId As String
    Private Property ModuloId As Integer

    Private Property ScannerNome As String
    Private Property Servico As IScannerDefinicoesServico
    ''' <summary>
    ''' Starts as Nothing when no settings exist. Once the service creates a record, this keeps it
    ''' even if that save fails, so a retry updates the same record instead of creating another.
    ''' </summary>
    Private Property DefinicoesScanner As IScannerDefinicoes

    ''' <summary>
    ''' Settings of one scanner for a user, machine and module, saved through the service; the current settings, if any,
    ''' fill the fields and are the record that Save changes.
    ''' </summary>
    Public Sub New(conexao As String, utilizadorId As Integer, maquinaId As String, moduloId As Integer, scannerNome As String,
                   servico As IScannerDefinicoesServico, Optional definicoesScanner As IScannerDefinicoes = Nothing)
        InitializeComponent()
        Me.Conexao = conexao
        Me.UtilizadorId = utilizadorId
        Me.MaquinaId = maquinaId
        Me.ModuloId = moduloId
        Me.ScannerNome = scannerNome
        Me.Servico = servico
        Me.DefinicoesScanner = definicoesScanner
        If definicoesScanner IsNot Nothing Then
            cmbCor.EditValue = definicoesScanner.Cor
            cmbDPI.EditValue = definicoesScanner.DPI
            editZoom.EditValue = definicoesScanner.Zoom
        End If
    End Sub

    Private Sub txtOkCancel_SaveEvent(ByVal sender As System.Object, ByVal e As OkCancelOperation.OperationEventArgs) Handles txtOkCancel.SaveEvent
        ' The dialog stays open for a correction; it closes below only once the settings are saved.
        e.Cancel = True
        ' The checks run in the order Cor, DPI, Zoom and stop at the first empty field, so each
        ' attempt shows at most one message.
        If cmbCor.EditValue Is Nothing Then
            MessageController.Instance.ShowMessage("O campo Cor é obrigatório", MessageController.enumIcon.Information)
            Exit Sub
        End If

        If cmbDPI.EditValue Is Nothing Then
            MessageController.Instance.ShowMessage("O campo DPI é obrigatório", MessageController.enumIcon.Information)
            Exit Sub
        End If

        If editZoom.EditValue Is Nothing Then
            MessageController.Instance.ShowMessage("O campo Zoom é obrigatório", MessageController.enumIcon.Information)
            Exit Sub
        End If

        If DefinicoesScanner Is Nothing Then
            ' The service builds the record from the user, machine, module, DPI and colour. Zoom
            ' is not among its arguments, so it is assigned right after.
            DefinicoesScanner = Servico.NovasDefinicoesScanner(UtilizadorId, MaquinaId, ModuloId, BUtils.ACInt(cmbDPI.EditValue), BUtils.ACInt(cmbCor.EditValue))
            DefinicoesScanner.Zoom = BUtils.ACInt(editZoom.EditValue)
        Else
            DefinicoesScanner.DPI = BUtils.ACInt(cmbDPI.EditValue)
            DefinicoesScanner.Cor = BUtils.ACInt(cmbCor.EditValue)
            DefinicoesScanner.Zoom = BUtils.ACInt(editZoom.EditValue)
        End If

        ' The scanner name is stamped on both the new and the updated record.
        DefinicoesScanner.ScannerNome = ScannerNome

        Dim oError As BError = Servico.SetDefinicoesScanner(Conexao, DefinicoesScanner)
        If oError.HasErrors() Then
            ' The message lists the errors of the validation type. Exiting here leaves the dialog
            ' open with the values as entered.
            MessageController.Instance.ShowMessage(oError.GetErrorsAsString(BError.enumErrorType.Validate), MessageController.enumIcon.Information)
            Exit Sub
        End If
        MessageController.Instance.ShowMessage("Definições guardadas com sucesso", MessageController.enumIcon.Success)

        ' This is reached only after the service reports no errors, so a caller seeing OK knows
        ' the settings were stored.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
