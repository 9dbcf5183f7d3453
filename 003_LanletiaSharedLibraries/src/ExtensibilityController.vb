Imports System.ComponentModel
Imports Lanletia.GalveTor.Shared.Libraries

''' <summary>
''' Additional attributes (Extensibility) of one record of a module, as the attribute panels edit them: the values
''' shown (Attributes), the attributes and groups that can still be added, the history of one attribute. Attributes
''' raises PropertyChanged whenever its list changes, so a bound panel rebinds.
''' </summary>
Public Class ExtensibilityController
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property ConnectionString As String
    Public Property ModuleName As String
    Public Property UserId As Integer
    Public Property EmployeeId As Integer

    ''' <summary>Parameters that the attributes' SQL lists receive (filters of the host form).</summary>
    Public Property AtributosSql As New List(Of Extensibility.ItemFilter)
    Public Property SeparadorDecimal As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public Property IdPastaDefault As Integer?
    Public Property FuncaoObterParametrosAmbSql As Func(Of List(Of ParametroAmbSql))
    Public Property FuncaoObterElementosFormulasAdicionais As Func(Of List(Of ElementoFormula))

    ''' <summary>The attribute whose history LoadHistory read (AttributeHistory).</summary>
    Public Property Attribute As Extensibility.Attribute

    Private _Attributes As New List(Of Extensibility.AttributeValue)
    Public Property Attributes As List(Of Extensibility.AttributeValue)
        Get
            Return _Attributes
        End Get
        Set(value As List(Of Extensibility.AttributeValue))
            _Attributes = If(value, New List(Of Extensibility.AttributeValue))
            OnPropertyChanged(NameOf(Attributes))
        End Set
    End Property

    ''' <summary>Attributes of the module that are not shown yet.</summary>
    Public ReadOnly Property AttributesForAdd As List(Of Extensibility.Attribute)
        Get
            Return Extensibility.GetAttributes(ConnectionString, New Extensibility.Attribute.Filter With {.ModuleName = ModuleName}).
                Where(Function(a) Not Attributes.Any(Function(v) v.CodAtributo = a.CodAtributo)).ToList()
        End Get
    End Property

    ''' <summary>Attribute groups of the module.</summary>
    Public ReadOnly Property Groups As List(Of Extensibility.Group)
        Get
            Return Extensibility.GetGroups(ConnectionString, New Extensibility.Group.Filter With {.ModuleName = ModuleName})
        End Get
    End Property

    Private Sub OnPropertyChanged(nome As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(nome))
    End Sub

    ''' <summary>Adds the attributes not shown yet, with their default values, and tells the bound panel.</summary>
    Public Sub AddAttributes(atributos As List(Of Extensibility.Attribute))
        Dim chave = Attributes.FirstOrDefault()?.Key
        For Each atributo In atributos.Where(Function(a) Not Attributes.Any(Function(v) v.CodAtributo = a.CodAtributo))
            Attributes.Add(New Extensibility.AttributeValue(ModuleName, atributo) With {.Valor = atributo.ValorDefeito, .Key = chave})
        Next
        OnPropertyChanged(NameOf(Attributes))
    End Sub

    ''' <summary>Adds the attributes of the group.</summary>
    Public Sub AddGroup(grupo As Extensibility.Group)
        AddAttributes(Extensibility.GetAttributes(ConnectionString, New Extensibility.Attribute.Filter With {.GroupIDs = New List(Of Integer) From {grupo.IDGrupo}}))
    End Sub

    ''' <summary>Adds the module's fixed attributes that are not shown yet.</summary>
    Public Sub LoadFixed()
        AddAttributes(Extensibility.GetAttributes(ConnectionString, New Extensibility.Attribute.Filter With {.ModuleName = ModuleName, .Fixed = True}))
    End Sub

    ''' <summary>Reads the attribute with its history of values for the record key into Attribute.</summary>
    Public Sub LoadHistory(codAtributo As Integer, chave As String)
        Attribute = Extensibility.GetAttributes(ConnectionString, New Extensibility.Attribute.Filter With {.Id = codAtributo, .ModuleName = ModuleName, .KeyValue = chave, .LoadHistory = True}).FirstOrDefault()
    End Sub

End Class
