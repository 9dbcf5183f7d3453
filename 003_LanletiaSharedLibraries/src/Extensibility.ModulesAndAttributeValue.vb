' Reads and writes extensibility metadata: which attributes belong to which modules, the available
' module types and connections, and the deletion of attribute groups. The write methods load the
' affected rows into a DataSet through DBHelper adapters, change them in memory, then pass the
' changed rows to every adapter registered in a per-call dictionary. The string-based
' SetModuleAttributes opens a connection and transaction, then delegates to the transaction-based
' overload and commits or rolls back based on its BError. AttributeValue adds a per-module value,
' change notification and validation to an Attribute, and AttributeChange is a plain record of one
' value change.
Imports Lanletia.GalveTor.[Shared].Libraries
Imports Lanletia.GalveTor.[Shared].Libraries.Exceptions
Imports Microsoft.Data.SqlClient
Imports Extensibility
Imports System.Configuration
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Text.Json.Serialization
Imports System.Data.DataRowExtensions
Imports System.ComponentModel
Imports System.Text
Imports Lanletia.[Shared].Libraries


Partial Public Class Extensibility

#Region "Constant declaration"
#End Region

    Public Shared Function DeleteGroup(ByVal Transaction As SqlTransaction, ByVal EmployeeId As Integer, ByVal UserId As Integer, ByVal Id As Integer) As BError
        Dim mBError As New BError
        Dim mParameters() As Object = Nothing
        mBError = New BError()
        DBHelper.LimpaParametros(mParameters)
        DBHelper.AdicionaParametros(mParameters, "@Id", SqlDbType.Int, Id)
        DBHelper.AdicionaParametros(mParameters, "@EmployeeId", SqlDbType.Int, EmployeeId)
        DBHelper.AdicionaParametros(mParameters, "@UserId", SqlDbType.Int, UserId)

        Dim mDs As New DataSet
        Dim mDaDictionary As New Dictionary(Of String, SqlDataAdapter)
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, mDaDictionary, mDs, TableName_Group_Attributes)
        DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, mDaDictionary, mDs, TableName_Groups)

        ' Both reads filter only on @Id, so the @EmployeeId and @UserId parameters are passed
        ' along unused by these queries.
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Group_Attributes} where IDGrupo=@Id", mParameters, mDs, TableName_Group_Attributes)
        DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Groups} where IDGrupo=@Id", mParameters, mDs, TableName_Groups)

        ' The guard keeps an unknown Id from throwing on Rows(0); at most one group row is
        ' expected per Id.
        If mDs.Tables(TableName_Groups).Rows.Count <> 0 Then
            mDs.Tables(TableName_Groups).Rows(0).Delete()
        End If
        ' Select() returns an array snapshot, so rows can be marked Deleted while iterating
        ' without changing the collection being walked.
        mDs.Tables(TableName_Group_Attributes).Select().ToList().ForEach(Sub(r) r.Delete())
        ' Every registered adapter receives a fresh GetChanges copy holding all pending deletions
        ' from both tables.
        mDaDictionary.Keys.ToList().ForEach(Sub(k)
                                                mDaDictionary(k).Update(mDs.GetChanges)
                                            End Sub)

        mBError.SetID(Id)
        mBError.SetSuccess(BError.enumOperSuccess.DeletedRecord, Id)
        Return mBError
    End Function

    ''' <summary>
    ''' PersistSecurityInfo keeps the password in the opened connection's ConnectionString. The
    ''' transaction overload depends on that because it rebuilds adapters from
    ''' Transaction.Connection.ConnectionString.
    ''' </summary>
    Public Shared Function SetModuleAttributes(ByVal ConnectionString As String, ByVal EmployeeId As Integer, ByVal UserId As Integer, ByVal Modules As List(Of Attribute.Module)) As BError
        Dim mBError As New BError
        Dim mConnectionString As New SqlConnectionStringBuilder(ConnectionString) With {
            .PersistSecurityInfo = True
        }
        Dim mConnection As SqlConnection = Nothing
        Dim mTransaction As SqlTransaction = Nothing
        Try
            mConnection = New SqlConnection(mConnectionString.ConnectionString)
            mConnection.Open()
            mTransaction = mConnection.BeginTransaction()
            ' The overload's errors are merged in, so a returned error leads to a rollback instead
            ' of a commit, with no exception needed.
            mBError.Merge(SetModuleAttributes(mTransaction, EmployeeId, UserId, Modules))
            If Not mBError.HasErrors Then
                mTransaction.Commit()
            Else
                mTransaction.Rollback()
            End If
        Catch ex As Exception
            ' A failure before BeginTransaction leaves mTransaction as Nothing, so there is
            ' nothing to roll back in that case.
            If mTransaction IsNot Nothing Then mTransaction.Rollback()
            mBError.SetError(ex)
        Finally
            mConnection.Close()
            mTransaction = Nothing
        End Try
        Return mBError
    End Function

    ''' <summary>
    ''' Upserts one module-attribute row per entry in Modules, keyed by the pair of module code and
    ''' attribute id, and stores each entry's Order.
    ''' </summary>
    Public Shared Function SetModuleAttributes(ByVal Transaction As SqlTransaction, ByVal EmployeeId As Integer, ByVal UserId As Integer, ByVal Modules As List(Of Attribute.Module)) As BError
        Dim mBError As New BError
        If Not mBError.HasErrors Then
            Dim mDs As New DataSet
            Dim mDaDictionary As New Dictionary(Of String, SqlDataAdapter)
            DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, mDaDictionary, mDs, TableName_Module)
            ' ControlTS is made writable while rows are edited and set back to read-only before
            ' the adapters write the changes.
            mDs.Tables(TableName_Module).Columns("ControlTS").ReadOnly = False
            Dim mParameters() As Object = Nothing
            DBHelper.LimpaParametros(mParameters)

            Dim mConditions As New List(Of String)
            ' Each module code becomes its own parameter, while AttributeId is inlined as an
            ' integer. For example, two entries give "(CodModulo=@CodModulo0 and CodAtributo=5) or
            ' (CodModulo=@CodModulo1 and CodAtributo=7)".
            For i As Integer = 0 To Modules.Count - 1
                DBHelper.AdicionaParametros(mParameters, $"@CodModulo{i}", SqlDbType.NVarChar, Modules(i).CodModulo)
                mConditions.Add($"(CodModulo=@CodModulo{i} and CodAtributo={Modules(i).AttributeId})")
            Next
            DBHelper.FillDataSet(Transaction.Connection.ConnectionString, $"select * from {TableName_Module} where {String.Join(" or ", mConditions)}", mParameters, mDs, TableName_Module)

            Modules.ForEach(Sub(m)
                                With mDs.Tables(TableName_Module).Select($"CodModulo='{m.CodModulo}' and CodAtributo={m.AttributeId}")
                                    Dim mRow As DataRow
                                    If .Count = 0 Then
                                        mRow = mDs.Tables(TableName_Module).NewRow
                                    Else
                                        mRow = .FirstOrDefault()
                                    End If
                                    mRow("CodModulo") = m.CodModulo.ToUpper()
                                    mRow("CodAtributo") = m.AttributeId
                                    mRow("Ordem") = m.Order

                                    If .Count = 0 Then mDs.Tables(TableName_Module).Rows.Add(mRow)
                                End With
                            End Sub)
            mDs.Tables(TableName_Module).Columns("ControlTS").ReadOnly = True

            mDaDictionary.Keys.ToList().ForEach(
                Sub(k)
                    mDaDictionary.Item(k).Update(mDs.GetChanges)
                End Sub)
            ' EditedRecord is reported whether the rows were inserted or updated.
            mBError.SetSuccess(BError.enumOperSuccess.EditedRecord)
        End If
        Return mBError
    End Function

    ''' <summary>
    ''' Returns every module type, with identifiers in upper case and the list sorted by identifier.
    ''' Any failure is rethrown wrapped in a BErrorException.
    ''' </summary>
    Public Shared Function GetModuleTypes(ConnectionString As String) As List(Of ModuleType)
        Try
            Dim SQL As New Text.StringBuilder

            Dim mParameters() As Object = Nothing
            DBHelper.LimpaParametros(mParameters)

            SQL.Append("select ")
            SQL.Append("	Modulo ")
            SQL.Append("	,Ativo ")
            ' A missing description falls back to the module name itself.
            SQL.Append("	,isnull([Description], Modulo) as [Description] ")
            ' A stored error code of 0 is turned into NULL, so ErrorCode ends up as Nothing
            ' instead of 0.
            SQL.Append("	,nullif(CodErro, 0) as ErrorCode ")
            SQL.Append("from ")
            SQL.Append("	AMS_AtribTiposModulos ")

            Dim mRows As DataRow() = DBHelper.ExecuteDataSet(ConnectionString, SQL.ToString, mParameters).Tables(0).Select()

            Return mRows.Select(Function(row) New ModuleType With {
                                    .Identifier = row("Modulo").ToString().ToUpper(),
                                    .Description = row("Description"),
                                    .Ativo = row("Ativo"),
                                    .ErrorCode = BUtils.ACIntNullable(row("ErrorCode"))
                                }).ToList() _
                                        .OrderBy(Function(c) c.Identifier) _
                                        .ToList()
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists connections that have a current and active connection string, with a description such
    ''' as "Main - Production" built from both descriptions.
    ''' </summary>
    Public Shared Function GetConnections(ConnectionString As String) As List(Of Extensibility.Connection)
        Try
            Dim SQL As New Text.StringBuilder
            Dim mParameters() As Object = Nothing
            DBHelper.LimpaParametros(mParameters)


            ' DISTINCT removes only identical rows, so a connection with two current active
            ' strings still appears twice.
            SQL.Append("select DISTINCT C.Id, (C.Description + ' - ' + CS.Description) AS [Description], CS.ConnectionString " &
                       "from WConnection C, WConnectionStrings CS " &
                       "where C.Id = CS.ConnectionId " &
                       "AND CS.[Current] = 1 " &
                       "AND CS.Active = 1")

            Dim mRows As DataRow() = DBHelper.ExecuteDataSet(ConnectionString, SQL.ToString, mParameters).Tables(0).Select()

            ' Columns are read by position: Id, the combined Description, then ConnectionString.
            Return mRows.Select(Function(row) New Extensibility.Connection With {
                                .Identifier = row(0),
                                .Description = row(1),
                                .ConnectionString = row(2)
                               }).ToList()
        Catch ex As Exception
            Throw New BErrorException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns a fixed list of attribute types with their Portuguese labels, in the order written
    ''' and not sorted by Identifier. ConnectionString is not used.
    ''' </summary>
    Public Shared Function GetTypes(ConnectionString As String) As List(Of Helpers.NumericHelper)
        Return New List(Of Helpers.NumericHelper) From {
            New Helpers.NumericHelper With {
                .Identifier = 1, .Description = "Data"
            },
            New Helpers.NumericHelper With {
                .Identifier = 6, .Description = "Booleano"
            },
            New Helpers.NumericHelper With {
                .Identifier = 7, .Description = "Ficheiro"
            },
            New Helpers.NumericHelper With {
                .Identifier = 5, .Description = "Lista"
            },
            New Helpers.NumericHelper With {
                .Identifier = 4, .Description = "Número"
            },
            New Helpers.NumericHelper With {
                .Identifier = 8, .Description = "Separador"
            },
            New Helpers.NumericHelper With {
                .Identifier = 3, .Description = "Texto"
            },
            New Helpers.NumericHelper With {
                .Identifier = 2, .Description = "Hora"
            },
            New Helpers.NumericHelper With {
                .Identifier = 9, .Description = "HTML"
            },
            New Helpers.NumericHelper With {
                .Identifier = 10, .Description = "Documento Gestão Documental"
            },
            New Helpers.NumericHelper With {
                .Identifier = 11, .Description = "Inquérito"
            },
            New Helpers.NumericHelper With {
                .Identifier = 12, .Description = "Galeria de Imagens"
            },
            New Helpers.NumericHelper With {
                .Identifier = 13, .Description = "Tabela de Dados"
            },
            New Helpers.NumericHelper With {
                .Identifier = 14, .Description = "Listagem"
            }
        }
    End Function

    ''' <summary>
    ''' Creates an audit service for the given transaction and user, with one key list per attribute
    ''' code. Each list holds a single integer "CodAtributo" key, so [3, 8] gives two single-key
    ''' lists.
    ''' </summary>
    Friend Shared Function GetNovoAuditLogServico(transacao As SqlTransaction, utilizadorId As Integer, codAtributos As List(Of Integer)) As AuditLogServico
        Return New AuditLogServico(transacao, utilizadorId, codAtributos.Select(Function(t As Integer) New List(Of AuditLog.Configuration.Key) From {
           New AuditLog.Configuration.Key("CodAtributo", CObj(t), GetType(Integer))
        }).ToList, "CamposAdicionaisConfig.CamposAdicionaisConfigForm", String.Empty)
    End Function

#Region "Subclasses"
    Partial Public Class AttributeValue
        Inherits Extensibility.Attribute
        Implements INotifyPropertyChanged, Interfaces.ISequencia

        Property [Sequencia] As Integer Implements Interfaces.ISequencia.Sequencia

        Property Valor As String
            Get
                Return _valor
            End Get
            Set(value As String)
                _valor = value
                OnPropertyChanged()
            End Set
        End Property

        Property Valores As List(Of String)
            Get
                Return _valores
            End Get
            Set(value As List(Of String))
                _valores = value
                OnPropertyChanged()
            End Set
        End Property

        Property ValorRtf As String
            Get
                Return _valorRtf
            End Get
            Set(value As String)
                _valorRtf = value
                OnPropertyChanged()
            End Set
        End Property

        Property Key As String

        ''' <summary>
        ''' Set only by the constructor that takes a module name. It stays Nothing otherwise.
        ''' </summary>
        Private Property _ModuleName As String

        Property ValorObj As Object
            Get
                Return _valorObj
            End Get
            Set(value As Object)
                _valorObj = value
                OnPropertyChanged()
            End Set
        End Property

        Public ReadOnly Property AttributeCode As String
            Get
                ' Combines the attribute code with the module name, for example 12 and "HR" give
                ' "12_HR". Without a module name the result ends in "_".
                Return $"{CodAtributo}_{_ModuleName}"
            End Get
        End Property

        ReadOnly Property ModuleName As String
            Get
                Return _ModuleName
            End Get
        End Property

        Sub New()
        End Sub

        ''' <summary>
        ''' Copies the attribute's definition but none of the value fields, so a new instance starts
        ''' with no Valor, Valores or ValorObj.
        ''' </summary>
        Sub New(ByVal Attribute As Attribute)
            _CodAtributo = Attribute.CodAtributo
            Descricao = Attribute.Descricao
            DescricaoExterna = Attribute.DescricaoExterna
            TipoAtributo = Attribute.TipoAtributo
            SQL = Attribute.SQL
            ControlTs = Attribute.ControlTs
            IDConnstr = Attribute.IDConnstr
            FormatoResultado = Attribute.FormatoResultado
            Obrigatorio = Attribute.Obrigatorio
            IDFormulaCalculo = Attribute.IDFormulaCalculo
            FormulaResCalc = Attribute.FormulaResCalc
            SurveyID = Attribute.SurveyID
            ListagemId = Attribute.ListagemId
            DocID = Attribute.DocID
            ValorDefeito = Attribute.ValorDefeito
            SQLValida = Attribute.SQLValida
            Multiple = Attribute.Multiple
            IsReadOnly = Attribute.IsReadOnly
            ConnectionString = Attribute.ConnectionString
            Modules = Attribute.Modules
            GrupoAtributosId = Attribute.GrupoAtributosId
            NumeroMaximoLinhasTabela = Attribute.NumeroMaximoLinhasTabela
            SQLLimitaLista = Attribute.SQLLimitaLista
            SQLDisplayMember = Attribute.SQLDisplayMember
            SQLValueMember = Attribute.SQLValueMember
            TemplateFicheiro = Attribute.TemplateFicheiro
        End Sub

        ''' <summary>
        ''' Finds the module entry with a case-insensitive match on the code and takes its Order. If
        ''' no entry matches, Order stays Nothing while the module name is still recorded.
        ''' </summary>
        Sub New(ModuleName As String, ByVal Attribute As Attribute)
            MyClass.New(Attribute)
            If Modules.Any(Function(m) m.CodModulo.ToUpper() = ModuleName.ToUpper) Then
                Order = Modules.First(Function(m) m.CodModulo.ToUpper() = ModuleName.ToUpper).Order
            End If
            Me._ModuleName = ModuleName
        End Sub

        ''' <summary>
        ''' Only the attribute code is set, so every other definition field keeps its default.
        ''' </summary>
        Sub New(CodAtributo As Integer)
            _CodAtributo = CodAtributo
        End Sub

        ReadOnly Property HasError As Boolean
            Get
                ' Survey attributes never report an error, and optional attributes never do
                ' either. A mandatory image gallery fails when ValorObj is Nothing, and every
                ' other mandatory type fails when Valor is null or empty.
                Return Type <> enumType.Survey AndAlso Mandatory AndAlso ((String.IsNullOrEmpty(Valor) AndAlso Type <> enumType.ImageGallery) OrElse (ValorObj Is Nothing AndAlso Type = enumType.ImageGallery))
            End Get
        End Property

        ReadOnly Property DefaultValue As String
            Get
                If Not String.IsNullOrEmpty(ValorDefeito) Then
                    ' The check is case-sensitive, so only a default starting with lower-case
                    ' "select" is run as a scalar query against the attribute's connection string.
                    If ValorDefeito.StartsWith("select") Then
                        Try
                            ' A failing query is swallowed and falls through to Return Nothing,
                            ' just like an empty default.
                            Return DBHelper.ExecuteScalar(ConnectionString, ValorDefeito)
                        Catch ex As Exception

                        End Try
                    Else
                        Return ValorDefeito
                    End If
                End If
                Return Nothing
            End Get
        End Property

        Property Order As Integer? Implements Interfaces.ISequencia.Order

        ''' <summary>
        ''' Backing fields for the notifying properties above.
        ''' </summary>
        Dim _valor As String = Nothing
        Dim _valores As List(Of String) = Nothing
        Dim _valorRtf As String = Nothing
        Dim _valorObj As Object

        Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' CallerMemberName fills in the calling property's name, so each setter raises
        ''' PropertyChanged for itself without passing a string.
        ''' </summary>
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional name As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        ''' <summary>
        ''' Turns the selected values into their display texts by matching each Items row's
        ''' value-member column against Valores. The output follows the row order in Items, and
        ''' values with no matching row are dropped.
        ''' </summary>
        Function GetValoresAsString() As String
            If Valores IsNot Nothing AndAlso Valores.Count > 0 Then
                Return String.Join(", ", Items().AsEnumerable().Where(Function(row) Valores.Any(Function(v) v = CStr(row(SQLValueMember)))).Select(Function(row) row(SQLDisplayMember)))
            End If
            Return String.Empty
        End Function

        Public Overrides Sub SugerirValor()
            ' A value is suggested only when there is exactly one list item, no current value and
            ' no default.
            If PodeSugerir AndAlso String.IsNullOrEmpty(Valor) AndAlso Not String.IsNullOrEmpty(SQLValueMember) AndAlso Items IsNot Nothing AndAlso Items.Rows.Count = 1 AndAlso String.IsNullOrEmpty(ValorDefeito) Then
                Valor = BUtils.ACStr(Items().Rows(0)(SQLValueMember))
                ' Clearing PodeSugerir makes the suggestion happen at most once, even if Valor is
                ' emptied later.
                PodeSugerir = False
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Records one change to an attribute value: who made it, when, and the text and RTF values.
    ''' </summary>
    Public Class AttributeChange
        Public Sub New()
        End Sub

        Public Property UserId As Integer
        Public Property Value As String
        Public Property ValueRtf As String
        Public Property [Date] As DateTime
        Public Property UserName As String
    End Class

#End Region

End Class
