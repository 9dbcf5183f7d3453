/*
 * Reads and writes translation dictionary entries in the Dictionaries table of a SQL Server
 * database through DBHelper and BUtils. The nested Dictionary class holds one entry and flags
 * itself as changed when a setter receives a different value. Filter selects which rows
 * GetDictionaries returns, and the Get... methods above it only preset a Filter. Writers follow
 * one pattern: a public overload taking a connection string opens a connection and transaction,
 * calls the overload taking an SqlTransaction, then commits when the returned BError has no errors
 * and rolls back otherwise. IDs are split into two ranges at 10000000, chosen by
 * EnumDictionaryMode, and that split scopes loading, ID allocation and pruning.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using Microsoft.Data.SqlClient;
using Lanletia.GalveTor.Shared.Libraries;
using Lanletia.GalveTor.Shared.Libraries.Exceptions;

namespace Lanletia.QuavaTia.Dictionary.Libraries
{
    public class Dictionaries
    {
        /// <summary>
        /// One dictionary entry. The constructor writes the backing fields directly, so a freshly
        /// built entry reports IsUpdated false. Only a later assignment through a public setter
        /// that changes a value sets the flag, and nothing in this class clears it again.
        /// </summary>
        public class Dictionary
        {
            /// <summary>
            /// Leaves all fields at their defaults. Assigning them afterwards through the setters
            /// marks the entry as updated whenever a value differs from that default.
            /// </summary>
            public Dictionary() { }

            /// <summary>
            /// Used by GetDictionaries to map each result row. Only Key passes through ParseKey
            /// here; Value is stored as read, although the Value setter would trim it.
            /// </summary>
            public Dictionary(int ID,
                        string UnitID,
                        int? UserID,
                        string Key,
                        string CodeLang,
                        int? EntID,
                        int? ModuloID,
                        int? ListagemID,
                        string ListagemPath,
                        DateTime? DataAlteracao,
                        string Value,
            string origem,
            bool sampling)
            {
                this._ID = ID;
                this._UnitID = UnitID;
                this._UserID = UserID;
                this._Key = Dictionary.ParseKey(Key);
                this._CodeLang = CodeLang;
                this._EntID = EntID;
                this._ModuloID = ModuloID;
                this._ListagemID = ListagemID;
                this._ListagemPath = ListagemPath;
                this._DataAlteracao = DataAlteracao;
                this._Value = Value;
                this._Origem = origem;
                this._Sampling = sampling;
            }

            int _ID;
            /// <summary>
            /// Set by any setter whose new value differs from the current one. SetDictionary reads
            /// it to decide whether DataAlteracao is stamped with the server time.
            /// </summary>
            private bool _IsUpdated { get; set; }
            public bool IsUpdated => _IsUpdated;

            public int ID
            {
                get { return _ID; }
                set
                {
                    if (_ID != value)
                    {
                        _IsUpdated = true;
                    }
                    _ID = value;
                }
            }

            /// <summary>
            /// Joins all scope columns plus Key, and SetDictionary uses it to reject two entries
            /// with the same scope and key in one save. Null parts become empty text, so CodeLang
            /// "pt", ModuloID 3, Key "Save" and everything else null gives "pt_3______Save".
            /// </summary>
            public string Identifier
            {
                get
                {
                    return $"{this.CodeLang}_{this.ModuloID}_{this.UnitID}_{this.UserID}_{this.EntID}_{this.ListagemID}_{this.ListagemPath}_{this.Key}";
                }
            }

            private string _UnitID { get; set; }
            public string UnitID
            {
                get { return _UnitID; }
                set
                {
                    if (_UnitID != value)
                    {
                        _IsUpdated = true;
                    }
                    _UnitID = value;
                }
            }

            private int? _UserID { get; set; }
            public int? UserID
            {
                get { return _UserID; }
                set
                {
                    if (_UserID != value)
                    {
                        _IsUpdated = true;
                    }
                    _UserID = value;
                }
            }

            private string _Key;
            public string Key
            {
                get { return _Key; }
                // The change check compares the untrimmed value. Assigning " Save" over a stored
                // "Save" therefore sets IsUpdated even though the stored key stays "Save".
                set
                {
                    if (_Key != value)
                    {
                        _IsUpdated = true;
                    }
                    _Key = Dictionary.ParseKey(value);
                }
            }

            private string _Value { get; set; }
            public string Value { 
                get { return _Value; }
                set {
                    if (_Value != value)
                    {
                        _IsUpdated = true;
                    }
                    // Value is trimmed by the same rule as keys, so leading or trailing colons,
                    // semicolons, underscores and whitespace are dropped from translations
                    // assigned here.
                    _Value = Dictionary.ParseKey(value);
                } }

            private string _CodeLang { get; set; }
            public string CodeLang
            {
                get { return _CodeLang; }
                set
                {
                    if (_CodeLang != value)
                    {
                        _IsUpdated = true;
                    }
                    _CodeLang = value;
                }
            }

            private int? _EntID { get; set; }
            public int? EntID
            {
                get { return _EntID; }
                set
                {
                    if (_EntID != value)
                    {
                        _IsUpdated = true;
                    }
                    _EntID = value;
                }
            }

            private int? _ModuloID { get; set; }
            public int? ModuloID
            {
                get { return _ModuloID; }
                set
                {
                    if (_ModuloID != value)
                    {
                        _IsUpdated = true;
                    }
                    _ModuloID = value;
                }
            }

            /// <summary>
            /// Unlike the other backing members this one is public. Assigning it directly skips the
            /// IsUpdated check in ListagemID.
            /// </summary>
            public int? _ListagemID { get; set; }
            public int? ListagemID
            {
                get { return _ListagemID; }
                set
                {
                    if (_ListagemID != value)
                    {
                        _IsUpdated = true;
                    }
                    _ListagemID = value;
                }
            }

            private string _ListagemPath { get; set; }
            public string ListagemPath
            {
                get { return _ListagemPath; }
                set
                {
                    if (_ListagemPath != value)
                    {
                        _IsUpdated = true;
                    }
                    _ListagemPath = value;
                }
            }

            private DateTime? _DataAlteracao { get; set; }
            public DateTime? DataAlteracao
            {
                get { return _DataAlteracao; }
                set {
                    if (_DataAlteracao != value)
                    {
                        _IsUpdated = true;
                    }

                    _DataAlteracao = value;
                }
            }

            private string _Origem { get; set; }
            public string Origem { 
                get { return _Origem; }
                set {
                    if (_Origem != value)
                    {
                        _IsUpdated = true;
                    }

                    _Origem = value;
                } }

            private bool _Sampling { get; set; }
            public bool Sampling
            {
                get { return _Sampling; }
                set
                {
                    if (_Sampling != value)
                    {
                        _IsUpdated = true;
                    }

                    _Sampling = value;
                }
            }

            /// <summary>
            /// Strips only leading and trailing ':', ';', '_', spaces, tabs, carriage returns and
            /// line feeds; inner characters stay. For example, "  :Menu_Save;\n" becomes
            /// "Menu_Save". Null and empty input are returned unchanged, and a key made only of
            /// these characters becomes empty.
            /// </summary>
            public static string ParseKey(string key)
            {
                if (!string.IsNullOrEmpty(key))
                    return key.Trim(new char[] { ':', ';', '_',' ', '\t', ' ', '\r', '\n', '\r', '\n' });
                else
                    return key;
            }
        }

        /// <summary>
        /// Selects the ID range an operation works on, through GetDictionaryModeFilter. Server
        /// covers IDs from 10000000 upward and Client covers those below.
        /// </summary>
        public enum EnumDictionaryMode
        {
            Client = 1,
            Server
        };

        /// <summary>
        /// Criteria for GetDictionaries, and which properties matter depends on LoadMode.
        /// Dictionary uses the scope fields, Sampling and ListagemEspecifica. Maintenance and Sync
        /// use CodeLang, ChangeDate and DictionaryMode. Keys applies in every mode, NoFilter
        /// included.
        /// </summary>
        public class Filter
        {
            /// <summary>
            /// Dictionary serves translations for one context. Maintenance and Sync list a whole ID
            /// range. NoFilter adds no condition except Keys.
            /// </summary>
            public enum EnumLoadMode
            {
                Dictionary = 1,
                Maintenance,
                Sync,
                NoFilter
            }

            // filtros
            public int? EntID { get; set; }
            /// <summary>
            /// Read only in Dictionary mode; when true, it restricts results to rows with Sampling
            /// = 1.
            /// </summary>
            public bool Sampling { get; set; }
            
            public int? ListagemID { get; set; }

            /// <summary>
            /// When true together with a ListagemID, rows without a ListagemID are no longer
            /// returned as fallbacks.
            /// </summary>
            public bool ListagemEspecifica { get; set; }
            public string CodeLang { get; set; }
            public List<string> Keys { get; set; } = new List<string>();
            /// <summary>
            /// In Maintenance and Sync, only rows with DataAlteracao on or after this date are
            /// returned; null returns all dates.
            /// </summary>
            public DateTime? ChangeDate { get; set; }
            public string UnitID { get; set; } = string.Empty;
            public int? UserID { get; set; } = 0;
            public EnumLoadMode LoadMode { get; set; } = EnumLoadMode.Dictionary;
            public EnumDictionaryMode DictionaryMode { get; set; } = EnumDictionaryMode.Client;
        }

        /// <summary>
        /// Name used for the dataset tables, the adapters and most of the hand-built SQL in this
        /// class.
        /// </summary>
        public const string NomeTabela = "Dictionaries";

        /// <summary>
        /// Returns every row of the table, with no scope, ID range or Excluido filter. Only Keys
        /// could narrow it, and none are given.
        /// </summary>
        public static List<Dictionary> GetFullDictionaries(string connectionString)
        {
            return GetDictionaries(connectionString, new Filter {
                LoadMode = Filter.EnumLoadMode.NoFilter
            });
        }

        /// <summary>
        /// Returns rows in the ID range taken from configuration, excluding those marked Excluido.
        /// CodeLang is left null, so every language is included.
        /// </summary>
        public static List<Dictionary> GetDictionariesToMaintenance(string connectionString)
        {
            return GetDictionaries(connectionString, new Filter
            {
                LoadMode = Filter.EnumLoadMode.Maintenance,
                DictionaryMode = GetDictionaryMode(connectionString)
            });
        }

        /// <summary>
        /// Returns rows for one translation context. A row with null scope columns matches any
        /// context, so generic and specific rows for the same key can come back together. Sampling
        /// is left false, so sampling rows are not filtered out.
        /// </summary>
        public static List<Dictionary> GetDictionariesToTranslate(string connectionString, int? userId, string unitId, int? entId, string codeLang, List<string> keys, int? listagemId, bool listagemEspecifica)
        {
            
            return GetDictionaries(connectionString, new Filter
            {
                LoadMode = Filter.EnumLoadMode.Dictionary,
                UserID = userId,
                UnitID = unitId,
                EntID = entId,
                CodeLang = codeLang,
                Keys = keys,
                ListagemID = listagemId,
                ListagemEspecifica = listagemEspecifica
            });
        }

        /// <summary>
        /// Returns Server-range rows in every language that changed on or after lastSync and have a
        /// non-empty Value, with Origem returned as null.
        /// </summary>
        public static List<Dictionary> GetDictionariesToSync(string connectionString, DateTime? lastSync)
        {
            return GetDictionaries(connectionString, new Filter
            {
                LoadMode = Filter.EnumLoadMode.Sync,
                DictionaryMode = EnumDictionaryMode.Server,
                CodeLang = null,
                ChangeDate = lastSync
            });
        }

        /// <summary>
        /// Builds one query: an inner SELECT over Dictionaries whose WHERE starts with 1=1, so each
        /// criterion can be appended as AND, wrapped in an outer SELECT. Every value goes in as a
        /// parameter except the ID range text. Any failure, whether from SQL or from mapping a row,
        /// is rethrown wrapped in BErrorException.
        /// </summary>
        public static List<Dictionary> GetDictionaries(string ConnectionString, Filter filter)
        {
            DataSet ds = new DataSet();
            try
            {
                object[] myParams = null;
                DBHelper.LimpaParametros(ref myParams);
                // All seven parameters are added whatever the mode, because each mode's SQL
                // references a different subset of them.
                DBHelper.AdicionaParametros(ref myParams, "@UnitID", SqlDbType.NVarChar, BUtils.ACNullableStr(filter.UnitID));
                DBHelper.AdicionaParametros(ref myParams, "@UserID", SqlDbType.Int, BUtils.ACNullableInt(filter.UserID));
                DBHelper.AdicionaParametros(ref myParams, "@EntId", SqlDbType.Int, BUtils.ACNullableInt(filter.EntID));
                DBHelper.AdicionaParametros(ref myParams, "@CodeLang", SqlDbType.VarChar, BUtils.ACNullableStr(filter.CodeLang));
                DBHelper.AdicionaParametros(ref myParams, "@DataAlteracao", SqlDbType.DateTime, BUtils.ACNullableDate(filter.ChangeDate));
                DBHelper.AdicionaParametros(ref myParams, "@ListagemID", SqlDbType.Int, BUtils.ACNullableInt(filter.ListagemID));
                DBHelper.AdicionaParametros(ref myParams, "@ListagemEspecifica", SqlDbType.Bit, filter.ListagemEspecifica);

                StringBuilder sb = new StringBuilder();
                sb.Append("SELECT ");
                sb.Append("  * ");
                sb.Append("FROM ");
                sb.Append("( ");
                sb.Append("  SELECT ");
                sb.Append("	    ID ");
                sb.Append("	    ,UnitID as UnitID ");
                sb.Append("	    ,UserID as UserID ");
                sb.Append("	    ,[Key] ");
                sb.Append("	    ,Value ");
                sb.Append("	    ,[CodeLang] ");
                sb.Append("	    ,[EntID] ");
                sb.Append("	    ,[ModuloID] ");
                sb.Append("	    ,[ListagemID] ");
                sb.Append("	    ,[ListagemPath] ");
                sb.Append("	    ,[DataAlteracao] ");
                sb.Append("	,[Sampling] ");

                // In Sync mode Origem is read as null, so the mapped entries carry a null Origem.
                if (filter.LoadMode == Filter.EnumLoadMode.Sync)
                    sb.Append("      ,[Origem] = null ");
                else
                    sb.Append("      ,[Origem] ");

                sb.Append("  FROM ");
                sb.Append("	    Dictionaries ");
                sb.Append("  WHERE ");
                sb.Append("      1=1  ");

                if (filter.LoadMode != Filter.EnumLoadMode.NoFilter)
                {
                    if (filter.LoadMode == Filter.EnumLoadMode.Dictionary)
                    {
                        // Each scope column matches when it equals the parameter, when the
                        // parameter is null (no filter on that column), or when the row's own
                        // value is null (an entry valid for every value). With @UnitID 'A', rows
                        // for 'A' and rows with null UnitID come back, but rows for 'B' do not.
                        sb.Append("	    AND ((UnitID = @UnitID or @UnitID is null) or UnitID is NULL) ");
                        sb.Append("	    AND ((UserID = @UserID or @UserID is null) or UserID IS NULL) ");
                        sb.Append("	    AND ((EntId = @EntId or @EntId is null) or EntId IS NULL) ");
                        if (filter.Sampling)
                        {
                            sb.Append("	AND (Sampling = 1) ");
                        }
                        // ListagemID works the same way, except that rows with null ListagemID are
                        // fallbacks only when @ListagemEspecifica is 0. With ListagemID 5 and
                        // ListagemEspecifica true, only rows with 5 are returned; with false, rows
                        // with 5 or null are returned.
                        sb.Append("	    AND ((ListagemID = @ListagemID or @ListagemID is null) or (ListagemID IS NULL AND @ListagemEspecifica = 0)) ");
                        sb.Append("	    and ((CodeLang = @CodeLang or @CodeLang is null) or CodeLang IS NULL) ");
                        // Entries with no translation yet (null or empty Value) are never served
                        // in this mode.
                        sb.Append("      AND ( [Value] is NOT NULL AND [Value] <> '' )");
                    }
                    else if (filter.LoadMode == Filter.EnumLoadMode.Maintenance || filter.LoadMode == Filter.EnumLoadMode.Sync)
                    {
                        // With @CodeLang set, rows of that language or with null CodeLang pass.
                        // With @CodeLang null, the second branch admits every row that has a
                        // language and the IS NULL test admits the rest, so all languages pass.
                        sb.Append("	    and ( ");
                        sb.Append("	        (CodeLang = @CodeLang or CodeLang IS NULL) ");
                        sb.Append("	        or (@CodeLang is null and CodeLang IS NOT NULL) ");
                        sb.Append("	    ) ");
                        sb.Append("      AND ( @DataAlteracao <= DataAlteracao or @DataAlteracao is NULL )");
                        // The ID range is inlined as text from GetDictionaryModeFilter. Rows with
                        // Excluido = 1 are skipped, and a null Excluido counts as not excluded.
                        sb.Append("      AND ( " + GetDictionaryModeFilter(filter.DictionaryMode) + " )");
                        sb.Append("      AND ISNULL(Excluido, 0 ) <> 1");

                        if (filter.LoadMode == Filter.EnumLoadMode.Sync)
                        {
                            sb.Append("      AND ( [Value] is NOT NULL AND [Value] <> '' )");
                        }
                    }
                }

                // Keys narrow any mode, NoFilter included, while a null or empty list adds no
                // condition. Each key is trimmed with ParseKey and gets its own parameter, so
                // three keys yield [Key] in(@Key_0, @Key_1, @Key_2).
                if (filter.Keys != null && filter.Keys.Any())
                {
                    List<string> keys = new List<string>();
                    sb.Append("	    AND [Key] in( ");

                    for (int i = 0; i <= filter.Keys.Count - 1; i++)
                    {
                        keys.Add("@Key_" + i);
                        DBHelper.AdicionaParametros(ref myParams, "@Key_" + i, SqlDbType.NVarChar, BUtils.ACNullableStr(Dictionary.ParseKey(filter.Keys[i])));

                    }

                    sb.Append(string.Join(", ", keys.ToArray()));
                    sb.Append("	    ) ");
                }
                        
                // The outer WHERE 1=1 adds no condition. OPTION (RECOMPILE) makes SQL Server
                // compile a plan on every execution using the actual parameter values, which suits
                // predicates of the form "column = @p or @p is null".
                sb.Append(") as T ");
                sb.Append("WHERE ");
                sb.Append("  1=1 ");

                sb.Append("  option (recompile) ");

                DBHelper.LogDebug(sb.ToString(), myParams);

                DBHelper.FillDataSet(ConnectionString, sb.ToString(), myParams, ds, "Table");

                // Maps each row, in table order, through the constructor, so every result has
                // IsUpdated false. UnitID goes through ACStr rather than a nullable conversion,
                // unlike the other text columns.
                return ds.Tables[0].Select().Select(CurrentRow => new Dictionary(
                    Convert.ToInt32(CurrentRow["ID"]),
                    BUtils.ACStr(CurrentRow["UnitID"]),
                    BUtils.ACIntNullable(CurrentRow["UserID"]),
                    BUtils.ACStrNullable(CurrentRow["Key"]),
                    BUtils.ACStrNullable(CurrentRow["CodeLang"]),
                    BUtils.ACIntNullable(CurrentRow["EntID"]),
                    BUtils.ACIntNullable(CurrentRow["ModuloID"]),
                    BUtils.ACIntNullable(CurrentRow["ListagemID"]),
                    BUtils.ACStrNullable(CurrentRow["ListagemPath"]),
                    BUtils.ACDateNullable(CurrentRow["DataAlteracao"]),
                    BUtils.ACStrNullable(CurrentRow["Value"]),
                    BUtils.ACStrNullable(CurrentRow["Origem"]),
                    BUtils.ACBool(CurrentRow["Sampling"]))).ToList();
            }
            catch (Exception ex)
            {
                throw new BErrorException(ex);
            }
        }

        /// <summary>
        /// Saves using the ID range from configuration and without deleting rows that are missing
        /// from the list.
        /// </summary>
        public static BError SetDictionariesManutencao(string ConnectionString, List<Dictionary> Dictionaries, List<int> ExistingIdsFromTransactionService)
        {
            return SetDictionaries(ConnectionString, Dictionaries, ExistingIdsFromTransactionService, GetDictionaryMode(ConnectionString), false);
        }

        /// <summary>
        /// Saves using the caller's ID range and prunes rows. When
        /// ExistingIdsFromTransactionService is given, rows not in it are deleted; otherwise rows
        /// whose IDs are absent from Dictionaries are deleted.
        /// </summary>
        public static BError SetDictionariesTarefaSincronizacao(string ConnectionString, List<Dictionary> Dictionaries, List<int> ExistingIdsFromTransactionService, EnumDictionaryMode dictionaryEditMode)
        {
            
            return SetDictionaries(ConnectionString, Dictionaries, ExistingIdsFromTransactionService, dictionaryEditMode, true);
        }

        /// <summary>
        /// Owns the connection and transaction around SetDictionary. It commits only when the
        /// returned BError has no errors and rolls back otherwise. On an exception it rolls back,
        /// if a transaction was started, and records the exception instead of throwing. The
        /// connection is closed in every case.
        /// </summary>
        public static BError SetDictionaries(string ConnectionString, List<Dictionary> Dictionaries, List<int> ExistingIdsFromTransactionService, EnumDictionaryMode dictionaryEditMode, bool apagaRegistosNaoEnviadosNaLista)
        {
            var myErr = new BError();

            SqlConnectionStringBuilder myConnectionString = new SqlConnectionStringBuilder(ConnectionString);
            // PersistSecurityInfo keeps credentials in the connection's ConnectionString after
            // Open. SetDictionary reads Transaction.Connection.ConnectionString to set up its
            // adapter and fill, and without this that string would lack the password for SQL
            // logins.
            myConnectionString.PersistSecurityInfo = true;

            SqlTransaction myTransaction = null;
            SqlConnection myConnection = null;

            try
            {
                
                myConnection = new SqlConnection(myConnectionString.ConnectionString);
                myConnection.Open();
                myTransaction = myConnection.BeginTransaction();

                // Validation errors returned by SetDictionary, such as duplicates, lead to a
                // rollback here rather than an exception.
                myErr.Merge(SetDictionary(myTransaction, Dictionaries, ExistingIdsFromTransactionService, dictionaryEditMode, apagaRegistosNaoEnviadosNaLista));

                if (!myErr.HasErrors())
                    myTransaction.Commit();
                else
                    myTransaction.Rollback();


            }
            catch (Exception ex)
            {
                myTransaction?.Rollback();
                myErr.SetError(ex);
            }
            finally
            {
                myConnection?.Close();
            }

            return myErr;
        }

        /// <summary>
        /// Applies a list of entries to one ID range through a DataSet and SqlDataAdapter. It loads
        /// every row of the range, optionally deletes rows that are not kept, inserts or updates
        /// one row per entry, then sends all changes in one Update on the given transaction.
        /// Nothing is written when duplicates are found.
        /// </summary>
        public static BError SetDictionary(SqlTransaction Transaction, List<Dictionary> Dictionaries, List<int> idsToMaintain, EnumDictionaryMode dictionaryEditMode, bool apagaRegistosNaoEnviadosNaLista)
        {
            var myErr = new BError();

            //verificar repetidos
            var repetidas = Dictionaries
                .GroupBy(dic => dic.Identifier)
                .Where(id => id.Count() > 1)
                .Select(id => id.Key)
                .ToList();

            // Two entries with the same Identifier are a validation error. Each duplicated
            // Identifier is added as its own message, and the method returns before loading
            // anything.
            if (repetidas != null && repetidas.Any())
            {
                myErr.SetError("Existem valores repetidos.", BError.enumErrorType.Validate);
                repetidas.ForEach(key =>
                {
                    myErr.SetError($"'{key}'", BError.enumErrorType.Validate);
                });
            }

            if (!myErr.HasErrors())
            {

                var myData = new DataSet();
                var myDataAdapters = new Dictionary<string, SqlDataAdapter>();

                var myTableName = NomeTabela;

                // Registers the adapter for the Dictionaries table that performs the final Update.
                // The fill below loads only rows in the chosen ID range, so rows outside it are
                // never touched.
                DBHelper.SetDataAdapter(Transaction.Connection.ConnectionString, myDataAdapters, myData, myTableName);

                object[] myParams = null;
                DBHelper.LimpaParametros(ref myParams);
                DBHelper.FillDataSet(Transaction.Connection.ConnectionString, "select * from " + NomeTabela + " where " + GetDictionaryModeFilter(dictionaryEditMode), myParams, myData, myTableName);

                // Pruning only marks rows Deleted in the DataSet; the final Update removes them
                // from the database. When idsToMaintain is given, it alone decides which rows
                // survive and the incoming list's IDs are not consulted. When it is null, every
                // loaded row whose ID is not among the entries is deleted, so an empty list
                // deletes the whole range.
                if (apagaRegistosNaoEnviadosNaLista)
                {
                    var idList = new HashSet<int>(Dictionaries.Select(p => p.ID));
                    var idsMaintainSet = idsToMaintain != null ? new HashSet<int>(idsToMaintain) : null;
                    var rows = myData.Tables[myTableName].Select();
                    for (var i = 0; i < rows.Length; ++i)
                    {
                        DataRow row = rows[i];
                        int id = Convert.ToInt32(row["ID"]);
                        if (idsMaintainSet == null && !idList.Contains(id))
                        {
                            row.Delete();
                        }
                        else if (idsMaintainSet != null && !idsMaintainSet.Contains(id))
                        {
                            row.Delete();
                        }
                    }
                }

                // Computes the next free ID in the range as max + 1, or 1 when the range is empty.
                // UPDLOCK with HOLDLOCK keeps the range locked until the transaction ends, so a
                // concurrent save of the same range waits instead of reading the same maximum.
                // With a maximum of 120, new entries get 121, 122 and so on.
                int maxID = BUtils.ACInt(DBHelper.ExecuteScalar(
                    Transaction,
                    String.Format("select isnull(max(ID), 0)+1 from " + myTableName + " with (updlock, holdlock) where " + GetDictionaryModeFilter(dictionaryEditMode)),
                    myParams));

                // One server timestamp, shared by every changed entry in this save.
                DateTime updateDate = GetDataBD(Transaction);

                Dictionaries.ForEach(p =>
                {
                    // Entries with a null or empty Key or Value are skipped silently and are
                    // neither inserted nor updated. Their IDs still count when pruning by the
                    // list's IDs.
                    if (!String.IsNullOrEmpty(p.Value) && !String.IsNullOrEmpty(p.Key))
                    {
                        string myFilter = $"ID={p.ID}";

                        // CurrentRows excludes rows deleted by the pruning above. An entry is new
                        // when its ID is 0 or no current row has its ID. A non-zero ID that is not
                        // found keeps that ID; only ID 0 takes the next number from maxID.
                        var novaEntrada = p.ID == 0 || myData.Tables[0].Select(myFilter, string.Empty, DataViewRowState.CurrentRows).Length == 0;
                        DataRow myRow = null;
                        if (novaEntrada)
                        {
                            myRow = myData.Tables[myTableName].NewRow();

                            if (p.ID == 0)
                            {
                                myRow["ID"] = maxID;
                                maxID++;
                            }
                            else
                            {
                                myRow["ID"] = p.ID;
                            }
                        }
                        else
                        {
                            myRow = myData.Tables[myTableName].Select(myFilter, string.Empty, DataViewRowState.CurrentRows)[0];
                        }

                        myRow["UnitID"] = BUtils.ACNullableStr(p.UnitID);
                        myRow["UserID"] = BUtils.ACNullableInt(p.UserID);
                        myRow["Key"] = Dictionary.ParseKey(BUtils.ACNullableStr(p.Key).ToString());
                        myRow["CodeLang"] = BUtils.ACNullableStr(p.CodeLang);
                        myRow["EntID"] = BUtils.ACNullableInt(p.EntID);
                        myRow["ModuloID"] = BUtils.ACNullableInt(p.ModuloID);
                        myRow["ListagemID"] = BUtils.ACNullableInt(p.ListagemID);
                        myRow["ListagemPath"] = BUtils.ACNullableStr(p.ListagemPath);
                        myRow["Origem"] = BUtils.ACNullableStr(p.Origem);
                        myRow["Sampling"] = p.Sampling;

                        // DataAlteracao changes only for entries whose setters changed something
                        // after construction. Entries built straight from GetDictionaries keep the
                        // stored date, and an unflagged new row gets no date here.
                        if (p.IsUpdated)
                        {
                            // Atualizar o campo sempre que exista algo alterado no Dictionary
                            myRow["DataAlteracao"] = updateDate;
                        }

                        myRow["Value"] = BUtils.ACNullableStr(p.Value);
                        

                        if (novaEntrada)
                        {
                            myData.Tables[myTableName].Rows.Add(myRow);
                        }
                        else
                        {
                            myData.Tables[myTableName].Select(myFilter,
                                    string.Empty, DataViewRowState.CurrentRows)[0].ItemArray = myRow.ItemArray;
                        }
                    }
                });

                
                // GetChanges returns only added, modified and deleted rows, or null when there are
                // none, in which case no Update runs.
                var myDataChanges = myData.GetChanges();

                // Every adapter is bound to the caller's transaction before Update, so the writes
                // commit or roll back with it. Only the Dictionaries adapter is then used.
                myDataAdapters.Keys.ToList().ForEach(k =>
                {
                    SqlDataAdapter dataAdapter = myDataAdapters[k];
                    DBHelper.SetDataAdapterTransaction(ref dataAdapter, ref Transaction);
                });

                if (myDataChanges != null)
                    myDataAdapters[myTableName].Update(myDataChanges);
            }
            return myErr;
        }

        /// <summary>
        /// Turns the mode into a WHERE fragment on ID, split at 10000000: Server covers 10000000
        /// and above, Client everything below. It is pasted into SQL text rather than passed as a
        /// parameter.
        /// </summary>
        private static string GetDictionaryModeFilter(EnumDictionaryMode dictionaryMode)
        {
            return dictionaryMode == EnumDictionaryMode.Server
                ? "ID >= 10000000"
                : "ID < 10000000";
        }

        /// <summary>
        /// Reads the DictionaryMode key of the Dictionary configuration section. Only the exact
        /// text "S" selects Server; anything else, lowercase "s" included, gives Client.
        /// </summary>
        public static EnumDictionaryMode GetDictionaryMode(string connectionString)
        {
            if (BUtils.ACStr(Lanletia.Shared.Libraries.Configurations.GetValorChave(connectionString, "Dictionary", "DictionaryMode")).Equals("S"))
            {
                return EnumDictionaryMode.Server;
            }
            else
            {
                return EnumDictionaryMode.Client;
            }
        }

        /// <summary>
        /// Returns the database server's current time (GETDATE) on the transaction's connection, so
        /// timestamps follow the server clock rather than the application host.
        /// </summary>
        public static DateTime GetDataBD(SqlTransaction Transaction)
        {
            var mySql = new StringBuilder();
            mySql.Append("select ");
            mySql.Append(" getdate() ");

            return Convert.ToDateTime(DBHelper.ExecuteScalar(Transaction, mySql.ToString()));
        }

        /// <summary>
        /// Opens a connection and transaction for the private overload, and a failed Open is
        /// recorded in the returned BError. An exception during the insert pass is rolled back and
        /// sent to BError.LogSystemError but is not added to the returned BError, so in that case
        /// the caller sees no error.
        /// </summary>
        public static BError SetDictionaryWithoutTranslation(string conexao,
        List<Dictionary> Dictionaries)
        {
            var myErr = new BError();
            // ler a string de ligação
            var connectionStringBuilder = new SqlConnectionStringBuilder(conexao);
            connectionStringBuilder.PersistSecurityInfo = true;
            //Abre a conecão

            using (var connection = new SqlConnection(connectionStringBuilder.ConnectionString))
            {
                try
                {
                    //abre a conecão à base de dados                
                    connection.Open();
                }
                catch (Exception ex)
                {
                    myErr.SetError(ex);
                }
                if (!myErr.HasErrors())
                {
                    using (var myTransaction = connection.BeginTransaction())
                    {
                        try
                        {
                            myErr.Merge(SetDictionaryWithoutTranslation(myTransaction,
                                 Dictionaries));
                            if (!myErr.HasErrors())
                                myTransaction.Commit();
                            else
                                myTransaction.Rollback();
                        }
                        catch (Exception ex)
                        {
                            myTransaction.Rollback();
                            BError.LogSystemError(ex);
                        }
                        finally
                        {
                            connection.Close();
                        }
                    }
                }
            }
            return myErr;
        }
        
        /// <summary>
        /// Registers keys that have no translation yet. For each entry it inserts a row with an
        /// empty Value, unless that language already has the text as a Key or as a Value. The
        /// returned BError is never filled here; an exception propagates to the caller and stops
        /// the remaining entries.
        /// </summary>
        private static BError SetDictionaryWithoutTranslation(SqlTransaction Transaction, List<Dictionary> Dictionaries)
        {
            var myErr = new BError();
            if (Dictionaries != null && Dictionaries.Any())
            {
                Dictionaries.ForEach(dict =>
                {
                    
                    // An Origem of "sampling", in any case and with surrounding spaces, forces
                    // Sampling on before the parameters are built. This also sets the entry's
                    // IsUpdated.
                    if (!string.IsNullOrEmpty(dict.Origem) && dict.Origem.Trim().Equals("sampling", StringComparison.CurrentCultureIgnoreCase))
                        dict.Sampling = true;

                    // ler parametros
                    object[] myParams = null;
                    DBHelper.LimpaParametros(ref myParams);
                    DBHelper.AdicionaParametros(ref myParams, "@CodeLang", SqlDbType.VarChar, BUtils.ACStr(dict.CodeLang));
                    DBHelper.AdicionaParametros(ref myParams, "@Key", SqlDbType.VarChar, BUtils.ACStr(Dictionary.ParseKey(dict.Key)));
                    DBHelper.AdicionaParametros(ref myParams, "@Origem", SqlDbType.VarChar, BUtils.ACNullableStr(dict.Origem));
                    DBHelper.AdicionaParametros(ref myParams, "@ListagemID", SqlDbType.Int, BUtils.ACNullableInt(dict.ListagemID));
                    DBHelper.AdicionaParametros(ref myParams, "@Sampling", SqlDbType.Bit, dict.Sampling);

                    // ler query
                    var mySql = new StringBuilder();
                    // This update of every empresa row writes no new values but takes exclusive
                    // locks on those rows until the transaction ends. As a result, concurrent runs
                    // of this statement wait on each other before the existence check and the
                    // max(ID) read below.
                    mySql.AppendLine("UPDATE empresa ");
                    mySql.AppendLine("SET Nome = Nome; ");
                    mySql.AppendLine(" ");
                    // The key is matched case-sensitively against Key or Value in the same
                    // language. AND binds tighter than OR, so the Excluido test applies only to
                    // the Value branch, and a Key match on an excluded row still prevents the
                    // insert.
                    mySql.AppendLine("IF NOT EXISTS ( ");
                    mySql.AppendLine("		SELECT 1 ");
                    mySql.AppendLine("		FROM Dictionaries ");
                    mySql.AppendLine("		WHERE ( ");
                    mySql.AppendLine("				CodeLang = @CodeLang ");
                    mySql.AppendLine("				AND [Key] = @Key COLLATE Latin1_General_CS_AS ");
                    mySql.AppendLine("				) ");
                    mySql.AppendLine("			OR ( ");
                    mySql.AppendLine("				[Value] = @Key COLLATE Latin1_General_CS_AS ");
                    mySql.AppendLine("				AND CodeLang = @CodeLang ");
                    mySql.AppendLine("				) ");
                    mySql.AppendLine("AND ISNULL(Excluido, 0 ) <> 1");
                    mySql.AppendLine("		) ");
                    mySql.AppendLine("BEGIN ");
                    mySql.AppendLine("	INSERT INTO dictionaries ( ");
                    mySql.AppendLine("		ID ");
                    mySql.AppendLine("		,[Key] ");
                    mySql.AppendLine("		,[Value] ");
                    mySql.AppendLine("		,CodeLang ");
                    mySql.AppendLine("		,ListagemID ");
                    mySql.AppendLine("	,Origem ");
                    mySql.AppendLine("	,Sampling ");
                    mySql.AppendLine("		) ");
                    mySql.AppendLine("	VALUES ( ");
                    mySql.AppendLine("		( ");
                    // The new ID is max(ID)+1 over the whole table, with no ID range filter, so it
                    // comes after the highest ID of either range.
                    mySql.AppendLine("			SELECT max(ID) + 1 ");
                    mySql.AppendLine("			FROM dictionaries ");
                    mySql.AppendLine("			) ");
                    mySql.AppendLine("		,@Key ");
                    // Value is stored empty, so GetDictionaries in Dictionary and Sync modes
                    // ignores these rows until a translation is set.
                    mySql.AppendLine("		,'' ");
                    mySql.AppendLine("		,@CodeLang ");
                    mySql.AppendLine("		,@ListagemID ");
                    mySql.AppendLine("	,@Origem ");
                    mySql.AppendLine("	,@Sampling ");
                    mySql.AppendLine("		) ");
                    mySql.AppendLine("END ");

                    // executar query
                    DBHelper.ExecuteUpdate(Transaction, mySql.ToString(), myParams);

                });
            }
            return myErr;
        }

        /// <summary>
        /// Same transaction wrapper as SetDictionaries, around the overload that saves entries by
        /// ID without pruning or duplicate checks.
        /// </summary>
        public static BError SetEntradasDicionario(string conexao, int utilizadorId,
        List<Dictionary> dicionarios, EnumDictionaryMode modoDicionario)
        {
            var myErr = new BError();
            // ler a string de ligação
            var myConnectionString = new SqlConnectionStringBuilder(conexao)
            {
                PersistSecurityInfo = true
            };

            SqlTransaction myTransaction = null;
            SqlConnection myConnection = null;
            try
            {
                // Abre conexão
                myConnection = new SqlConnection(myConnectionString.ConnectionString);
                myConnection.Open();
                //Abre transacção
                myTransaction = myConnection.BeginTransaction();

                myErr.Merge(
                    SetEntradasDicionario(myTransaction, utilizadorId, dicionarios, modoDicionario));

                if (!myErr.HasErrors())
                    myTransaction.Commit();
                else
                    myTransaction.Rollback();
            }
            catch (Exception ex)
            {
                myTransaction?.Rollback();
                myErr.SetError(ex);
            }
            finally
            {
                myConnection?.Close();
                myTransaction = null;
            }
            return myErr;
        }

        /// <summary>
        /// Inserts or updates each entry by ID through a DataSet, loading only the rows whose IDs
        /// appear in the list. An entry with ID 0 gets a new ID, which is written back onto the
        /// entry object so the caller can read it afterwards. Any exception is recorded in the
        /// returned BError rather than thrown.
        /// </summary>
        public static BError SetEntradasDicionario(SqlTransaction transacao, int utilizadorId,
            List<Dictionary> dicionarios, EnumDictionaryMode modoDicionario)
        {
            BError err = new BError();
            try
            {
                if (dicionarios != null && dicionarios.Count > 0 && !err.HasErrors())
                {

                    // IDs are quoted and de-duplicated for the IN list; for example, IDs 5, 5 and
                    // 0 give ID in ('5', '0').
                    var ids = dicionarios.Select(s => string.Format("'{0}'", s.ID)).Distinct().ToList();

                    DataSet dsDicionarios = new DataSet();
                    var dataAdapters = new Dictionary<string, SqlDataAdapter>();
                    DBHelper.SetDataAdapter(transacao.Connection.ConnectionString, dataAdapters, dsDicionarios, NomeTabela);

                    object[] param = null;
                    DBHelper.LimpaParametros(ref param);
                    DBHelper.FillDataSet(transacao.Connection.ConnectionString,
                        string.Format("select * from {0} where ID in ({1})", NomeTabela, string.Join(", ", ids)),
                         param, dsDicionarios, NomeTabela);

                    // Reads the current maximum numeric ID in the range, without +1 and without
                    // lock hints; the loop increments it before each use. IsNumeric limits the
                    // conversion to numeric-looking IDs.
                    int maxID = BUtils.ACInt(DBHelper.ExecuteScalar(transacao,
                        string.Format("Select isnull(max(convert(numeric, ID)), 0) from {0} where IsNumeric(ID)= 1 and {1} ", NomeTabela, GetDictionaryModeFilter(modoDicionario)),
                        param));

                    foreach (var entradaDicionario in dicionarios)
                    {
                        // An entry is new when its ID is 0 or no loaded row has that ID. maxID
                        // advances for every new entry, including one that keeps its own non-zero
                        // ID. With a maximum of 120 and entries with IDs 0, 900 and 0, the IDs
                        // assigned are 121 and 123.
                        bool novoDicionario = (entradaDicionario.ID == 0)
                            || !dsDicionarios.Tables[0].Select(string.Format("ID = {0}", entradaDicionario.ID)).Any();
                        DataRow drDictionary = null;
                        if (novoDicionario)
                        {
                            maxID++;
                            drDictionary = dsDicionarios.Tables[NomeTabela].NewRow();

                            if (entradaDicionario.ID == 0)
                            {
                                drDictionary["ID"] = maxID;
                                entradaDicionario.ID = BUtils.ACInt(drDictionary["ID"]);
                            }
                            else
                            {
                                drDictionary["ID"] = entradaDicionario.ID;
                            }
                        }
                        else
                            drDictionary = dsDicionarios.Tables[NomeTabela].Select(string.Format("ID = {0}", entradaDicionario.ID)).First();

                        // Unlike SetDictionary, every entry is written whatever its Key or Value.
                        // DataAlteracao is copied from the entry rather than stamped with the
                        // server time.
                        drDictionary["ID"] = entradaDicionario.ID;
                        drDictionary["UnitID"] = BUtils.ACNullableStr(entradaDicionario.UnitID);
                        drDictionary["Key"] = BUtils.ACNullableStr(entradaDicionario.Key);
                        drDictionary["Value"] = BUtils.ACNullableStr(entradaDicionario.Value);
                        drDictionary["CodeLang"] = BUtils.ACNullableStr(entradaDicionario.CodeLang);
                        drDictionary["EntID"] = BUtils.ACNullableInt(entradaDicionario.EntID);
                        drDictionary["ModuloID"] = BUtils.ACNullableInt(entradaDicionario.ModuloID);
                        drDictionary["ListagemID"] = BUtils.ACNullableInt(entradaDicionario.ListagemID);
                        drDictionary["ListagemPath"] = BUtils.ACNullableStr(entradaDicionario.ListagemPath);
                        drDictionary["DataAlteracao"] = BUtils.ACNullableDate(entradaDicionario.DataAlteracao);
                        drDictionary["Origem"] = BUtils.ACNullableStr(entradaDicionario.Origem);
                        drDictionary["Sampling"] = entradaDicionario.Sampling;
                        
                        if (novoDicionario)
                        {
                            dsDicionarios.Tables[NomeTabela].Rows.Add(drDictionary);
                        }
                        else
                        {
                            dsDicionarios.Tables[NomeTabela]
                                .Select(string.Format("ID = {0}", entradaDicionario.ID)).First().ItemArray = drDictionary.ItemArray;
                        }

                        // With exactly one entry, the BError carries its ID and a Created or
                        // Edited result. With several entries, a single EditedRecord result is set
                        // after the update.
                        if (dicionarios != null && dicionarios.Count == 1)
                        {
                            err.SetID(entradaDicionario.ID.ToString());

                            if (novoDicionario)
                            {
                                err.SetSuccess(BError.enumOperSuccess.CreatedRecord, entradaDicionario.ID);
                            }
                            else
                            {
                                err.SetSuccess(BError.enumOperSuccess.EditedRecord, entradaDicionario.ID);
                            }
                        }
                    }

                    if (!err.HasErrors())
                    {
                        // Each adapter is bound to the caller's transaction and then given the
                        // same change set, so every table in the DataSet is written within that
                        // transaction.
                        dataAdapters.Keys.ToList().ForEach(chave =>
                        {
                            SqlDataAdapter dataAdapter = new SqlDataAdapter();
                            dataAdapters.TryGetValue(chave, out dataAdapter);
                            DBHelper.SetDataAdapterTransaction(ref dataAdapter, ref transacao);
                        });

                        DataSet dsChanges;
                        dsChanges = dsDicionarios.GetChanges();
                        foreach (string chave in dataAdapters.Keys)
                        {
                            dataAdapters[chave].Update(dsChanges);
                        }

                        if (err.HasErrors())
                        {
                            return err;
                        }

                        if (dicionarios != null && dicionarios.Count != 1)
                            err.SetSuccess(BError.enumOperSuccess.EditedRecord);
                    }
                }
            }

            catch (Exception ex)
            {
                err.SetError(ex);
            }

            return err;
        }

        /// <summary>
        /// Transaction wrapper for the soft delete by key; if any key fails, every key's change is
        /// rolled back.
        /// </summary>
        public static BError SetDictionariesExcluded(string ConnectionString, List<string> keys)
        {
            var myErr = new BError();

            SqlConnectionStringBuilder myConnectionString = new SqlConnectionStringBuilder(ConnectionString);
            myConnectionString.PersistSecurityInfo = true;

            SqlTransaction myTransaction = null;
            SqlConnection myConnection = null;

            try
            {
                myConnection = new SqlConnection(myConnectionString.ConnectionString);
                myConnection.Open();
                myTransaction = myConnection.BeginTransaction();

                myErr.Merge(SetDictionariesExcluded(myTransaction, keys));

                if (!myErr.HasErrors())
                    myTransaction.Commit();
                else
                    myTransaction.Rollback();


            }
            catch (Exception ex)
            {
                myTransaction?.Rollback();
                myErr.SetError(ex);
            }
            finally
            {
                myConnection?.Close();
            }

            return myErr;
        }

        /// <summary>
        /// Marks rows as excluded rather than deleting them: every row with a matching key, in any
        /// language and either ID range, gets Excluido = 1. Each key runs in its own try, so a
        /// failing key is recorded and the rest still run. Keys are matched as given, without
        /// ParseKey. Maintenance and Sync loads skip these rows afterwards.
        /// </summary>
        public static BError SetDictionariesExcluded(SqlTransaction Transaction, List<string> keys)
        {
            var myErr = new BError();

            if (keys != null && keys.Any())
            {
                keys.ForEach(key =>
                {
                    try{
                        object[] myParams = null;
                        DBHelper.LimpaParametros(ref myParams);
                        DBHelper.AdicionaParametros(ref myParams, "@key", SqlDbType.VarChar, BUtils.ACStr(key));

                        var mySql = new StringBuilder();
                        mySql.AppendLine("Update Dictionaries set Excluido = 1 where [key] = @key");
                        DBHelper.ExecuteUpdate(Transaction, mySql.ToString(), myParams);
                    }
                    catch (Exception ex)
                    {
                        myErr.SetError(ex);
                    }
                });
            }

            return myErr;
        }
        
        /// <summary>
        /// Transaction wrapper for physically removing one row by ID.
        /// </summary>
        public static BError DeleteDictionary(string conexao, int id)
        {
            var myErr = new BError();

            SqlConnectionStringBuilder myConnectionString = new SqlConnectionStringBuilder(conexao);
            myConnectionString.PersistSecurityInfo = true;

            SqlTransaction myTransaction = null;
            SqlConnection myConnection = null;

            try
            {
                myConnection = new SqlConnection(myConnectionString.ConnectionString);
                myConnection.Open();
                myTransaction = myConnection.BeginTransaction();

                myErr.Merge(DeleteDictionary(myTransaction, id));

                if (!myErr.HasErrors())
                    myTransaction.Commit();
                else
                    myTransaction.Rollback();


            }
            catch (Exception ex)
            {
                myTransaction?.Rollback();
                myErr.SetError(ex);
            }
            finally
            {
                myConnection?.Close();
                myTransaction = null;
            }

            return myErr;
        }

        /// <summary>
        /// Physically deletes the row with the given ID, whichever range it is in. If no row
        /// exists, there are no changes, no Update runs, and the returned BError carries neither an
        /// error nor a success.
        /// </summary>
        static BError DeleteDictionary(SqlTransaction transacao, int id)
        {

            BError err = new BError();
            DataSet dsDik;
            var dataAdapters = new Dictionary<string, SqlDataAdapter>();

            object[] param = null;
            DBHelper.LimpaParametros(ref param);
            DBHelper.AdicionaParametros(ref param, "@Id", SqlDbType.Int, id);


            if (err.HasNoErrors)
            {
                dsDik = new DataSet();
                dataAdapters = new Dictionary<string, SqlDataAdapter>();
                DBHelper.SetDataAdapter(transacao.Connection.ConnectionString, dataAdapters, dsDik, NomeTabela);
                DBHelper.FillDataSet(transacao.Connection.ConnectionString,
                    string.Format(@"select * from {0} where Id=@Id", NomeTabela), param, dsDik, NomeTabela);

                // Besides the Dictionaries row, every loaded row of any other table registered in
                // dataAdapters is deleted too.
                if (dsDik.Tables[NomeTabela].Rows.Count != 0)
                {
                    dsDik.Tables[NomeTabela].Rows[0].Delete();

                    dataAdapters.Keys.ToList().ForEach(k =>
                    {
                        if (k != NomeTabela)
                        {
                            dsDik.Tables[k].Select().ToList().ForEach(r =>
                            {
                                r.Delete();
                            });
                        }
                    });
                }

                dataAdapters.Keys.ToList().ForEach(chave =>
                {
                    SqlDataAdapter dataAdapter;
                    dataAdapters.TryGetValue(chave, out dataAdapter);
                    
                    DBHelper.SetDataAdapterTransaction(ref dataAdapter, ref transacao);
                });

                // Success and the ID are reported only when there was something to delete.
                DataSet dschanges = dsDik.GetChanges();
                if (dschanges != null)
                {
                    foreach (string chave in dataAdapters.Keys)
                    {
                        dataAdapters[chave].Update(dschanges);
                    }
                    if (err.HasErrors())
                    {
                        return err;
                    }

                    err.SetID(Convert.ToString(id));
                    err.SetSuccess(BError.enumOperSuccess.DeletedRecord, Convert.ToString(id));
                }
            }

            return err;
        }
    }
}
