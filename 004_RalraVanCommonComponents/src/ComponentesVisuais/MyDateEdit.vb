' Two DevExpress DateEdit editors that carry field metadata (entity, attribute, search flags,
' field type) and meet the IAControl contract through State and Value. The two classes share the
' same members, and MyDateEdit also hides the display of one fixed date. EmConsulta, EmPesquisa,
' Bloqueado and State all write the same Properties.ReadOnly flag, so whichever is set last
' decides whether the user can edit. The EmConsulta and EmPesquisa getters return their stored
' field, which can differ from ReadOnly after a later write through another setter.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel

Namespace ComponentesVisuais
Public Class MyDateEdit
    Inherits DateEdit
    Implements IAControl


    Const PROP_CATEGORY = "Lanletia"

    Public Sub New()

        MyBase.New()


    End Sub

#Region "Campos de Ecrã"
    Private _Entidade As String
    <Description("O Nome da Entidade da base de dados a que se refere este campo"), Category(PROP_CATEGORY)> _
    Public Property Entidade() As String
        Set(ByVal value As String)
            _Entidade = value
        End Set
        Get
            Return _Entidade
        End Get
    End Property
    Private _Atributo As String
    <Description("O Nome do Atributo da entidade a que se refere este campo"), Category(PROP_CATEGORY)> _
    Public Property Atributo() As String
        Set(ByVal value As String)
            _Atributo = value
        End Set
        Get
            Return _Atributo
        End Get
    End Property

    Private _EmPesquisa As Boolean = False
    <Description("Indica se este campo está em pesquisa ou não."), Category(PROP_CATEGORY)> _
    Public Property EmPesquisa() As Boolean
        Set(ByVal value As Boolean)
            ' Entering search mode forces the editor to be editable even if EmConsulta made it
            ' read-only. Setting False leaves ReadOnly as it was.
            If value Then
                Me.Properties.ReadOnly = False
            End If
            _EmPesquisa = value
        End Set
        Get
            Return _EmPesquisa
        End Get
    End Property

    Private _Pesquisa As Boolean = False
    <Description("Indica se este campo é de pesquisa ou não."), Category(PROP_CATEGORY)> _
    Public Property Pesquisa() As Boolean
        Set(ByVal value As Boolean)
            _Pesquisa = value
        End Set
        Get
            Return _Pesquisa
        End Get
    End Property

    Private _EmConsulta As Boolean = False
    <Description("Indica se este campo é apenas de Consulta ou não."), Category(PROP_CATEGORY)> _
    Public Property EmConsulta() As Boolean
        Set(ByVal value As Boolean)
            ' ReadOnly follows the flag directly, so setting False also undoes an earlier
            ' Bloqueado = True or State = False.
            Me.Properties.ReadOnly = value
            _EmConsulta = value
        End Set
        Get
            Return _EmConsulta
        End Get
    End Property

    <Description("Bloqueia Campo"), Category(PROP_CATEGORY)> _
    Public WriteOnly Property Bloqueado() As Boolean
        Set(ByVal value As Boolean)
            ' There is no getter. State reads the same flag back, inverted.
            Me.Properties.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Texto. This class only stores the value and never reads it.
    ''' </summary>
    Private _TpCampo As TpCampos = TpCampos.Texto
    <Description("Indica qual é o tipo do campo."), Category(PROP_CATEGORY)> _
    Public Property TipoCampo() As TpCampos
        Set(ByVal value As TpCampos)
            _TpCampo = value
        End Set
        Get
            Return _TpCampo
        End Get
    End Property

#End Region

#Region "IAControl"

    ''' <summary>
    ''' True means editable. For example, after EmConsulta = True, State returns False.
    ''' </summary>
    Public Property State() As Boolean Implements IAControl.State
        Get
            Return Not (Me.Properties.ReadOnly)
        End Get
        Set(ByVal value As Boolean)
            Me.Properties.ReadOnly = Not (value)
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to EditValue with no conversion or check.
    ''' </summary>
    Public Property Value() As Object Implements IAControl.Value
        Get
            Return MyBase.EditValue
        End Get
        Set(ByVal value As Object)
            MyBase.EditValue = value
        End Set
    End Property

    ''' <summary>
    ''' MaxLength and CharacterCasing only forward to Properties and carry no Implements clause.
    ''' </summary>
    Public Property MaxLength() As Integer
        Get
            Return Me.Properties.MaxLength
        End Get
        Set(ByVal value As Integer)
            Me.Properties.MaxLength = value
        End Set
    End Property

    Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
        Get
            Return Me.Properties.CharacterCasing
        End Get
        Set(ByVal value As System.Windows.Forms.CharacterCasing)
            Me.Properties.CharacterCasing = value
        End Set
    End Property

#End Region

#Region "Privado"

    Private Sub MyDateEdit_CustomDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs) Handles Me.CustomDisplayText

        ' When the value equals 01/01/1901, an empty text is shown instead. Every other value
        ' keeps the default display text.
        If e.Value = #01/01/1901# Then
            e.DisplayText = String.Empty
            Return
        End If


    End Sub

#End Region

End Class
''' <summary>
''' Same members and behaviour as MyDateEdit but without the CustomDisplayText handler, so
''' 01/01/1901 is displayed like any other date.
''' </summary>
Public Class MyTimeEdit
    Inherits DateEdit
    Implements IAControl


    Const PROP_CATEGORY = "Lanletia"

#Region "Campos de Ecrã"
    Private _Entidade As String
    <Description("O Nome da Entidade da base de dados a que se refere este campo"), Category(PROP_CATEGORY)> _
    Public Property Entidade() As String
        Set(ByVal value As String)
            _Entidade = value
        End Set
        Get
            Return _Entidade
        End Get
    End Property
    Private _Atributo As String
    <Description("O Nome do Atributo da entidade a que se refere este campo"), Category(PROP_CATEGORY)> _
    Public Property Atributo() As String
        Set(ByVal value As String)
            _Atributo = value
        End Set
        Get
            Return _Atributo
        End Get
    End Property

    Private _EmPesquisa As Boolean = False
    <Description("Indica se este campo está em pesquisa ou não."), Category(PROP_CATEGORY)> _
    Public Property EmPesquisa() As Boolean
        Set(ByVal value As Boolean)
            ' As in MyDateEdit, search mode can only clear ReadOnly, never set it.
            If value Then
                Me.Properties.ReadOnly = False
            End If
            _EmPesquisa = value
        End Set
        Get
            Return _EmPesquisa
        End Get
    End Property

    Private _Pesquisa As Boolean = False
    <Description("Indica se este campo é de pesquisa ou não."), Category(PROP_CATEGORY)> _
    Public Property Pesquisa() As Boolean
        Set(ByVal value As Boolean)
            _Pesquisa = value
        End Set
        Get
            Return _Pesquisa
        End Get
    End Property

    Private _EmConsulta As Boolean = False
    <Description("Indica se este campo é apenas de Consulta ou não."), Category(PROP_CATEGORY)> _
    Public Property EmConsulta() As Boolean
        Set(ByVal value As Boolean)
            ' Shares ReadOnly with Bloqueado, EmPesquisa and State; the last write wins.
            Me.Properties.ReadOnly = value
            _EmConsulta = value
        End Set
        Get
            Return _EmConsulta
        End Get
    End Property

    <Description("Bloqueia Campo"), Category(PROP_CATEGORY)> _
    Public WriteOnly Property Bloqueado() As Boolean
        Set(ByVal value As Boolean)
            Me.Properties.ReadOnly = value
        End Set
    End Property

    Private _TpCampo As TpCampos = TpCampos.Texto
    <Description("Indica qual é o tipo do campo."), Category(PROP_CATEGORY)> _
    Public Property TipoCampo() As TpCampos
        Set(ByVal value As TpCampos)
            _TpCampo = value
        End Set
        Get
            Return _TpCampo
        End Get
    End Property

#End Region

#Region "IAControl"

    ''' <summary>
    ''' True means editable: the inverse of Properties.ReadOnly.
    ''' </summary>
    Public Property State() As Boolean Implements IAControl.State
        Get
            Return Not (Me.Properties.ReadOnly)
        End Get
        Set(ByVal value As Boolean)
            Me.Properties.ReadOnly = Not (value)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes EditValue unchanged.
    ''' </summary>
    Public Property Value() As Object Implements IAControl.Value
        Get
            Return MyBase.EditValue
        End Get
        Set(ByVal value As Object)
            MyBase.EditValue = value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return Me.Properties.MaxLength
        End Get
        Set(ByVal value As Integer)
            Me.Properties.MaxLength = value
        End Set
    End Property

    Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
        Get
            Return Me.Properties.CharacterCasing
        End Get
        Set(ByVal value As System.Windows.Forms.CharacterCasing)
            Me.Properties.CharacterCasing = value
        End Set
    End Property

#End Region

End Class

End Namespace
