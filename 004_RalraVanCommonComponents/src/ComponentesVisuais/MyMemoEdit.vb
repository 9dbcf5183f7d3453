' DevExpress multi-line memo editor implementing IAControl, with the same entity, attribute,
' search, consult and lock properties as the other field controls here. It also passes MaxLength
' and CharacterCasing through to its Properties. The constructor registers the class with the
' spell checker. EmPesquisa, EmConsulta, Bloqueado and State all write Properties.ReadOnly, so the
' last one set wins.
Namespace ComponentesVisuais
Public Class MyMemoEdit : Inherits DevExpress.XtraEditors.MemoEdit : Implements IAControl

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
            ' Only True changes the editor, making it editable. False records the flag and leaves
            ' ReadOnly untouched.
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
            ' Consult mode maps directly to read-only: True locks the text and False unlocks it.
            Me.Properties.ReadOnly = Value
            Me._EmConsulta = Value
        End Set
    End Property

    <ComponentModel.Description("Bloqueia Campo"), _
      ComponentModel.Category(PROP_CATEGORY)> _
    Public WriteOnly Property Bloqueado As Boolean
        Set(value As Boolean)
            ' There is no getter, so read the lock back through State, which reports the inverse
            ' of ReadOnly.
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
    ''' Registers the type with both spell checker managers, pairing it with the simple text edit
    ''' controller and the memo edit text box finder. Because this sits in the instance constructor,
    ''' the registration repeats on every construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DevExpress.XtraSpellChecker.Native.SpellCheckTextControllersManager.Default.RegisterClass(GetType(MyMemoEdit), GetType(DevExpress.XtraSpellChecker.Native.SimpleTextEditTextController))
        DevExpress.XtraSpellChecker.Native.SpellCheckTextBoxBaseFinderManager.Default.RegisterClass(GetType(MyMemoEdit), GetType(DevExpress.XtraSpellChecker.Native.MemoEditTextBoxFinder))
    End Sub

    ''' <summary>
    ''' Shadows means this member is reached through IAControl or a MyMemoEdit reference. True means
    ''' editable, so State = True sets ReadOnly = False.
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

    ''PROPs desta classe TextEdit
    Public Property MaxLength() As Integer
        Get
            ' Reads and writes the editor's Properties object, so setting the limit here and
            ' setting Properties.MaxLength do the same thing.
            Return MyBase.Properties.MaxLength
        End Get
        Set(ByVal Value As Integer)
            MyBase.Properties.MaxLength = Value
        End Set
    End Property

    Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
        Get
            ' Same forwarding as MaxLength, for the casing applied to typed text.
            Return MyBase.Properties.CharacterCasing
        End Get
        Set(ByVal Value As System.Windows.Forms.CharacterCasing)
            MyBase.Properties.CharacterCasing = Value
        End Set
    End Property

End Class
End Namespace
