' Extends the Infragistics drop-down grid combo with settings that tie it to a database entity and
' attribute, and with mode flags that lock and recolor it. The constructor sets the dropdown's
' grid look once. After that, only the EmPesquisa and EmConsulta setters change the control: each
' rewrites Appearance.BackColor from the shared colors in AMS_MyBaseControls, and each can change
' ReadOnly. Both setters write the same background and ReadOnly while keeping separate Booleans,
' so whichever is set last decides what the user sees. Entidade, Atributo, Pesquisa and TipoCampo
' are only stored for callers to read.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid

Public Class myIGCombobox
    Inherits UltraCombo

    Public Appearance0 As Infragistics.Win.Appearance
    Private m_entidade As String
    Private m_atributo As String
    Private m_pesquisa As Boolean
    ''' <summary>
    ''' Backs Pesquisa, a plain flag kept separate from m_pesquisa, which drives EmPesquisa's
    ''' colors; nothing here keeps the two in step.
    ''' </summary>
    Private m_Pesq As Boolean
    Private m_consulta As Boolean
    Private m_tpCampo As TpCampos

    <Description("O Nome da Entidade da base de dados a que se refere este campo"), _
    Category("Lanletia")> _
    Public Property Entidade() As String
        Get
            Return m_entidade
        End Get
        Set(ByVal value As String)
            m_entidade = value
        End Set
    End Property

    <Description("O Nome do Atributo da entidade a que se refere este campo"), _
    Category("Lanletia")> _
    Public Property Atributo() As String
        Get
            Return m_atributo
        End Get
        Set(ByVal value As String)
            m_atributo = value
        End Set
    End Property

    <Description("Indica se este campo é está em pesquisa ou não."), _
Category("Lanletia"), _
DefaultValue("False")> _
    Public Property EmPesquisa() As Boolean
        Get
            Return m_pesquisa
        End Get
        Set(ByVal value As Boolean)
            ' Entering search mode unlocks the field and paints it in the search color. Leaving
            ' search mode only restores the normal color and leaves ReadOnly alone, so a field
            ' locked by EmConsulta before a search stays editable afterwards while m_consulta is
            ' still True.
            If value = True Then
                Me.ReadOnly = False
                Appearance.BackColor = AMS_MyBaseControls.CorPesquisa
            Else
                Appearance.BackColor = AMS_MyBaseControls.CorNormal
            End If

            m_pesquisa = value
        End Set
    End Property


    <Description("Indica se este campo é de Pesquisa ou não."), _
Category("Lanletia"), _
DefaultValue("False")> _
    Public Property Pesquisa() As Boolean
        Get
            Return m_Pesq
        End Get
        Set(ByVal value As Boolean)
            m_Pesq = value
        End Set
    End Property

    <Description("Indica se este campo é apenas de Consulta ou não."), _
Category("Lanletia"), _
DefaultValue("False")> _
    Public Property EmConsulta() As Boolean
        Get
            Return m_consulta
        End Get
        Set(ByVal value As Boolean)
            ' Consulta mode locks the control and uses the view-only color. Turning it off unlocks
            ' the control unconditionally, even if ReadOnly had been set by something else.
            If value = True Then
                Me.ReadOnly = True
                Appearance.BackColor = AMS_MyBaseControls.CorConsulta
            Else
                Me.ReadOnly = False
                Appearance.BackColor = AMS_MyBaseControls.CorNormal
            End If
            m_consulta = value
        End Set
    End Property

    <Description("Indica qual é o tipo do campo."), _
Category("Lanletia"), _
DefaultValue("Texto")> _
    Public Property TipoCampo() As TpCampos
        Get
            Return m_tpCampo
        End Get
        Set(ByVal value As TpCampos)
            m_tpCampo = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a separate Appearance object for each layout area. If one instance were shared, a
    ''' later color change on one area would also show up in the others.
    ''' </summary>
    Public Sub New()

        Dim Appearance0 As Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance

        Dim Appearance6 As Infragistics.Win.Appearance

        Appearance0 = New Infragistics.Win.Appearance
        Appearance1 = New Infragistics.Win.Appearance
        Appearance2 = New Infragistics.Win.Appearance
        Appearance3 = New Infragistics.Win.Appearance
        Appearance4 = New Infragistics.Win.Appearance
        Appearance5 = New Infragistics.Win.Appearance

        Appearance6 = New Infragistics.Win.Appearance

        ' BeginInit and SuspendLayout make the control hold back processing of the settings below
        ' until EndInit and ResumeLayout run at the end, so the layout is applied once rather than
        ' after every property.
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        '
        'UltraGrid1
        '
        Appearance0.BackColor = System.Drawing.Color.White
        Appearance0.BackColor2 = System.Drawing.Color.LightGray
        Appearance0.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Me.DisplayLayout.Appearance = Appearance0
        Appearance1.BackColor = System.Drawing.Color.White
        Appearance1.BackColor2 = System.Drawing.Color.LightGray
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Me.DisplayLayout.GroupByBox.Appearance = Appearance1
        Me.DisplayLayout.GroupByBox.Prompt = "Arraste para esta zona a coluna que deseja agrupar"
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.BackColor2 = System.Drawing.Color.Transparent
        Appearance2.ForeColor = System.Drawing.Color.Black
        Me.DisplayLayout.GroupByBox.PromptAppearance = Appearance2
        Me.DisplayLayout.InterBandSpacing = 10
        Me.DisplayLayout.MaxColScrollRegions = 1
        Me.DisplayLayout.MaxRowScrollRegions = 1
        ' Clicking a cell in the dropdown puts it into edit mode with its text selected.
        Me.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Appearance3.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Appearance3.BackColor2 = System.Drawing.Color.FromArgb(61, 149, 208)
        Appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance3.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.DisplayLayout.Override.HeaderAppearance = Appearance3
        ' Clicking a header sorts by that column, and SortMulti lets several columns be combined
        ' in one sort.
        Me.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance4.BorderColor = System.Drawing.Color.FromArgb(1, 68, 208)
        Me.DisplayLayout.Override.RowAppearance = Appearance4
        Appearance5.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Appearance5.BackColor2 = System.Drawing.Color.FromArgb(61, 149, 255)
        Appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.DisplayLayout.Override.RowSelectorAppearance = Appearance5
        Me.DisplayLayout.Override.RowSpacingAfter = 1
        Appearance6.BackColor = System.Drawing.Color.FromArgb(129, 169, 226)
        Appearance6.BackColor2 = System.Drawing.Color.FromArgb(221, 235, 254)
        Appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance6.ForeColor = System.Drawing.Color.Black
        Me.DisplayLayout.Override.SelectedRowAppearance = Appearance6
        Me.DisplayLayout.RowConnectorColor = System.Drawing.Color.LightGray
        Me.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Solid
        Me.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        ' OutlookGroupBy is the view style that shows the group-by box configured above, with its
        ' prompt text.
        Me.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.Location = New System.Drawing.Point(12, 12)
        Me.Name = "UltraGrid1"
        Me.Size = New System.Drawing.Size(260, 240)
        Me.TabIndex = 0
        ' SuggestAppend lists the matching items and also completes the typed text inline.
        Me.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        ' ResumeLayout(False) resumes layout without forcing an immediate layout pass.
        Me.ResumeLayout(False)

    End Sub

End Class
