' Extends the Infragistics text editor with the same entity, attribute and mode settings as the
' combo. It recolors itself through Me.BackColor using the shared colors in AMS_MyBaseControls.
' Search mode also removes the length limit and puts it back afterwards, with maxLenOriginal
' holding the saved value between the two setter calls.
Imports System.ComponentModel

Public Class myIGTextbox
    Inherits Infragistics.Win.UltraWinEditors.UltraTextEditor

    Public Appearance0 As Infragistics.Win.Appearance
    Private m_entidade As String
    Private m_atributo As String
    Private m_pesquisa As Boolean
    ''' <summary>
    ''' Starts at Integer.MaxValue. A restore runs only after search mode has been entered through
    ''' the setter, which always captures the real value first.
    ''' </summary>
    Private maxLenOriginal As Integer = Integer.MaxValue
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

    <Description("Indica se este campo é esta em pesquisa ou não."), _
Category("Lanletia"), _
DefaultValue("False")> _
    Public Property EmPesquisa() As Boolean
        Get
            Return m_pesquisa
        End Get
        Set(ByVal value As Boolean)

            ' The original MaxLength is captured on entering search mode, so leaving search
            ' mode restores it.
            If value AndAlso Not m_pesquisa Then
                ' The capture happens only when the value changes from False to True. With
                ' MaxLength 10, setting EmPesquisa True twice still saves 10, not the
                ' Integer.MaxValue set by the first call, and turning it off restores 10.
                maxLenOriginal = MaxLength
            End If

            If value = True Then
                Me.ReadOnly = False
                Me.BackColor = AMS_MyBaseControls.CorPesquisa
                ' Removes the limit so that search text of any length fits.
                Me.MaxLength = Integer.MaxValue
            Else
                Me.BackColor = AMS_MyBaseControls.CorNormal
                If m_pesquisa Then Me.MaxLength = maxLenOriginal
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
            ' Consulta mode locks the control and sets the view-only color; turning it off unlocks
            ' it unconditionally. Whichever of EmPesquisa or EmConsulta is set last decides the
            ' color.
            If value = True Then
                Me.ReadOnly = True
                Me.BackColor = AMS_MyBaseControls.CorConsulta
            Else
                Me.ReadOnly = False
                Me.BackColor = AMS_MyBaseControls.CorNormal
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
    ''' CorNormal is copied into the appearance when each control is constructed, so the shared
    ''' color must be assigned before controls are created. Changing it later does not recolor
    ''' existing text boxes until EmPesquisa or EmConsulta is set.
    ''' </summary>
    Public Sub New()
        Appearance0 = New Infragistics.Win.Appearance
        Appearance0.BackColor = AMS_MyBaseControls.CorNormal
        Appearance0.FontData.BoldAsString = "False"
        Appearance0.FontData.Name = "Arial"
        Appearance0.FontData.SizeInPoints = 10
        Appearance0.FontData.ItalicAsString = "False"
        Me.Appearance = Appearance0
    End Sub

End Class
