' Extends the DevExpress checked combo box so checked values can be bound from an ID/description
' source and read back in two forms: a quoted, separator-joined string for text filters, or a
' trimmed list. Inicia must run before GetFilteredItems or SetSelectedValues, because it is the
' only place that fills SepChar and copies it into Properties.SeparatorChar, so reading and
' writing use the same separator. EmConsulta is checked only when the popup opens.
Imports DevExpress.XtraEditors
Imports System.ComponentModel

Namespace ComponentesVisuais
Public Class MyCheckedComboBoxEdit
    Inherits CheckedComboBoxEdit


    Const PROP_CATEGORY = "Lanletia"

    ''' <summary>
    ''' Copy of the separator set by Inicia and used to build and join text values.
    ''' </summary>
    Private SepChar As String

    Public Sub New()

        MyBase.New()

    End Sub

    <Description("Indica se este campo é apenas de Consulta ou não."), Category(PROP_CATEGORY)> _
     Public Property EmConsulta() As Boolean = False

    <Description("Inicia o componente com tabela simples Código-Descrição. Por defeito com colunas ID e Descr")> _
    <Category(PROP_CATEGORY)> Public Sub Inicia(ByVal datasource As Object, Optional ByVal SeparatorChar As String = ",", Optional ColID As String = "ID", Optional ColDescr As String = "Descr", Optional ByVal ColIDCaption As String = "ID", Optional ByVal ColDescrCaption As String = "Descr.")
        Me.Properties.DataSource = datasource
        Me.Properties.ValueMember = ColID
        Me.Properties.DisplayMember = ColDescr
        SepChar = SeparatorChar
        Me.Properties.SeparatorChar = SepChar
        Me.Properties.NullText = String.Empty
        Me.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
    End Sub

    <Description("Devolve os items atuais separados para filtros de texto"), Category(PROP_CATEGORY)> _
    Public Function GetFilteredItems() As String
        ' Wraps each checked value in single quotes by replacing every separator with
        ' quote-separator-quote and adding the outer quotes. With separator "," and checked text
        ' A,B the result is 'A','B'.
        Return "'" + CStr(Me.Properties.GetCheckedItems).Replace(SepChar, "'" + SepChar + "'") + "'"
    End Function

    <Description("Devolve os items atuais separados para filtros de texto"), Category(PROP_CATEGORY)> _
    Public Function GetFilteredItemsList() As List(Of String)
        Dim res As List(Of String)
        Dim tmp() As String
        ' When nothing is checked, the result is an empty list rather than a list holding one
        ' empty string.
        If String.IsNullOrEmpty(Me.Properties.GetCheckedItems.ToString) Then
            res = New List(Of String)
        Else
            ' Splits on the first character of the separator only, drops empty pieces and trims
            ' each one, so "A, B" gives A and B.
            tmp = Me.Properties.GetCheckedItems.ToString.Split(New Char() {Me.Properties.SeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            res = tmp.Select(Function(i) Trim(i)).ToList
        End If
        Return res
    End Function

    Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim editor As CheckedComboBoxEdit = TryCast(sender, CheckedComboBoxEdit)
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            ' Delete clears every checked value at once.
            editor.EditValue = Nothing
        End If
    End Sub
    Public Sub MyClearCheckedItems()
        Me.SetEditValue(String.Empty)
    End Sub
    Public Overrides Sub ShowPopup()
        If (Me.EmConsulta) Then
            ' Items are disabled before the base popup opens, so a consult-only field shows its
            ' checks but they cannot be toggled.
            For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In Me.Properties.Items
                item.Enabled = False
            Next
        End If
        MyBase.ShowPopup()
    End Sub
    <Description("Define os items selecionados através de uma lista de valores"), Category(PROP_CATEGORY)> _
    Public Sub SetSelectedValues(ByVal values As List(Of String))
        If (values.Count > 0) Then
            ' Joins the values with SepChar, so 1 and 2 with "," give "1,2". An empty list leaves
            ' the current value unchanged.
            Me.SetEditValue(values.Aggregate(Function(i, j) i + SepChar + j))
        End If
    End Sub
End Class
End Namespace
