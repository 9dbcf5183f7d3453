' DevExpress single-line text editor implementing IAControl, carrying database entity and
' attribute names plus search, consult and lock modes. It also surfaces MaxLength and
' CharacterCasing from its Properties. The constructor registers the class with the spell checker
' managers using the text edit finder. The mode properties and State share one Properties.ReadOnly
' flag, so the field is editable or not according to whichever of them was set last. The stored
' Boolean fields are not consulted again.
Namespace ComponentesVisuais
Public Class MyTextEdit : Inherits DevExpress.XtraEditors.TextEdit : Implements IAControl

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
            ' Entering search mode forces the field to be editable (ReadOnly = Not True). Leaving
            ' search mode does not restore read-only.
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
            ' Sets read-only to match consult mode exactly, overriding any earlier EmPesquisa or
            ' State call.
            Me.Properties.ReadOnly = Value
            Me._EmConsulta = Value
        End Set
    End Property

    <ComponentModel.Description("Bloqueia Campo"), _
       ComponentModel.Category(PROP_CATEGORY)> _
    Public WriteOnly Property Bloqueado As Boolean
        Set(value As Boolean)
            ' The property is write-only, so callers that need the current lock must use State,
            ' which reports its inverse.
            Me.Properties.ReadOnly = value
        End Set
    End Property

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
    ''' Pairs MyTextEdit with the simple text edit controller and the TextEditTextBoxFinder in both
    ''' spell checker registries. This runs for every new instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DevExpress.XtraSpellChecker.Native.SpellCheckTextControllersManager.Default.RegisterClass(GetType(MyTextEdit), GetType(DevExpress.XtraSpellChecker.Native.SimpleTextEditTextController))
        DevExpress.XtraSpellChecker.Native.SpellCheckTextBoxBaseFinderManager.Default.RegisterClass(GetType(MyTextEdit), GetType(DevExpress.XtraSpellChecker.Native.TextEditTextBoxFinder))
    End Sub

    ''' <summary>
    ''' Shadows hides the base State, so this member is seen only through IAControl or a MyTextEdit
    ''' reference. For example, ReadOnly = True reads as State = False.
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
    ''' Direct pass-through to EditValue, with no type conversion or null handling here.
    ''' </summary>
    Public Shadows Property Value() As Object Implements IAControl.Value
        Get
            Return Me.EditValue
        End Get
        Set(ByVal value As Object)
            Me.EditValue = value
        End Set
    End Property

    ''PROPs desta classe TextEdit
    Public Shadows Property MaxLength() As Integer
        Get
            ' Forwards to Properties.MaxLength, so the limit can be set on the control itself.
            Return MyBase.Properties.MaxLength
        End Get
        Set(ByVal Value As Integer)
            MyBase.Properties.MaxLength = Value
        End Set
    End Property

    Public Shadows Property CharacterCasing() As System.Windows.Forms.CharacterCasing
        Get
            ' Same forwarding as MaxLength, for the casing applied to entered text.
            Return MyBase.Properties.CharacterCasing
        End Get
        Set(ByVal Value As System.Windows.Forms.CharacterCasing)
            MyBase.Properties.CharacterCasing = Value
        End Set
    End Property
End Class
End Namespace
