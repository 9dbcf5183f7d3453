' DevExpress check box that also implements IAControl, carrying the entity and attribute names it
' maps to, plus search, consult and lock modes. EmPesquisa, EmConsulta, Bloqueado and State all
' write the same Properties.ReadOnly flag, so whichever is set last decides whether the box is
' editable. The Boolean flags these setters store are not read again to recompute that state.
' Value reads and writes EditValue.
Namespace ComponentesVisuais
Public Class MyCheckEdit : Inherits DevExpress.XtraEditors.CheckEdit : Implements IAControl

#Region "PROPs Desempenhadas por este IAControl"

    Const PROP_CATEGORY = "Lanletia"

    Private _Entidade As String = Nothing
    <ComponentModel.Description("O Nome da Entidade da base de dados a que se refere este campo"), _
        ComponentModel.Category(PROP_CATEGORY)> _
     Public Property Entidade() As String
        Get
            Entidade = _Entidade
        End Get
        Set(ByVal Value As String)
            _Entidade = Value
        End Set
    End Property

    Private _Atributo As String = Nothing
    <ComponentModel.Description("O Nome do Atributo da entidade a que se refere este campo"), _
                                ComponentModel.Category(PROP_CATEGORY)> _
    Public Property Atributo() As String
        Get
            Atributo = _Atributo
        End Get
        Set(ByVal Value As String)
            _Atributo = Value
        End Set
    End Property

    Private _EmPesquisa As Boolean = False
    <ComponentModel.Description("Indica se este campo está em pesquisa ou não."), _
      ComponentModel.Category(PROP_CATEGORY)> _
    Public Property EmPesquisa() As Boolean
        Get
            EmPesquisa = _EmPesquisa
        End Get
        Set(ByVal Value As Boolean)
            ' Only entering search mode touches the editor, and it clears ReadOnly. Setting False
            ' just records the flag and leaves ReadOnly as it was.
            If Value Then
                Me.Properties.ReadOnly = Not Value
            End If
            _EmPesquisa = Value
        End Set
    End Property

    Private _Pesquisa As Boolean = False
    <ComponentModel.Description("Indica se este campo é de pesquisa ou não."), _
       ComponentModel.Category(PROP_CATEGORY)> _
    Public Property Pesquisa() As Boolean
        Get
            Pesquisa = _Pesquisa
        End Get
        Set(ByVal Value As Boolean)
            _Pesquisa = Value
        End Set
    End Property

    Private _EmConsulta As Boolean = False
    <ComponentModel.Description("Indica se este campo é apenas de Consulta ou não."), _
      ComponentModel.Category(PROP_CATEGORY)> _
    Public Property EmConsulta() As Boolean
        Get
            EmConsulta = Me._EmConsulta
        End Get
        Set(ByVal Value As Boolean)
            ' True makes the box read-only and False makes it editable, regardless of the other
            ' modes.
            Me.Properties.ReadOnly = Value
            Me._EmConsulta = Value
        End Set
    End Property

    <ComponentModel.Description("Bloqueia Campo"), _
      ComponentModel.Category(PROP_CATEGORY)> _
    Public WriteOnly Property Bloqueado As Boolean
        Set(value As Boolean)
            Me.Properties.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The type is stored only, with Texto as the default; nothing in this class reads it.
    ''' </summary>
    Private _TpCampo As TpCampos = TpCampos.Texto
    <ComponentModel.Description("Indica qual é o tipo do campo."), _
      ComponentModel.Category(PROP_CATEGORY)> _
    Public Property TipoCampo() As TpCampos
        Get
            Return Me._TpCampo
        End Get
        Set(ByVal value As TpCampos)
            Me._TpCampo = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Shadows hides the base member, so this inverted view of ReadOnly is reached through
    ''' IAControl or a MyCheckEdit reference, not through a CheckEdit-typed one. For example, State
    ''' = False sets ReadOnly = True.
    ''' </summary>
    Public Shadows Property State() As Boolean Implements IAControl.State
        Get
            State = Not Me.Properties.ReadOnly ' Properties é captada pelo tempo de execução
        End Get
        Set(ByVal value As Boolean)
            Me.Properties.ReadOnly = Not value ' Properties é captada pelo tempo de execução
        End Set
    End Property

    ''' <summary>
    ''' The value passes straight through to EditValue with no conversion.
    ''' </summary>
    Public Shadows Property Value() As Object Implements IAControl.Value
        Get
            Return Me.EditValue
        End Get
        Set(ByVal value As Object)
            Me.EditValue = value
        End Set
    End Property
End Class
End Namespace
