' Extends the Infragistics grid with designer-visible switches. Each switch turns a plain Boolean
' into DisplayLayout.Override settings for adding, editing, deleting, filtering, grouping or
' summaries. The file also adds helpers for a standard look, per-user saved layouts and a
' rich-text column editor. Every switch keeps its own Boolean and writes the matching grid setting
' in its setter, so the flag and the setting agree only while nothing else changes the layout.
' AbreConfiguracao can overwrite those settings from a per-user XML file, and it reads
' AllowRowFiltering after that load to decide on the advanced filter UI. With ControlTeclas on,
' the key handlers make typing replace a cell's value and make arrow or Enter keys move between
' cells.
Imports System.ComponentModel
Imports RalraVan.CommonComponents.Importar.ImportadorXls.Codigo
Imports Infragistics.Win.SupportDialogs.FilterUIProvider
Imports Infragistics.Win.UltraWinGrid
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinExplorerBar
Imports Lanletia.QuavaTia.Controls.RichTextEditorCommon.EmbeddableEditors

Public Class myIGGrid
    Inherits UltraGrid


    Private m_Inserir As Boolean
    Private m_Alterar As Boolean
    Private m_Remover As Boolean
    Private m_Filtro As Boolean
    Private m_Agrupar As Boolean
    Private m_ContextMenu As Boolean
    Private m_Somatorios As Boolean
    Private m_ControloTeclas As Boolean
    ''' <summary>
    ''' Stores the table name for callers through Tabela; nothing in this class reads it.
    ''' </summary>
    Private m_Tabela As String

    Const PROP_CATEGORY As String = "QualityFramework"
    Dim AreaFuncional As String = ""

    ''' <summary>
    ''' Backs DragDrop_Ordenacao, whose setter also copies the value into AllowDrop.
    ''' </summary>
    Private m_DragDrop_Ordenacao As Boolean
    Private m_DragDrop_Band As String
    Private m_DragDrop_SequenciaCell As String

    <Description("Indica se é possivel inserir na grelha ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Inserir() As Boolean
        Get
            Return m_Inserir
        End Get
        Set(ByVal value As Boolean)
            ' FixedAddRowOnTop shows the template row for new records pinned at the top, instead
            ' of scrolling with the data.
            If value = True Then
                Me.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
            Else
                Me.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            End If

            m_Inserir = value
        End Set
    End Property

    <Description("Indica se é possivel alterar a grelha ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
Public Property Alterar() As Boolean
        Get
            Return m_Alterar
        End Get
        Set(ByVal value As Boolean)
            ' Alterar also gates the replace-on-type logic in myIGGrid_KeyPress, so setting it
            ' False turns off both cell updates and that handling.
            If value = True Then
                Me.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
            Else
                Me.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            End If
            m_Alterar = value
        End Set
    End Property

    <Description("Indica se é possivel Remover da grelha ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
Public Property Remover() As Boolean
        Get
            Return m_Remover
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Me.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
            Else
                Me.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            End If
            m_Remover = value
        End Set
    End Property

    <Description("Indica se a grelha tem filtros ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Filtro() As Boolean
        Get
            Return m_Filtro
        End Get
        Set(ByVal value As Boolean)
            ' Filtro only toggles the filter row. AbreConfiguracao reads this setting later to
            ' decide whether to attach the advanced filter provider.
            If value = True Then
                Me.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
            Else
                Me.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
            End If
            m_Filtro = value
        End Set
    End Property

    <Description("Indica se a grelha é agrupada ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Agrupar() As Boolean
        Get
            Return m_Agrupar
        End Get
        Set(ByVal value As Boolean)
            Dim Appearance0 As Infragistics.Win.Appearance
            ' Each True assignment builds a new Appearance and unhides the group-by box. False
            ' hides the box and also disallows grouping, so through this property the box and the
            ' permission always match.
            If value = True Then
                Appearance0 = New Infragistics.Win.Appearance
                Appearance0.BackColor = System.Drawing.Color.White
                Appearance0.BackColor2 = System.Drawing.Color.LightGray
                Appearance0.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                Me.DisplayLayout.GroupByBox.Hidden = False
                Me.DisplayLayout.GroupByBox.Appearance = Appearance0
                Me.DisplayLayout.GroupByBox.Prompt = "Arraste para esta zona a coluna que deseja agrupar"
                Me.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.True
            Else
                Me.DisplayLayout.Override.AllowGroupBy = Infragistics.Win.DefaultableBoolean.False
                Me.DisplayLayout.GroupByBox.Hidden = True
            End If
            m_Agrupar = value
        End Set
    End Property

    <Description("Indica se a grelha tem context menu associado."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Context_Menu() As Boolean
        Get
            Return m_ContextMenu
        End Get
        Set(ByVal value As Boolean)
            ' The flag only selects the Help or Arrow cursor; no menu is attached in this class.
            ' AbreConfiguracao applies the same choice again from this flag.
            If value = True Then
                Me.Cursor = System.Windows.Forms.Cursors.Help
            Else
                Me.Cursor = System.Windows.Forms.Cursors.Arrow
            End If
            m_ContextMenu = value
        End Set
    End Property

    <Description("Indica se mostra os somatórios na grelha ou não."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Somatorios() As Boolean
        Get
            Return m_Somatorios
        End Get
        Set(ByVal value As Boolean)
            ' Controls whether users can add summaries such as totals to columns.
            If value = True Then
                Me.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
            Else
                Me.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
            End If
            m_Somatorios = value
        End Set
    End Property

    <Description("Indica se usa o controlo automático das teclas."), _
    Category("Lanletia"), _
DefaultValue("False")> _
    Public Property ControlTeclas() As Boolean
        Get
            Return m_ControloTeclas
        End Get
        Set(ByVal value As Boolean)
            ' Only stored here. myIGGrid_KeyPress and myIGGrid_KeyUp check m_ControloTeclas on
            ' every key and return at once when it is False.
            m_ControloTeclas = value
        End Set
    End Property

    <Description("Tabela associada"), _
       Category("Lanletia"), _
       DefaultValue("")> _
       Public Property Tabela() As String
        Get
            Return m_Tabela
        End Get
        Set(ByVal value As String)
            m_Tabela = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the standard colors, font and copy behavior. No method here calls it. It replaces
    ''' layout and override appearances, so calling it after AbreConfiguracao overwrites the
    ''' appearances loaded from the user's file.
    ''' </summary>
    Public Sub SetGridDefaultAppearance()

        Dim Appearance0 As Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance

        Appearance0 = New Infragistics.Win.Appearance
        Appearance1 = New Infragistics.Win.Appearance
        Appearance2 = New Infragistics.Win.Appearance
        Appearance3 = New Infragistics.Win.Appearance
        Appearance4 = New Infragistics.Win.Appearance
        Appearance5 = New Infragistics.Win.Appearance

        '
        'Ultragrid1
        '

        Me.SuspendLayout()
        Appearance0.BackColor = System.Drawing.Color.White
        Appearance0.BackColor2 = System.Drawing.Color.LightGray
        Appearance0.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Me.DisplayLayout.Appearance = Appearance0
        Appearance1.BackColor = System.Drawing.Color.Transparent
        Appearance1.BackColor2 = System.Drawing.Color.Transparent
        Appearance1.ForeColor = System.Drawing.Color.Black
        Me.DisplayLayout.GroupByBox.PromptAppearance = Appearance1
        Me.DisplayLayout.InterBandSpacing = 10
        ' Lets users drag columns to reorder them, but only within their own band.
        Me.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
        ' Keeps grouped columns visible in the rows instead of hiding them.
        Me.DisplayLayout.Override.GroupByColumnsHidden = Infragistics.Win.DefaultableBoolean.False
        Appearance2.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Appearance2.BackColor2 = System.Drawing.Color.FromArgb(61, 149, 208)
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance2.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.DisplayLayout.Override.HeaderAppearance = Appearance2
        Me.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Appearance3.BackColor2 = System.Drawing.Color.White
        Appearance3.BorderColor = System.Drawing.Color.FromArgb(1, 68, 208)
        Me.DisplayLayout.Override.RowAppearance = Appearance3
        Appearance4.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Appearance4.BackColor2 = System.Drawing.Color.FromArgb(61, 149, 255)
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.DisplayLayout.Override.RowSelectorAppearance = Appearance4
        Me.DisplayLayout.Override.RowSpacingAfter = 1
        Appearance5.BackColor = System.Drawing.Color.FromArgb(129, 169, 226)
        Appearance5.BackColor2 = System.Drawing.Color.FromArgb(221, 235, 254)
        Appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance5.ForeColor = System.Drawing.Color.Black
        Me.DisplayLayout.Override.SelectedRowAppearance = Appearance5
        Me.DisplayLayout.RowConnectorColor = System.Drawing.Color.FromArgb(168, 167, 191)
        Me.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Solid
        Me.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        ' Sets the font on the control itself, so cells and headers that don't set their own font
        ' inherit Arial 9 pt.
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text = ""
        ' Lets users copy selected cells to the clipboard together with their column headers.
        Me.DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.CopyWithHeaders
        ' ResumeLayout(False) lifts the suspension without forcing an immediate layout pass.
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Restores this grid's layout for one user and form, then adjusts filtering and the cursor. It
    ''' returns True when no exception occurs, including when no saved file exists and nothing is
    ''' loaded. Any exception, such as one from a malformed XML file, makes it return False.
    ''' </summary>
    Public Function AbreConfiguracao(pPastaServidor As String, pLoginUser As String, pNomeForm As String, FiltrosAvancados As Boolean) As Boolean

        Dim pasta As String

        Try
            ' The path is built by plain concatenation, so pPastaServidor must already end in a
            ' backslash. For form frmClientes and grid grdLista, the file is
            ' frmClientes_grdLista.xml inside the user's folder under Utilizadores.
            pasta = pPastaServidor & "Utilizadores\" & pLoginUser & "\"

            If System.IO.File.Exists(pasta & pNomeForm & "_" & Me.Name & ".xml") Then
                Me.DisplayLayout.LoadFromXml(pasta & pNomeForm & "_" & Me.Name & ".xml")
            End If


            ' AllowRowFiltering is read after the load, so a saved layout that enabled filtering
            ' also gets the advanced provider. A grid without filtering never gets the provider,
            ' whatever FiltrosAvancados says.
            If Me.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True Then
                If FiltrosAvancados Then
                    ' Now, set the UltraGrid to use this provider:
                    Me.DisplayLayout.Override.FilterUIProvider = New UltraGridFilterUIProvider()
                    ' and show the row filters:
                    Me.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                End If
            End If

            ' Sets the cursor again from the Context_Menu flag once the layout has been loaded.
            If Context_Menu = True Then
                Me.Cursor = System.Windows.Forms.Cursors.Help
            Else
                Me.Cursor = System.Windows.Forms.Cursors.Arrow
            End If


            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Typing a printable character on a cell that is not being edited starts editing and replaces
    ''' the whole value with that character. For example, if the cell shows 123 and the user types
    ''' 7, the handler enters edit mode, selects all three characters and replaces them with 7. It
    ''' then sets Handled so the grid does not insert the 7 a second time.
    ''' </summary>
    Private Sub myIGGrid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        If Not Me.m_ControloTeclas Then
            Exit Sub
        End If

        ' The handler is wired to Me.KeyPress, so sender is this grid. The type test leaves grid
        ' as Nothing for any other sender, and then nothing happens.
        Dim grid As UltraGrid
        grid = Nothing
        Dim cell As UltraGridCell
        cell = Nothing
        If TypeOf sender Is UltraGrid Then
            grid = TryCast(sender, UltraGrid)
        End If
        If grid IsNot Nothing Then
            cell = grid.ActiveCell
        End If
        ' If the cell is already in EditMode, assume the keys are going to the editor. 
        If cell IsNot Nothing AndAlso Not cell.IsInEditMode AndAlso cell.CanEnterEditMode AndAlso Me.Alterar AndAlso Not Char.IsControl(e.KeyChar) Then
            ' Clear the previous value when entering edit mode vs appending to it. 
            grid.PerformAction(UltraGridAction.EnterEditMode)
            ' If the grid entered EditMode and the cell and editor 
            ' match what it was before entering EditMode, 
            ' set the text within the editor. 
            If grid.ActiveCell Is cell AndAlso cell.IsInEditMode Then
                ' ActiveCell here is the same cell checked just above, so its resolved editor is
                ' the one that was just put into edit mode.
                Dim editor As EmbeddableEditorBase
                editor = Me.ActiveCell.EditorResolved
                ' Editors without selectable text get no replacement, and the keystroke is left
                ' unhandled.
                If editor.SupportsSelectableText Then
                    editor.SelectionStart = 0
                    editor.SelectionLength = editor.TextLength
                    ' For masked editors, the selected text is cleared and e.Handled stays False,
                    ' unlike the other branch.
                    If TypeOf editor Is Infragistics.Win.EditorWithMask Then
                        ' if the cell already contained a date and we are entering a date from the calendar don't try to append anyhing. 
                        editor.SelectedText = String.Empty
                    Else
                        editor.SelectedText = New [String](e.KeyChar, 1)
                        e.Handled = True
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' When a key is released, Up sends Shift+Tab and Down or Enter send Tab, so the grid treats
    ''' them as Tab navigation between cells. This happens only when the active cell is not
    ''' selected. With no active cell, reading Selected throws, and the empty Catch means the key
    ''' does nothing extra.
    ''' </summary>
    Private Sub myIGGrid_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        If Not Me.m_ControloTeclas Then
            Exit Sub
        End If

        Select Case e.KeyCode
            Case Keys.Up

                Try
                    If Not Me.ActiveCell.Selected Then

                        ' SendKeys.Send queues the keystroke to the active application, so it is
                        ' processed after this handler returns.
                        System.Windows.Forms.SendKeys.Send("+{Tab}")
                    End If
                Catch ex As Exception

                End Try

            Case Keys.Down, Keys.Return

                Try
                    If Not Me.ActiveCell.Selected Then

                        System.Windows.Forms.SendKeys.Send("{Tab}")
                    End If
                Catch ex As Exception
                End Try

        End Select

    End Sub


    ''' <summary>
    ''' Setting this also sets AllowDrop, so the grid accepts drops exactly when the flag is True.
    ''' </summary>
    <Description("Indica se usa o controlo permite Drag Drop."), _
  Category("Lanletia"), _
DefaultValue("False")> _
    Public Property DragDrop_Ordenacao() As Boolean
        Get
            Return m_DragDrop_Ordenacao
        End Get
        Set(ByVal value As Boolean)

            m_DragDrop_Ordenacao = value
            Me.AllowDrop = value

        End Set
    End Property

    ''' <summary>
    ''' Only stored; this class reads neither DragDrop_Band nor DragDrop_SequenciaCell.
    ''' </summary>
    <Description("Indica a Banda onde o DragDrop é permitido."), _
   Category("Lanletia"), _
DefaultValue("")> _
    Public Property DragDrop_Band() As String
        Get
            Return m_DragDrop_Band
        End Get
        Set(ByVal value As String)
            m_DragDrop_Band = value
        End Set
    End Property

    <Description("Indica a célula a ser ordenada sequêncialmente."), _
  Category("Lanletia"), _
DefaultValue("")> _
    Public Property DragDrop_SequenciaCell() As String
        Get
            Return m_DragDrop_SequenciaCell
        End Get
        Set(ByVal value As String)
            m_DragDrop_SequenciaCell = value
        End Set
    End Property

    ''' <summary>
    ''' Define o Tipo de Editor para o RTFEditor para as Grelhas
    ''' </summary>
    ''' <param name="richTextColumn"></param>
    ''' <param name="Activa"></param>
    Public Sub MyAtivaRTFColuna(ByVal richTextColumn As UltraGridColumn, Optional ByVal Activa As Boolean = True)

        ' Each True call installs a new RichTextEditor instance on the column. False clears
        ' Editor, so the column goes back to the editor the grid resolves for it.
        If Activa = True Then
            ' Set the EmbeddableEditor property for the column to our custom editor. 
            richTextColumn.Editor = New RichTextEditor()
        Else
            richTextColumn.Editor = Nothing
        End If

    End Sub

End Class
