' Holds the definition of one configurable attribute: a one-letter type code, descriptions, the
' SQL and column names behind its list values, default values, the mandatory flag, linked survey,
' listing and document ids, and audit fields. The raw letter codes in _TipoAtributo and
' _Obrigatorio can be read and written directly, or through Type and Mandatory, which translate
' them to and from enumType and Boolean. AllowNewValues takes an explicit constructor flag first
' and falls back to SQLLimitaLista only when no flag was given. GetValoresDefeitoAsString turns
' the default value ids into display text by matching them against the rows returned by Items().
Imports System.ComponentModel.Composition
Imports Lanletia.[Shared].Libraries.Interfaces
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Partial Public Class Extensibility

#Region "Classes"

    Partial Public Class Attribute
        Implements IChangeTracker

#Region "Variables"

        ''' <summary>
        ''' Nullable on purpose: Nothing means no explicit choice was made, and AllowNewValues then
        ''' derives its answer from _SQLLimitaLista.
        ''' </summary>
        Private _AllowNewValues As Boolean?
        ''' <summary>
        ''' Friend because Id and CodAtributo are read-only, so code elsewhere in the assembly must
        ''' set the identifier through this field.
        ''' </summary>
        Friend _CodAtributo As Integer
        Private _Descricao As String
        Private _DescricaoExterna As String
        ''' <summary>
        ''' One-letter code that the Type property maps to and from enumType; any other string is
        ''' kept as is.
        ''' </summary>
        Private _TipoAtributo As String
        Private _SQL As String
        Private _ControlTs() As Byte
        Private _IDConnstr As Integer?
        Private _FormatoResultado As String
        ''' <summary>
        ''' Starts as "N", so a new attribute is not mandatory. Mandatory treats every value except
        ''' "N" as mandatory, including Nothing and the empty string.
        ''' </summary>
        Private _Obrigatorio As String = "N"
        Private _IDFormulaCalculo As Integer?
        Private _FormulaResCalc As String
        Private _ValorDefeito As String
        Private _ValorDefeitoRtf As String
        ''' <summary>
        ''' Holds ids that GetValoresDefeitoAsString compares against the "id" column of Items().
        ''' </summary>
        Private _ValoresDefeito As List(Of String)
        Private _SQLValida As String
        Private _GrupoAtributosId As Integer?
        Private _NumeroMaximoLinhasTabela As Integer?
        Private _TemplateFicheiro As String
        Private _SQLValueMember As String
        Private _SQLDisplayMember As String
        ''' <summary>
        ''' When _AllowNewValues is Nothing, "N" or Nothing here allows new values and any other
        ''' value blocks them.
        ''' </summary>
        Private _SQLLimitaLista As String
        Private _IsReadOnly As Boolean = False
        Private _SurveyID As Integer?
        Private _ListagemId As Integer?
        Private _DocID As Integer?
        Private _Multiple As Boolean = False
        ''' <summary>
        ''' Starts as an empty list so callers can add to Modules without a null check, unless a
        ''' constructor or setter replaces it with Nothing.
        ''' </summary>
        Private _Modules As List(Of [Module]) = New List(Of [Module])
        ''' <summary>
        ''' Starts as String.Empty, and stays empty when the parameterless or full constructor is
        ''' used.
        ''' </summary>
        Private _ConnectionString As String = String.Empty
        Private _AttributeHistory As List(Of AttributeChange) = New List(Of AttributeChange)

        ''' <summary>
        ''' Audit fields are Friend so assembly code can fill them; outside code sees them only
        ''' through the read-only IChangeTracker properties.
        ''' </summary>
        Friend _UtCriacao As Integer
        Friend _DataCriacao As DateTime
        Friend _UtAlt As Integer
        Friend _DataAlt As DateTime

        Private _Items As DataTable = Nothing

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves ConnectionString empty and _AllowNewValues unset, so AllowNewValues follows
        ''' SQLLimitaLista.
        ''' </summary>
        Public Sub New()

        End Sub


        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' Chains to the connection-string constructor, then stores the flag, so AllowNewValues
        ''' ignores SQLLimitaLista for this instance.
        ''' </summary>
        Public Sub New(connectionString As String, allowNewValues As Boolean)
            Me.New(connectionString)
            _AllowNewValues = allowNewValues
        End Sub

        ''' <summary>
        ''' Sets neither ConnectionString, IDConnstr, ControlTs nor the audit fields. Because
        ''' allowNewValues is always stored, AllowNewValues never consults SQLLimitaLista for
        ''' objects built here.
        ''' </summary>
        Public Sub New(codAtributo As Integer, allowNewValues As Boolean, descricao As String, descricaoExterna As String, tipoAtributo As String, sQL As String, formatoResultado As String, obrigatorio As String, iDFormulaCalculo As Integer?, valorDefeito As String, valorDefeitoRtf As String, valoresDefeito As List(Of String), sQLValida As String, grupoAtributosId As Integer?, numeroMaximoLinhasTabela As Integer?, templateFicheiro As String, sQLValueMember As String, sQLDisplayMember As String, sQLLimitaLista As String, isReadOnly As Boolean, surveyID As Integer?, listagemId As Integer?, docID As Integer?, multiple As Boolean, modules As List(Of [Module]), podeSugerir As Boolean, formulaResCalc As String)
            ' Assigned through the field because CodAtributo has no setter.
            _CodAtributo = codAtributo
            Me.Descricao = descricao
            Me.DescricaoExterna = descricaoExterna
            Me.TipoAtributo = tipoAtributo
            Me.SQL = sQL
            Me.FormatoResultado = formatoResultado
            Me.Obrigatorio = obrigatorio
            Me.IDFormulaCalculo = iDFormulaCalculo
            Me.FormulaResCalc = formulaResCalc
            Me.ValorDefeito = valorDefeito
            Me.ValorDefeitoRtf = valorDefeitoRtf
            Me.ValoresDefeito = valoresDefeito
            Me.SQLValida = sQLValida
            Me.GrupoAtributosId = grupoAtributosId
            Me.NumeroMaximoLinhasTabela = numeroMaximoLinhasTabela
            Me.TemplateFicheiro = templateFicheiro
            Me.SQLValueMember = sQLValueMember
            Me.SQLDisplayMember = sQLDisplayMember
            Me.SQLLimitaLista = sQLLimitaLista
            Me.IsReadOnly = isReadOnly
            Me.SurveyID = surveyID
            Me.ListagemId = listagemId
            Me.DocID = docID
            Me.Multiple = multiple
            ' Replaces the default empty list with the argument, so passing Nothing leaves Modules
            ' as Nothing.
            Me.Modules = modules
            Me.PodeSugerir = podeSugerir
            _AllowNewValues = allowNewValues
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property UtCriacao As Integer Implements IChangeTracker.UtCriacao
            Get
                Return _UtCriacao
            End Get
        End Property

        Public ReadOnly Property DataCriacao As DateTime Implements IChangeTracker.DataCriacao
            Get
                Return _DataCriacao
            End Get
        End Property

        Public ReadOnly Property UtAlt As Integer Implements IChangeTracker.UtAlt
            Get
                Return _UtAlt
            End Get
        End Property

        Public ReadOnly Property DataAlt As DateTime Implements IChangeTracker.DataAlt
            Get
                Return _DataAlt
            End Get
        End Property

        ''' <summary>
        ''' Reads map letters to enumType, with "S" and "C" both giving List. Writing List always
        ''' stores "S", so a "C" attribute read and written back through Type becomes "S". An
        ''' unknown or Nothing code matches no case and returns the enum's zero value.
        ''' </summary>
        Public Property Type As enumType
            Get
                Dim Result As enumType

                Select Case _TipoAtributo

                    Case "D"
                        Result = enumType.Date

                    Case "H"
                        Result = enumType.Time

                    Case "T"
                        Result = enumType.Text

                    Case "N"
                        Result = enumType.Number

                    Case "S", "C"
                        Result = enumType.List

                    Case "B"
                        Result = enumType.Boolean

                    Case "F"
                        Result = enumType.File

                    Case "X"
                        Result = enumType.Separator

                    Case "W"
                        Result = enumType.HTML

                    Case "G"
                        Result = enumType.GDoc

                    Case "I"
                        Result = enumType.Survey

                    Case "P"
                        Result = enumType.ImageGallery

                    Case "M"
                        Result = enumType.DataTable

                    Case "L"
                        Result = enumType.Listagem

                End Select

                Return Result

            End Get
            Set(value As enumType)

                ' Any value without a case clears _TipoAtributo to Nothing, which the getter then
                ' reads as the enum's zero value.
                Select Case value

                    Case enumType.Date
                        _TipoAtributo = "D"

                    Case enumType.Time
                        _TipoAtributo = "H"

                    Case enumType.Text
                        _TipoAtributo = "T"

                    Case enumType.Number
                        _TipoAtributo = "N"

                    Case enumType.List
                        _TipoAtributo = "S"

                    Case enumType.Boolean
                        _TipoAtributo = "B"

                    Case enumType.File
                        _TipoAtributo = "F"

                    Case enumType.Separator
                        _TipoAtributo = "X"

                    Case enumType.HTML
                        _TipoAtributo = "W"

                    Case enumType.GDoc
                        _TipoAtributo = "G"

                    Case enumType.Survey
                        _TipoAtributo = "I"

                    Case enumType.ImageGallery
                        _TipoAtributo = "P"

                    Case enumType.DataTable
                        _TipoAtributo = "M"

                    Case enumType.Listagem
                        _TipoAtributo = "L"

                    Case Else
                        _TipoAtributo = Nothing

                End Select

            End Set
        End Property

        ''' <summary>
        ''' Only the exact string "N" counts as not mandatory. For example, "S", "n" or Nothing all
        ''' return True.
        ''' </summary>
        Public Property Mandatory As Boolean
            Get

                If _Obrigatorio = "N" Then
                    Return False
                Else
                    Return True
                End If

            End Get
            Set(value As Boolean)

                ' Writes only "S" or "N", so after a set the stored code is always one of these
                ' two.
                If value Then
                    _Obrigatorio = "S"
                Else
                    _Obrigatorio = "N"
                End If

            End Set
        End Property

        ''' <summary>
        ''' Example: with no explicit flag, SQLLimitaLista "N" or Nothing returns True, and "S"
        ''' returns False. The empty string also returns False, because it is neither equal to "N"
        ''' nor Nothing.
        ''' </summary>
        Public ReadOnly Property AllowNewValues As Boolean
            Get

                If _AllowNewValues IsNot Nothing Then
                    Return _AllowNewValues.Value
                Else

                    ' Nothing = "N" is False in VB, so the IsNothing check is what lets a missing
                    ' value allow new entries.
                    If _SQLLimitaLista = "N" OrElse IsNothing(_SQLLimitaLista) Then
                        Return True
                    Else
                        Return False
                    End If

                End If

            End Get
        End Property

        ''' <summary>
        ''' Id and CodAtributo return the same field. Both are read-only, so the identifier changes
        ''' only through the constructor or the Friend field.
        ''' </summary>
        Public ReadOnly Property Id As Integer
            Get
                Return _CodAtributo
            End Get
        End Property

        Public ReadOnly Property CodAtributo As Integer
            Get
                Return _CodAtributo
            End Get
        End Property

        Public Property Descricao As String
            Get
                Return _Descricao
            End Get
            Set(value As String)
                _Descricao = value
            End Set
        End Property

        Public Property DescricaoExterna As String
            Get
                Return _DescricaoExterna
            End Get
            Set(value As String)
                _DescricaoExterna = value
            End Set
        End Property

        ''' <summary>
        ''' Raw access to the type code, with no validation. Codes Type does not know read back as
        ''' the enum's zero value.
        ''' </summary>
        Public Property TipoAtributo As String
            Get
                Return _TipoAtributo
            End Get
            Set(value As String)
                _TipoAtributo = value
            End Set
        End Property

        Public Property SQL As String
            Get
                Return _SQL
            End Get
            Set(value As String)
                _SQL = value
            End Set
        End Property

        Public Property ControlTs() As Byte()
            Get
                Return _ControlTs
            End Get
            Set(value() As Byte)
                _ControlTs = value
            End Set
        End Property

        Public Property IDConnstr As Integer?
            Get
                Return _IDConnstr
            End Get
            Set(value As Integer?)
                _IDConnstr = value
            End Set
        End Property

        Public Property FormatoResultado As String
            Get
                Return _FormatoResultado
            End Get
            Set(value As String)
                _FormatoResultado = value
            End Set
        End Property

        ''' <summary>
        ''' Raw access to the mandatory code. Any string other than "N" makes Mandatory return True.
        ''' </summary>
        Public Property Obrigatorio As String
            Get
                Return _Obrigatorio
            End Get
            Set(value As String)
                _Obrigatorio = value
            End Set
        End Property

        Public Property IDFormulaCalculo As Integer?
            Get
                Return _IDFormulaCalculo
            End Get
            Set(value As Integer?)
                _IDFormulaCalculo = value
            End Set
        End Property

        Public Property FormulaResCalc As String
            Get
                Return _FormulaResCalc
            End Get
            Set(value As String)
                _FormulaResCalc = value
            End Set
        End Property

        Public Property ValorDefeito As String
            Get
                Return _ValorDefeito
            End Get
            Set(value As String)
                _ValorDefeito = value
            End Set
        End Property

        Public Property ValorDefeitoRtf As String
            Get
                Return _ValorDefeitoRtf
            End Get
            Set(value As String)
                _ValorDefeitoRtf = value
            End Set
        End Property

        Public Property ValoresDefeito As List(Of String)
            Get
                Return _ValoresDefeito
            End Get
            Set(value As List(Of String))
                _ValoresDefeito = value
            End Set
        End Property

        Public Property SQLValida As String
            Get
                Return _SQLValida
            End Get
            Set(value As String)
                _SQLValida = value
            End Set
        End Property

        Public Property GrupoAtributosId As Integer?
            Get
                Return _GrupoAtributosId
            End Get
            Set(value As Integer?)
                _GrupoAtributosId = value
            End Set
        End Property

        Public Property NumeroMaximoLinhasTabela As Integer?
            Get
                Return _NumeroMaximoLinhasTabela
            End Get
            Set(value As Integer?)
                _NumeroMaximoLinhasTabela = value
            End Set
        End Property

        Public Property TemplateFicheiro As String
            Get
                Return _TemplateFicheiro
            End Get
            Set(value As String)
                _TemplateFicheiro = value
            End Set
        End Property

        Public Property SQLValueMember As String
            Get
                Return _SQLValueMember
            End Get
            Set(value As String)
                _SQLValueMember = value
            End Set
        End Property

        Public Property SQLDisplayMember As String
            Get
                Return _SQLDisplayMember
            End Get
            Set(value As String)
                _SQLDisplayMember = value
            End Set
        End Property

        Public Property SQLLimitaLista As String
            Get
                Return _SQLLimitaLista
            End Get
            Set(value As String)
                _SQLLimitaLista = value
            End Set
        End Property

        Public Property IsReadOnly As Boolean
            Get
                Return _IsReadOnly
            End Get
            Set(value As Boolean)
                _IsReadOnly = value
            End Set
        End Property

        Public Property SurveyID As Integer?
            Get
                Return _SurveyID
            End Get
            Set(value As Integer?)
                _SurveyID = value
            End Set
        End Property

        Public Property ListagemId As Integer?
            Get
                Return _ListagemId
            End Get
            Set(value As Integer?)
                _ListagemId = value
            End Set
        End Property

        Public Property DocID As Integer?
            Get
                Return _DocID
            End Get
            Set(value As Integer?)
                _DocID = value
            End Set
        End Property

        Public Property Multiple As Boolean
            Get
                Return _Multiple
            End Get
            Set(value As Boolean)
                _Multiple = value
            End Set
        End Property

        Public Property Modules As List(Of [Module])
            Get
                Return _Modules
            End Get
            Set(value As List(Of [Module]))
                _Modules = value
            End Set
        End Property

        ''' <summary>
        ''' Friend, so only code in this assembly can read or change the connection string the
        ''' attribute carries.
        ''' </summary>
        Friend Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                _ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The setter replaces the whole list, and assigning Nothing removes the empty default.
        ''' </summary>
        Public Property AttributeHistory As List(Of AttributeChange)
            Get
                Return _AttributeHistory
            End Get
            Set(value As List(Of AttributeChange))
                _AttributeHistory = value
            End Set
        End Property

#End Region

#Region "Internal Methods"

        ''' <summary>
        ''' Obtém os valores de defeito como uma string
        ''' </summary>
        Public Function GetValoresDefeitoAsString() As String
            ' A Nothing or empty list returns String.Empty without calling Items().
            If ValoresDefeito IsNot Nothing AndAlso ValoresDefeito.Count > 0 Then
                ' Walks the rows of Items() in table order, keeps each row whose "id" equals some
                ' entry in ValoresDefeito, and joins the SQLDisplayMember column with ", ". Output
                ' follows the table order, not the list order. Ids with no matching row are
                ' dropped, and duplicate ids do not repeat a row. Example: rows with ids "5" then
                ' "2" and display texts "Beta" and "Alpha", with ValoresDefeito {"2", "5"}, give
                ' "Beta, Alpha".
                Return String.Join(", ", Items().AsEnumerable _
                        .Where(Function(row) ValoresDefeito.Any(Function(id) id = row.Item("id"))) _
                        .Select(Function(row) row.Item(SQLDisplayMember)))
            Else
                Return String.Empty
            End If
        End Function

#End Region

    End Class

#End Region

End Class
