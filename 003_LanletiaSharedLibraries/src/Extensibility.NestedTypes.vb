' Holds the nested data types of the extensibility layer: custom attributes, their groups, module
' links, lookup filters and connections. GetTipoAtributo turns an attribute kind into a quoted
' single-letter storage code, and Attribute.Filter uses it to expose Type and ExcludeType as
' SQL-ready fragments. For list attributes, Items runs the attribute's SQL against its connection
' string and caches the first result table in _Items. It then calls the overridable SugerirValor
' hook and picks the value and display columns. ReloadItems clears that cache, and the ItemFilter
' list given to the parameterized Items overload supplies named SQL parameters.
Imports System.IO
Imports Newtonsoft.Json
Imports Lanletia.Shared.Libraries.Interfaces
Imports Lanletia.GalveTor.Shared.Libraries

Partial Public Class Extensibility

    Partial Public Class Attribute
        Implements IChangeTracker

        ''' <summary>
        ''' GetTipoAtributo maps each member to its storage code.
        ''' </summary>
        Public Enum enumType
            [Date] = 1
            Time = 2
            Text = 3
            Number = 4
            List = 5
            [Boolean] = 6
            File = 7
            Separator = 8
            HTML = 9
            GDoc = 10
            Survey = 11
            ImageGallery = 12
            DataTable = 13
            Listagem = 14
            ''' <summary>
            ''' Kinds the attribute panels name that have no storage code in AMS_Atributos (GetTipoAtributo gives
            ''' Nothing, Type never reads them): formula results and the quality-inspection kinds.
            ''' </summary>
            Formula = 15
            CalculoAutomatico = 16
            Valor = 17
            Defeito = 18
            Quantidade = 19
            Nconforme = 20
            TotalLote = 21

        End Enum

        ''' <summary>
        ''' Each result is already quoted as an SQL literal, so it can go straight into an IN (...)
        ''' list; List yields two codes, "'S', 'C'". When type is Nothing, every comparison
        ''' evaluates to Nothing, which If treats as false, so the Else branch returns Nothing.
        ''' </summary>
        Public Shared Function GetTipoAtributo(type As enumType?) As String
            If type = enumType.[Date] Then
                Return "'D'"
            ElseIf type = enumType.Time Then
                Return "'H'"
            ElseIf type = enumType.Text Then
                Return "'T'"
            ElseIf type = enumType.Number Then
                Return "'N'"
            ElseIf type = enumType.List Then
                Return "'S', 'C'"
            ElseIf type = enumType.[Boolean] Then
                Return "'B'"
            ElseIf type = enumType.File Then
                Return "'F'"
            ElseIf type = enumType.Separator Then
                Return "'X'"
            ElseIf type = enumType.Text Then
                Return "'T'"
            ElseIf type = enumType.HTML Then
                Return "'W'"
            ElseIf type = enumType.GDoc Then
                Return "'G'"
            ElseIf type = enumType.Survey Then
                Return "'I'"
            ElseIf type = enumType.ImageGallery Then
                Return "'P'"
            ElseIf type = enumType.DataTable Then
                Return "'M'"
            ElseIf type = enumType.Listagem Then
                Return "'L'"
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Criteria for loading attributes; every field starts as Nothing, an empty string or an
        ''' empty list, and LoadHistory starts as False.
        ''' </summary>
        Public Class Filter
            Property Id As Int32? = Nothing
            Property IDs As New List(Of Int32)
            Property MethodsID As New List(Of String)
            Property GroupIDs As New List(Of Int32)
            Property FromId As Int32? = Nothing
            Property ToId As Int32? = Nothing
            Property Description As String = String.Empty
            Property ModuleName As String = String.Empty
            Property Fixed As Boolean? = Nothing
            Property Type As enumType? = Nothing
            Property ExcludeType As enumType? = Nothing
            Property LoadHistory As Boolean = False
            Property KeyValue As String = String.Empty
            Property Cultura As String = String.Empty

            ''' <summary>
            ''' Type converted to its quoted storage code, for example Type = Number gives "'N'";
            ''' the result is Nothing when Type is unset or has no code, such as Formula.
            ''' </summary>
            Friend ReadOnly Property TipoAtributo As String
                Get
                    Return GetTipoAtributo(Type)
                End Get
            End Property

            ''' <summary>
            ''' The same conversion applied to ExcludeType, so an excluded List kind yields "'S',
            ''' 'C'".
            ''' </summary>
            Friend ReadOnly Property ExcluiTipoAtributo As String
                Get
                    Return GetTipoAtributo(ExcludeType)
                End Get
            End Property
        End Class

        Public Class [Module]
            ''' <summary>
            ''' Friend lets code in this assembly set the id, while outside callers can only read it
            ''' through AttributeId; the parameterless constructor leaves it at 0.
            ''' </summary>
            Friend _AttributeId As Int32 = 0

            Public ReadOnly Property AttributeId As Int32
                Get
                    Return _AttributeId
                End Get

            End Property

            Public Property CodModulo As String
            Public Property Fixo As Boolean
            Public Property Order As Int32?
            Public Property Ln As Int32?
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Fills every field except Ln, which stays Nothing.
            ''' </summary>
            Public Sub New(attributeId As Integer, codModulo As String, fixo As Boolean, order? As Int32)
                MyBase.New()
                _AttributeId = attributeId
                Me.CodModulo = codModulo
                Me.Fixo = fixo
                Me.Order = order
            End Sub

        End Class


        Private _PodeSugerir As Boolean

        Public Property PodeSugerir As Boolean
            Get
                Return _PodeSugerir
            End Get
            Set(value As Boolean)
                _PodeSugerir = value
            End Set
        End Property

        'Instancia carregaItems e sugereValor, por isto virtual
        Public Overridable Sub SugerirValor() 'filtrar pela chave primária??
            'Reservado para sugestão de valor
        End Sub

        ''' <summary>
        ''' Dropping the cache makes the next Items call run SQL again; value and display members
        ''' set by an earlier load are kept, so the parameterless Items will not pick them again.
        ''' </summary>
        Public Sub ReloadItems()
            _Items = Nothing
        End Sub

        ''' <summary>
        ''' Queries only when nothing is cached, Type is List and SQL is non-empty; otherwise it
        ''' returns the current cache, which may be Nothing.
        ''' </summary>
        Public Function Items() As DataTable
            If _Items Is Nothing Then
                If Type = enumType.List AndAlso Not String.IsNullOrEmpty(SQL) Then
                    Try
                        Dim dt As DataSet = DBHelper.ExecuteDataSet(ConnectionString, SQL)
                        _Items = dt.Tables(0)
                        ' SugerirValor runs after _Items is assigned, so an override can read the
                        ' freshly loaded rows.
                        SugerirValor()
                        ' Columns are chosen only when neither member was configured: a query
                        ' returning Id and Nome sets the value member to Id and the display member
                        ' to Nome, a single column serves as both, and zero columns leaves both
                        ' empty.
                        If String.IsNullOrEmpty(SQLValueMember) AndAlso String.IsNullOrEmpty(SQLDisplayMember) Then
                            If dt.Tables(0).Columns.Count = 1 Then
                                SQLValueMember = dt.Tables(0).Columns(0).ColumnName
                                SQLDisplayMember = dt.Tables(0).Columns(0).ColumnName
                            ElseIf dt.Tables(0).Columns.Count > 1 Then
                                SQLValueMember = dt.Tables(0).Columns(0).ColumnName
                                SQLDisplayMember = dt.Tables(0).Columns(1).ColumnName
                            End If
                        End If
                    Catch ex As Exception
                        ' The error is logged and swallowed; the caller gets whatever _Items
                        ' holds, which is Nothing if the query itself failed.
                        BError.LogSystemError(ex)
                    End Try

                End If
            End If
            Return _Items
        End Function

        ''' <summary>
        ''' With AllowNewValues, a cached table is reused and Filters are ignored. Parameters are
        ''' built only when SQL contains "@". This path does not check Type, and it reassigns the
        ''' value and display members on every load, even when they were configured.
        ''' </summary>
        Public Function Items(Filters As List(Of ItemFilter)) As DataTable

            If AllowNewValues AndAlso _Items IsNot Nothing Then
                Return _Items
            ElseIf Not String.IsNullOrEmpty(SQL) AndAlso SQL.Contains("@") Then
                Dim parametros()
                DBHelper.LimpaParametros(parametros)
                ' Each filter becomes a named parameter, and a Nothing value is sent as
                ' DBNull.Value; if Filters is Nothing, the query runs with no parameters added.
                Filters?.ForEach(Sub(f)
                                     DBHelper.AdicionaParametros(parametros, f.Name, f.Type, IIf(f.Value Is Nothing, DBNull.Value, f.Value))
                                 End Sub)
                Try
                    Dim dt As DataSet = DBHelper.ExecuteDataSet(ConnectionString, SQL, parametros)
                    _Items = dt.Tables(0)
                    SugerirValor()

                    If dt.Tables(0).Columns.Count = 1 Then
                        SQLValueMember = dt.Tables(0).Columns(0).ColumnName
                        SQLDisplayMember = dt.Tables(0).Columns(0).ColumnName
                    ElseIf dt.Tables(0).Columns.Count > 1 Then
                        SQLValueMember = dt.Tables(0).Columns(0).ColumnName
                        SQLDisplayMember = dt.Tables(0).Columns(1).ColumnName
                    End If
                    ' _Items is now set, so Items() returns it without querying again.
                    Return Items()
                Catch ex As Exception
                    BError.LogSystemError(ex)
                    ' On failure the cache is cleared and Nothing is returned.
                    _Items = Nothing
                    Return Nothing
                End Try
            Else
                ' Without placeholders, the parameterless lazy load is used and Filters has no
                ' effect.
                Return Items()
            End If

        End Function
    End Class

    ''' <summary>
    ''' One named, typed SQL parameter for Items(Filters); Name has to match a placeholder in the
    ''' attribute's SQL for the value to be used.
    ''' </summary>
    Public Class ItemFilter

        Property Name As String

        Property Type As SqlDbType

        Property Value As Object

    End Class

    Public Class Group

        ''' <summary>
        ''' Backing field for both Id and IDGrupo, so the two always return the same value; only
        ''' code in this assembly can set it.
        ''' </summary>
        Friend _IDGrupo As Int32

        Public ReadOnly Property Id As Int32
            Get
                Return _IDGrupo
            End Get
        End Property

        Public ReadOnly Property IDGrupo As Int32
            Get
                Return _IDGrupo
            End Get
        End Property

        Property Descricao As String
        Property TipoGrupo As String
        Property ControlTS As Byte()

        Property Attributes As New List(Of Attribute)

        ''' <summary>
        ''' A group member attribute, exposing its code and its default value in plain and RTF form
        ''' through ICampoAdicional.
        ''' </summary>
        Public Class Attribute
            Implements ICampoAdicional

            Property CodAtributo As Int32 Implements ICampoAdicional.CodAtributo
            Property Ln As Int32
            Property Descricao As String
            Property Sequencia As Int32

            Property ValorDefault As String Implements ICampoAdicional.ValorDefault
            Property ValorDefaultRtf As String Implements ICampoAdicional.ValorDefaultRtf
        End Class

        ''' <summary>
        ''' Criteria for loading groups, with the same Nothing and empty-string defaults as
        ''' Attribute.Filter.
        ''' </summary>
        Public Class Filter
            Property Id As Int32? = Nothing
            Property ModuleName As String = String.Empty
            Property FromId As Int32? = Nothing
            Property ToId As Int32? = Nothing
            Property Description As String = String.Empty
            Property CodAtributo As Int32? = Nothing

        End Class

    End Class

    Public Class ModuleType
        Inherits Helpers.StringHelper

        ''' <summary>
        ''' Nullable, so "no error code" can be told apart from a code of 0.
        ''' </summary>
        Property ErrorCode As Integer?
        ''' <summary>
        ''' Define se o tipo de módulo está ativo
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Ativo As Boolean
    End Class

    Public Class Connection
        Inherits Helpers.NumericHelper

        ''' <summary>
        ''' Connection string held as a plain property, with no check when it is set.
        ''' </summary>
        Property ConnectionString As String


    End Class

End Class
