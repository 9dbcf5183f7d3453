' Dialog that collects settings for a new column: a name, a data type chosen from the DevExpress
' unbound column types, an optional mask, and whether to open the expression window. Load fills
' the type list and maps Enter and Escape to the save and cancel buttons. The save handler
' validates the inputs, copies them into the public properties and sets DialogResult to OK, so
' callers should read those properties only after an OK result.
Imports Lanletia.Shared.Libraries.Helpers
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Extensions
Public Class ConfiguraNovaColunaForm


    Public Property NomeColuna As String
    Public Property TipoDados As Integer
    Public Property Formato As Integer
    Public Property Mascara As String
    Public Property AbreEditor As Boolean


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ConfiguraNovaColunaForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The expression window option starts checked each time the form loads.
        cbAbrirJanelaExpressao.Checked = True

        Dim lVars As New List(Of NumericHelper)
        For Each tVar As DevExpress.Data.UnboundColumnType In [Enum].GetValues(GetType(DevExpress.Data.UnboundColumnType))
            ' Bound and Object fall into the empty case and are left out of the list. Every other
            ' enum member is added with its integer value as Identifier and its dictionary text as
            ' Description.
            Select Case tVar
                Case DevExpress.Data.UnboundColumnType.Bound, DevExpress.Data.UnboundColumnType.[Object]
                Case Else
                    lVars.Add(New NumericHelper() With {.Identifier = BUtils.ACInt(tVar), .Description = DictionaryController.Instance.GetDictionaryValue(tVar.ToString)})
            End Select
        Next
        editTipoDado.Initialize(lVars, "Identifier", "Description", Nothing, False, True, 0)

        ' Enter triggers save and Escape triggers cancel.
        Me.AcceptButton = txtOkCancelOperation.ButtonSave
        Me.CancelButton = txtOkCancelOperation.ButtonCancel

    End Sub

    Private Sub txtOkCancelOperation_SaveEvent(sender As Object, e As OkCancelOperation.OperationEventArgs) Handles txtOkCancelOperation.SaveEvent

        ' Both a non-empty name and a selected type are required. Otherwise the save is cancelled
        ' and the dialog stays open.
        If Not String.IsNullOrEmpty(txtNomeColuna.EditValue) AndAlso editTipoDado.EditValue IsNot Nothing Then
            NomeColuna = txtNomeColuna.EditValue

            TipoDados = editTipoDado.EditValue

            ' A mask only affects types other than Integer, Decimal and DateTime. For example,
            ' String with a mask gives 3, and String without one gives 0.
            Select Case TipoDados
                Case DevExpress.Data.UnboundColumnType.Integer, DevExpress.Data.UnboundColumnType.Decimal
                    Formato = 1
                Case DevExpress.Data.UnboundColumnType.DateTime
                    Formato = 2
                Case Else
                    If String.IsNullOrEmpty(txtMascara.EditValue) Then
                        Formato = 0
                    Else
                        Formato = 3
                    End If
            End Select

            ' An empty mask leaves Mascara at its previous value instead of clearing it.
            If Not String.IsNullOrEmpty(txtMascara.EditValue) Then
                Mascara = txtMascara.EditValue
            End If
            AbreEditor = cbAbrirJanelaExpressao.Checked
            Me.DialogResult = DialogResult.OK
        Else
            e.Cancel = True
            MessageController.Instance.ShowMessage("O nome da coluna e o tipo de dados são obrigatórios!", MessageController.enumIcon.Information)
        End If

    End Sub

    Private Sub txtMascara_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles txtMascara.ButtonClick
        Process.Start("https://docs.devexpress.com/WindowsForms/2141/common-features/formatting-values/format-specifiers")
    End Sub
End Class
