' Opens and edits extensibility attributes shown in a grid on a user control. Double-clicking a
' row opens that attribute's content according to its type: a document through the document helper
' or storage service, a survey through the survey helper, or an image gallery through the
' multimedia controller. The ShowingEditor handler uses the control's ReadOnly flag and each
' attribute's own IsReadOnly to decide whether a cell editor may open. The ReadOnly property
' stores the flag that both handlers read and sets the grid's indicator and cursor. Nested classes
' carry per-column info and pair an attribute with a menu operation.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraLayout
Imports DevExpress.XtraRichEdit
Imports Lanletia.Shared.Libraries
Imports DevExpress.XtraEditors
Imports Lanletia.GalveTor.Shared.Libraries
Imports RalraVan.CommonComponents.Extensibility.Extensibility
Imports RalraVan.CommonComponents.Interfaces
Imports Lanletia.Shared.Libraries.Interfaces
Imports System.ComponentModel
Imports Lanletia.Shared.Libraries.PropertiesVault
Imports RalraVan.CommonComponents.Extensions

Namespace Extensibility
Partial Public Class Extensibility
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Plain data holder for a column's error message, icon name and attribute id.
    ''' </summary>
    Public Class InformacaoColuna
        Public Property MensagemErro As String
        Public Property NomeIcon As String
        Public Property IDAtributo As Integer
        Public Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' Pairs an attribute with the menu operation to run on it.
    ''' </summary>
    Public Class ExtensibilityMenuColumnInfo

        ''' <summary>
        ''' Values are fixed explicitly from 1 to 8, so stored or compared numbers stay stable if
        ''' members are reordered.
        ''' </summary>
        Public Enum enumOperation
            AddAttribute = 1
            AddGroup = 2
            History = 3
            ViewRtf = 4
            LoadFixed = 5
            Reload = 6
            RecalcularFormulas = 7
            AnalisarFormula = 8
        End Enum

        Public Attribute As Lanletia.Shared.Libraries.Extensibility.Attribute
        Public Operation As enumOperation

        Public Sub New(ByRef Attribute As Lanletia.Shared.Libraries.Extensibility.Attribute, Operation As enumOperation)
            Me.Attribute = Attribute
            Me.Operation = Operation
        End Sub

    End Class

    Private WithEvents Controller As ExtensibilityController

    Private Sub grdViewExtensibility_DoubleClick(sender As Object, e As EventArgs) Handles grdViewExtensibility.DoubleClick

        Dim mea As DevExpress.Utils.DXMouseEventArgs = e
        Dim view As GridView = sender

        Dim hi As GridHitInfo = view.CalcHitInfo(mea.Location)
        ' Clicks on headers, empty space or other non-row areas are ignored.
        If hi.InRow = False AndAlso hi.InRowCell = False Then Exit Sub

        ' The focused row is used rather than the hit row; the double-click has already focused
        ' the clicked row.
        Dim Attribute As Lanletia.Shared.Libraries.Extensibility.AttributeValue = view.GetRow(view.FocusedRowHandle)

        If Not Attribute Is Nothing Then
            If Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.GDoc OrElse Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.GDoc Then
                If Not String.IsNullOrEmpty(Attribute.Valor) Then
                    ' A numeric value goes to DocumentHelper when it exists; any other value, or a
                    ' missing helper, falls back to the storage service.
                    If IsNumeric(Attribute.Valor) AndAlso Not DocumentHelper Is Nothing Then
                        DocumentHelper.OpenDocument(Attribute.Valor)
                    Else
                        AbreDocumentoStorageService(sender, Attribute.Valor)
                    End If
                End If
            ElseIf Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Survey Then
                If Not InqueritoHelper Is Nothing AndAlso Not String.IsNullOrEmpty(Attribute.Valor) Then
                    InqueritoHelper.AbrirInquerito(Attribute.Valor, view.GridControl.FindForm)
                End If
            ElseIf Attribute.Type = Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.ImageGallery Then
                Dim galeria As IEnumerable(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia) = Attribute.ValorObj
                ' A null gallery becomes an empty list, so the next check treats missing and empty
                ' alike and opens nothing.
                If galeria Is Nothing Then galeria = New List(Of Lanletia.Shared.Libraries.Interfaces.Multimedia.IMultimedia)
                If Not galeria Is Nothing AndAlso galeria.Count > 0 Then
                    ' The gallery key joins code, module and key, e.g. "COR-Vendas-12", and
                    ' Me.ReadOnly makes the gallery follow the control's mode.
                    Lanletia.Shared.Libraries.Controladores.ControladorMultimedia.AbreGaleria(Controller.ConnectionString, Controller.UserId, ContextosMultimedia.Attributes, Me.ReadOnly,
                                            $"{Attribute.CodAtributo}-{Controller.ModuleName}-{Attribute.Key}", galeria, True, Attribute.GrupoAtributosId)
                End If
            End If
        End If
    End Sub
    Private Sub grdViewExtensibility_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles grdViewExtensibility.ShowingEditor
        Dim dxGrid As DevExpress.XtraGrid.Views.Grid.GridView = sender
        Dim attr As Lanletia.Shared.Libraries.Extensibility.AttributeValue = dxGrid.GetRow(dxGrid.FocusedRowHandle)

        ' In read-only mode every type except Multimedia, Inquerito and UserMultiDocument is
        ' cancelled here, and so is a row with no attribute. Those three fall through, so their
        ' own IsReadOnly flag still decides.
        If Me._ReadOnly Then
            If attr Is Nothing OrElse (attr.Type <> Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.ImageGallery AndAlso
                attr.Type <> Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.Survey AndAlso
                attr.Type <> Lanletia.Shared.Libraries.Extensibility.Attribute.enumType.GDoc) Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        ' Rows that pass the read-only gate reach this point, and the attribute's own flag is
        ' applied to them.
        If Not attr Is Nothing Then
            e.Cancel = attr.IsReadOnly
        End If
    End Sub

    Public Shadows Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' The row indicator is hidden in read-only mode, and the Help cursor appears only
            ' while the grid is editable.
            Me.grdExtensibility.ShowIndicator = Not value
            _ReadOnly = value
            If value = True Then
                Me.grdExtensibility.Cursor = Cursors.Default
            Else
                Me.grdExtensibility.Cursor = Cursors.Help
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner grid so callers can work with it directly.
    ''' </summary>
    Public ReadOnly Property Grelha As MyDXGrid
        Get
            Return Me.grdExtensibility
        End Get
    End Property

End Class
End Namespace
