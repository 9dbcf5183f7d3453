// Stand-in for SQL Server used for running and testing this code base: runs T-SQL on SQLite. ScriptDom parses each
// batch; statements are executed one by one (DECLARE incl. table variables/SET/SELECT @v = .. FROM (row by row)/IF/BEGIN..END/
// RAISERROR/RETURN/EXEC sp_executesql, XML @x.nodes('path') AS T(c) with c.value('xpath', 'type'),
// transactions) and each query is rewritten to SQLite by small text
// edits (Tx): TOP -> LIMIT, ISNULL -> COALESCE, + -> tsql_add (string or number at run time), CAST/CONVERT ->
// tsql_convert (styles 0/1/2/23/101-114/120/121/126), LEFT, GETDATE, DATEADD, N'..',
// dbo./db.dbo. prefixes, table hints, OPTION(..), COLLATE, [col] = expr aliases, @@IDENTITY/SCOPE_IDENTITY/@@ROWCOUNT,
// UPDATE alias .. FROM table alias, sys.objects, sys.dm_exec_describe_first_result_set, inline table functions; scalar
// functions from the schema run on the interpreter. Types come from the schema catalog (database/schema.sql) or from the values.
using System.Data;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

class SqlErr : Exception
{
    public readonly int Number, Class, State;
    public SqlErr(int number, int cls, int state, string msg) : base(msg) { Number = number; Class = cls; State = state; }
}
class ReturnSignal : Exception { public object Value; }

class SqlType
{
    public string Name = "int"; public int Len; public byte Prec = 18, Scale;
    /// <summary>
    /// A string or binary type written without a length gets 4000 here (text, ntext, image and xml
    /// get -1). SQL Server gives 1 in a declaration and 30 in CAST or CONVERT.
    /// </summary>
    public static SqlType Parse(string s)
    {
        s = s.Replace("[", "").Replace("]", "").Trim().ToLowerInvariant();
        if (s.StartsWith("dbo.") || s.StartsWith("sys.")) s = s[4..];
        var m = Regex.Match(s, @"^([a-z_0-9 ]+?)\s*(\(\s*(max|\d+)\s*(,\s*(\d+)\s*)?\))?$");
        var t = new SqlType { Name = m.Success ? m.Groups[1].Value.Trim() : s };
        t.Name = t.Name switch { "integer" => "int", "double precision" => "float", "sysname" => "nvarchar", "character varying" or "char varying" => "varchar", _ => t.Name };
        if (t.Name == "sysname") t.Len = 128;
        if (m.Success && m.Groups[3].Success)
        {
            int n = m.Groups[3].Value == "max" ? -1 : int.Parse(m.Groups[3].Value);
            if (t.Name is "decimal" or "numeric") { t.Prec = (byte)n; t.Scale = m.Groups[5].Success ? byte.Parse(m.Groups[5].Value) : (byte)0; }
            else if (t.Name is "float" && n <= 24) t.Name = "real";
            else t.Len = n;
        }
        else if (t.IsString || t.IsBinary) t.Len = t.Name is "text" or "ntext" or "image" or "xml" ? -1 : 4000;
        return t;
    }
    public bool IsString => Name is "char" or "varchar" or "nchar" or "nvarchar" or "text" or "ntext" or "xml";
    public bool IsBinary => Name is "binary" or "varbinary" or "image";
    public bool IsRowVersion => Name is "timestamp" or "rowversion";
    public bool IsDate => Name is "datetime" or "smalldatetime" or "date" or "datetime2" or "datetimeoffset" or "time";
    public bool IsInteger => Name is "int" or "bigint" or "smallint" or "tinyint" or "bit";
    public bool IsNumber => IsInteger || Name is "decimal" or "numeric" or "float" or "real" or "money" or "smallmoney";
    public int Tds => Name switch
    {
        "int" or "bigint" or "smallint" or "tinyint" => 0x26, "bit" => 0x68, "float" or "real" => 0x6D, "money" or "smallmoney" => 0x6E,
        "decimal" or "numeric" => 0x6A, "datetime" or "smalldatetime" => 0x6F, "date" => 0x28, "time" => 0x29,
        "datetime2" or "datetimeoffset" => 0x2A, "uniqueidentifier" => 0x24, "binary" or "varbinary" or "image" => 0xA5,
        "timestamp" or "rowversion" => 0xAD, _ => 0xE7
    };
    public int FixedLen => Name switch
    {
        "tinyint" => 1, "smallint" => 2, "int" => 4, "bigint" => 8, "real" => 4, "float" => 8, "bit" => 1,
        "money" or "smallmoney" => 8, "datetime" or "smalldatetime" => 8, "uniqueidentifier" => 16, _ => 0
    };
    public bool IsMax => Len < 0 || Len > (Tds == 0xE7 ? 4000 : 8000) || Name is "text" or "ntext" or "image" or "xml";
}

class ColDef { public string Name; public SqlType Type; public bool Nullable = true, Identity, Key; }
class TableDef
{
    public string Name; public bool View; public readonly List<ColDef> Cols = new();
    public ColDef Col(string n) => Cols.Find(c => string.Equals(c.Name, n, StringComparison.OrdinalIgnoreCase));
}
class Col { public string Name, BaseTable, BaseColumn; public SqlType Type, Guess; public bool Nullable = true, Identity, Expression, Key; }
class Var { public SqlType Type; public object Value; }
class TxEntry { public Session Owner; public string Sp, Name; public bool Committed, User, DirtyByOthers; }
class Routine { public string Name; public List<(string name, SqlType type, ScalarExpression def)> Pars = new(); public Tx Tx; public IList<TSqlStatement> Body; public SelectStatement Inline; }
class Ctx
{
    public Session S; public TdsWriter W; public bool InProc; public Tx Tx; public Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
}

static class Conv
{
    public const string DateFmt = "yyyy-MM-dd HH:mm:ss.fff";
    static readonly CultureInfo IC = CultureInfo.InvariantCulture;
    public static readonly Regex DatePattern = new(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$");
    public static Encoding Ansi => Encoding.GetEncoding(1252);
    /// <summary>Stored form of a date/time: snapped to SQL Server's 1/300 s datetime grid, so values read back compare equal.</summary>
    public static string Fmt(DateTime d)
    {
        // Every DateTime is snapped to the 1/300 s datetime grid and kept to milliseconds,
        // datetime2 and time included. SQL Server keeps datetime2 and time to 100 ns.
        double t = Math.Round((d - d.Date).TotalMilliseconds * 0.3);
        return d.Date.AddMilliseconds(Math.Round(t / 0.3)).ToString(DateFmt, IC);
    }
    static SqlErr Fail(object v, string type) => new(245, 16, 1, $"Conversion failed when converting the {(v is string ? "varchar" : "")} value '{ToStr(v)}' to data type {type}.");
    public static long ToLong(object v) => v switch
    {
        long l => l, int i => i, short s => s, byte b => b, bool b => b ? 1 : 0, double d => (long)d, float f => (long)f, decimal m => (long)m,
        string s => long.TryParse(s.Trim(), NumberStyles.Integer, IC, out var l) ? l : throw Fail(v, "int"),
        byte[] b => b.Aggregate(0L, (a, x) => a << 8 | x),
        _ => Convert.ToInt64(v, IC)
    };
    public static double ToDouble(object v) => v switch
    {
        double d => d, long l => l, string s => double.TryParse(s.Trim(), NumberStyles.Float, IC, out var d) ? d : throw Fail(v, "float"),
        _ => Convert.ToDouble(v, IC)
    };
    public static decimal ToDecimal(object v) => v switch
    {
        decimal m => m, long l => l, double d => (decimal)d, string s => decimal.TryParse(s.Trim(), NumberStyles.Float, IC, out var m) ? m : throw Fail(v, "numeric"),
        _ => Convert.ToDecimal(v, IC)
    };
    static readonly string[] DateFormats = { DateFmt, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF" };
    public static DateTime ToDate(object v)
    {
        switch (v)
        {
            case DateTime d: return d;
            case long l: return new DateTime(1900, 1, 1).AddDays(l);
            case double d: return new DateTime(1900, 1, 1).AddDays(d);
            case string s:
                s = s.Trim();
                if (DateTime.TryParseExact(s, DateFormats, IC, DateTimeStyles.AllowWhiteSpaces, out var r)) return r;
                if (DateTime.TryParse(s, IC, DateTimeStyles.AllowWhiteSpaces, out r)) return r;
                throw new SqlErr(241, 16, 1, "Conversion failed when converting date and/or time from character string.");
        }
        return Convert.ToDateTime(v, IC);
    }
    public static Guid ToGuid(object v) => v switch
    {
        Guid g => g, byte[] b when b.Length == 16 => new Guid(b),
        _ => Guid.TryParse(ToStr(v).Trim('{', '}', ' '), out var g) ? g : throw new SqlErr(8169, 16, 2, "Conversion failed when converting from a character string to uniqueidentifier.")
    };
    public static string ToStr(object v) => v switch
    {
        null or DBNull => null, string s => s, long l => l.ToString(IC), double d => d.ToString("R", IC), decimal m => m.ToString(IC),
        byte[] b => Ansi.GetString(b), DateTime d => Fmt(d), bool b => b ? "1" : "0", Guid g => g.ToString().ToUpperInvariant(),
        IFormattable f => f.ToString(null, IC), _ => v.ToString()
    };
    public static byte[] ToBytes(object v) => v switch
    {
        byte[] b => b, string s => Ansi.GetBytes(s), long l => BitConverter.GetBytes(l).Reverse().ToArray(), Guid g => g.ToByteArray(),
        _ => Ansi.GetBytes(ToStr(v))
    };
    /// <summary>A .NET value as stored in SQLite: integers, doubles, text (dates as yyyy-MM-dd HH:mm:ss.fff), blobs.</summary>
    public static object ToDb(object v) => v switch
    {
        null => DBNull.Value, bool b => b ? 1L : 0L, int i => (long)i, short s => (long)s, byte b => (long)b, decimal m => m == Math.Truncate(m) && Math.Abs(m) < long.MaxValue ? (object)(long)m : (double)m,
        float f => (double)f, DateTime d => Fmt(d), Guid g => g.ToString().ToUpperInvariant(), _ => v
    };
    public static bool IsNull(object v) => v == null || v is DBNull;
}

/// <summary>Collects text edits that turn a parsed T-SQL batch into SQLite statements.</summary>
class Tx : TSqlFragmentVisitor
{
    public readonly string Src; readonly Engine eng;
    readonly List<(int pos, int len, string text, int seq, int os, int oe)> edits = new(); int seq;
    public Tx(string src, Engine e) { Src = src; eng = e; }
    static int End(TSqlFragment f) => f.StartOffset + f.FragmentLength;
    void Ed(TSqlFragment owner, int pos, int len, string text) => edits.Add((pos, len, text, seq++, owner.StartOffset, End(owner)));
    public string Text(TSqlFragment f) => Src.Substring(f.StartOffset, f.FragmentLength);
    public string Render(TSqlFragment f) => Render(f.StartOffset, End(f));
    public string Render(int s, int e)
    {
        var sb = new StringBuilder(); int cur = s;
        foreach (var ed in edits.Where(x => x.os >= s && x.oe <= e && x.pos >= s && x.pos + x.len <= e).OrderBy(x => x.pos).ThenBy(x => x.len == 0 ? 0 : 1).ThenByDescending(x => x.len).ThenBy(x => x.seq))
        {
            if (ed.pos < cur) continue;
            sb.Append(Src, cur, ed.pos - cur).Append(ed.text); cur = ed.pos + ed.len;
        }
        return sb.Append(Src, cur, e - cur).ToString().TrimEnd().TrimEnd(';');
    }
    static bool Is(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

    public override void Visit(SchemaObjectName n)
    {
        if (n.BaseIdentifier == null || n.Identifiers.Count < 2) return;
        if (n.SchemaIdentifier != null && Is(n.SchemaIdentifier.Value, "sys")) Ed(n, n.StartOffset, n.FragmentLength, "sys_" + n.BaseIdentifier.Value);
        else Ed(n, n.StartOffset, n.BaseIdentifier.StartOffset - n.StartOffset, "");
    }
    public override void Visit(StringLiteral n) { if (n.IsNational) Ed(n, n.StartOffset, 1, ""); }
    public override void Visit(VariableReference n) { var l = n.Name.ToLowerInvariant(); if (l != n.Name) Ed(n, n.StartOffset, n.Name.Length, l); }
    public override void Visit(GlobalVariableExpression n)
    {
        // Only @@IDENTITY and @@ROWCOUNT are mapped. @@TRANCOUNT, @@ERROR, @@SPID and every other
        // global variable read as NULL here, where SQL Server gives their values.
        string r = n.Name.ToUpperInvariant() switch
        {
            "@@IDENTITY" => "@__identity", "@@ROWCOUNT" => "@__rowcount", _ => "NULL"
        };
        Ed(n, n.StartOffset, n.Name.Length, r);
    }
    public override void Visit(PrimaryExpression n)
    {
        // Only case sensitivity is kept: a collation name containing _CS or ending in _BIN
        // compares as BINARY, and any other as NOCASE. Accent, kana and width sensitivity are not
        // applied as SQL Server would.
        if (n.Collation != null) Ed(n, n.Collation.StartOffset, n.Collation.FragmentLength, n.Collation.Value.Contains("_CS", StringComparison.OrdinalIgnoreCase) || n.Collation.Value.EndsWith("_BIN", StringComparison.OrdinalIgnoreCase) ? "BINARY" : "NOCASE");
    }
    public override void Visit(ParameterlessCall n)
    {
        // CURRENT_USER, SESSION_USER, SYSTEM_USER and USER all give 'dbo' whoever is connected.
        // SQL Server gives the session's login or database user name.
        Ed(n, n.StartOffset, n.FragmentLength, n.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "getdate()" : "'dbo'");
    }
    public override void Visit(FunctionCall n)
    {
        var name = n.FunctionName.Value.ToUpperInvariant();
        // IDENT_CURRENT ignores its table argument and gives the session's last identity, like
        // SCOPE_IDENTITY. On SQL Server it gives the last identity made for that table by any
        // session.
        if (name is "SCOPE_IDENTITY" or "IDENT_CURRENT") { Ed(n, n.StartOffset, n.FragmentLength, "@__identity"); return; }
        if (name is "VALUE" && n.CallTarget is MultiPartIdentifierCallTarget xt && n.Parameters.Count == 2)
        {   // xml column .value('xpath', 'type') of a .nodes() row
            string Lit(ScalarExpression p) => p is StringLiteral sl ? "'" + sl.Value.Replace("'", "''") + "'" : Text(p);
            var target = string.Join(".", xt.MultiPartIdentifier.Identifiers.Select(i => "[" + i.Value + "]"));
            Ed(n, n.StartOffset, n.FragmentLength, $"tsql_xml_value({target}, {Lit(n.Parameters[0])}, {Lit(n.Parameters[1])})");
            return;
        }
        if (n.CallTarget != null) Ed(n, n.StartOffset, n.FunctionName.StartOffset - n.StartOffset, "");
        string rn = name switch { "ISNULL" => "COALESCE", "SUBSTRING" => "substr", _ => null };
        if (rn != null) Ed(n, n.FunctionName.StartOffset, n.FunctionName.FragmentLength, rn);
        if (name is "DATEADD" && n.Parameters.Count > 0 && n.Parameters[0] is ColumnReferenceExpression or IdentifierLiteral)
            Ed(n, n.Parameters[0].StartOffset, n.Parameters[0].FragmentLength, "'" + Text(n.Parameters[0]).Trim('[', ']') + "'");
    }
    public override void Visit(LeftFunctionCall n) => Ed(n, n.StartOffset, 4, "tsql_left");
    public override void Visit(ConvertCall n) => Ed(n, n.StartOffset, n.Parameter.StartOffset - n.StartOffset, $"tsql_convert('{Text(n.DataType).Replace("[", "").Replace("]", "")}', ");
    public override void Visit(CastCall n)
    {
        Ed(n, n.StartOffset, n.Parameter.StartOffset - n.StartOffset, $"tsql_convert('{Text(n.DataType).Replace("[", "").Replace("]", "")}', ");
        int pe = End(n.Parameter), close = n.ScriptTokenStream.Take(n.LastTokenIndex + 1).Select(t => t).Last(t => t.TokenType == TSqlTokenType.RightParenthesis).Offset;
        Ed(n, pe, close - pe, "");
    }
    public override void Visit(NamedTableReference n)
    {
        if (n.TableHints.Count == 0) return;
        int from = Math.Max(End(n.SchemaObject), n.Alias != null ? End(n.Alias) : 0);
        int to = n.TableHints.Max(h => End(h));
        var close = n.ScriptTokenStream.Skip(n.TableHints.Last().LastTokenIndex + 1).FirstOrDefault(t => t.TokenType == TSqlTokenType.RightParenthesis);
        if (close != null && close.Offset <= End(n)) to = close.Offset + 1;
        Ed(n, from, to - from, "");
    }
    public override void ExplicitVisit(BinaryExpression n)
    {
        base.ExplicitVisit(n);
        if (n.BinaryExpressionType is not (BinaryExpressionType.Add or BinaryExpressionType.Divide)) return;
        var add = n.BinaryExpressionType == BinaryExpressionType.Add;
        var plus = Enumerable.Range(n.FirstExpression.LastTokenIndex + 1, Math.Max(0, n.SecondExpression.FirstTokenIndex - n.FirstExpression.LastTokenIndex - 1))
            .Select(i => n.ScriptTokenStream[i]).FirstOrDefault(t => t.TokenType == (add ? TSqlTokenType.Plus : TSqlTokenType.Divide));
        if (plus == null) return;
        Ed(n, n.FirstExpression.StartOffset, 0, add ? "tsql_add(" : "tsql_div(");
        Ed(n, plus.Offset, 1, ",");
        Ed(n, End(n.SecondExpression), 0, ")");
    }
    /// <summary>
    /// TOP n becomes LIMIT n. PERCENT and WITH TIES are not applied, so TOP (10) PERCENT returns at
    /// most 10 rows rather than a tenth of them.
    /// </summary>
    public override void ExplicitVisit(QuerySpecification n)
    {
        base.ExplicitVisit(n);
        if (n.TopRowFilter == null) return;
        Ed(n, n.TopRowFilter.StartOffset, n.TopRowFilter.FragmentLength, "");
        Ed(n, End(n), 0, " LIMIT " + Render(n.TopRowFilter.Expression));
    }
    public override void ExplicitVisit(SelectScalarExpression n)
    {
        base.ExplicitVisit(n);
        if (n.ColumnName != null && n.Expression != null && n.ColumnName.StartOffset >= 0 && n.ColumnName.StartOffset < n.Expression.StartOffset)
        {
            Ed(n, n.ColumnName.StartOffset, n.Expression.StartOffset - n.ColumnName.StartOffset, "");
            Ed(n, End(n.Expression), 0, " AS " + Text(n.ColumnName));
        }
    }
    public override void ExplicitVisit(SelectSetVariable n)
    {
        base.ExplicitVisit(n);
        Ed(n, n.StartOffset, n.Expression.StartOffset - n.StartOffset, "");
    }
    public override void ExplicitVisit(SelectStatement n)
    {
        base.ExplicitVisit(n);
        if (n.OptimizerHints.Count == 0) return;
        var toks = n.ScriptTokenStream;
        int i = Enumerable.Range(n.FirstTokenIndex, n.LastTokenIndex - n.FirstTokenIndex + 1).Last(k => toks[k].TokenType == TSqlTokenType.Option);
        int j = Enumerable.Range(i, n.LastTokenIndex - i + 1).Last(k => toks[k].TokenType == TSqlTokenType.RightParenthesis);
        Ed(n, toks[i].Offset, toks[j].Offset + 1 - toks[i].Offset, "");
    }
    public override void ExplicitVisit(UpdateSpecification n)
    {
        base.ExplicitVisit(n);
        foreach (var c in n.SetClauses.OfType<AssignmentSetClause>())
            if (c.Column != null && c.Column.MultiPartIdentifier.Count > 1) Ed(c, c.Column.StartOffset, c.Column.FragmentLength, "[" + c.Column.MultiPartIdentifier.Identifiers.Last().Value + "]");
        if (n.FromClause == null || n.Target is not NamedTableReference t || t.SchemaObject.Identifiers.Count != 1) return;
        var alias = t.SchemaObject.BaseIdentifier.Value;
        if (n.FromClause.TableReferences.Count == 1 && n.FromClause.TableReferences[0] is NamedTableReference r
            && (Is(r.Alias?.Value, alias) || r.Alias == null && Is(r.SchemaObject.BaseIdentifier.Value, alias)))
        {
            Ed(n, t.StartOffset, t.FragmentLength, $"[{r.SchemaObject.BaseIdentifier.Value}] AS [{alias}]");
            Ed(n, n.FromClause.StartOffset, n.FromClause.FragmentLength, "");
        }
    }
    public readonly List<(int pos, int end, IList<ScalarExpression> args, int id)> Describes = new();
    /// <summary>@xml.nodes('xpath') AS T(c): materialised before the statement runs, one row per node (its XML) in temp.__nodesN.</summary>
    public readonly List<(int pos, int end, string var, ScalarExpression path, string col, int id)> Nodes = new();
    static int nodesCount;
    public override void ExplicitVisit(VariableMethodCallTableReference n)
    {
        base.ExplicitVisit(n);
        int id = Interlocked.Increment(ref nodesCount);
        var col = n.Columns.Count > 0 ? n.Columns[0].Value : "c";
        Nodes.Add((n.StartOffset, End(n), n.Variable.Name, n.Parameters[0], col, id));
        Ed(n, n.StartOffset, n.FragmentLength, $"temp.__nodes{id} AS [{n.Alias?.Value ?? "T"}]");
    }
    public override void ExplicitVisit(VariableTableReference n)
    {
        base.ExplicitVisit(n);
        Ed(n, n.Variable.StartOffset, n.Variable.FragmentLength, $"temp.[__tv_{n.Variable.Name.TrimStart('@')}]");
    }
    public override void ExplicitVisit(SchemaObjectFunctionTableReference n)
    {
        base.ExplicitVisit(n);
        if (Is(n.SchemaObject.BaseIdentifier.Value, "dm_exec_describe_first_result_set"))
        {
            Describes.Add((n.StartOffset, End(n), n.Parameters, Describes.Count));
            Ed(n, n.StartOffset, n.FragmentLength, $"temp.__describe{Describes.Count - 1} AS [{n.Alias?.Value ?? "d"}]");
            return;
        }
        if (!eng.Routines.TryGetValue(n.SchemaObject.BaseIdentifier.Value, out var fn) || fn.Inline == null) return;
        var body = fn.Tx.Render(fn.Inline);
        for (int i = 0; i < fn.Pars.Count; i++)
        {
            string arg = i < n.Parameters.Count ? Render(n.Parameters[i]) : fn.Pars[i].def != null ? fn.Tx.Render(fn.Pars[i].def) : "NULL";
            body = Regex.Replace(body, Regex.Escape(fn.Pars[i].name.ToLowerInvariant()) + @"(?![\w@#$])", "(" + arg.Replace("$", "$$") + ")");
        }
        Ed(n, n.StartOffset, n.FragmentLength, $"({body}) AS [{n.Alias?.Value ?? fn.Name}]");
    }
}

class Engine
{
    public readonly SqliteConnection Db;
    public readonly Dictionary<string, TableDef> Tables = new(StringComparer.OrdinalIgnoreCase);
    public readonly Dictionary<string, Routine> Routines = new(StringComparer.OrdinalIgnoreCase);
    readonly List<TxEntry> stack = new(); int spCounter;
    static long rowVersion = DateTime.UtcNow.Ticks / 10000;
    readonly Dictionary<string, (TSqlScript, Tx)> parsed = new();
    Ctx current;

    public Engine(string dbPath, string schemaPath)
    {
        bool fresh = dbPath == null || !File.Exists(dbPath);
        Db = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = dbPath ?? ":memory:" }.ToString());
        Db.Open();
        Functions();
        Exec("CREATE TEMP TABLE sys_objects (name TEXT COLLATE NOCASE, type TEXT, object_id INTEGER PRIMARY KEY)");
        if (schemaPath != null) LoadSchema(File.ReadAllText(schemaPath), fresh);
    }

    int Exec(string sql)
    {
        using var c = Db.CreateCommand(); c.CommandText = sql; return c.ExecuteNonQuery();
    }

    // ---------------------------------------------------------------- schema
    void LoadSchema(string text, bool fresh)
    {
        var ctx = new Ctx { S = new Session(null, this, 0), W = new TdsWriter() };
        current = ctx;
        foreach (var part in Regex.Split(text, @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
        {
            var (script, tx) = Parse(part, false);
            ctx.Tx = tx;
            foreach (var st in script.Batches.SelectMany(b => b.Statements))
            {
                switch (st)
                {
                    case CreateTableStatement ct: CreateTable(ct, tx); break;
                    case CreateViewStatement cv:
                        {
                            var name = cv.SchemaObjectName.BaseIdentifier.Value;
                            Exec($"CREATE VIEW IF NOT EXISTS [{name}] AS {tx.Render(cv.SelectStatement)}");
                            Tables[name] = new TableDef { Name = name, View = true };
                            Exec($"INSERT INTO sys_objects(name, type) VALUES ('{name}', 'V')");
                            break;
                        }
                    case CreateFunctionStatement cf: AddRoutine(cf.Name, cf.Parameters, cf.StatementList?.Statements, (cf.ReturnType as SelectFunctionReturnType)?.SelectStatement, tx); break;
                    case CreateIndexStatement ci:
                        // INCLUDE columns, sort direction and any WHERE filter are dropped. A
                        // filtered UNIQUE index therefore enforces uniqueness over every row here,
                        // where SQL Server checks only the rows matching the filter.
                        Exec($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX IF NOT EXISTS [{ci.Name.Value}] ON [{ci.OnName.BaseIdentifier.Value}] ({string.Join(", ", ci.Columns.Select(c => "[" + c.Column.MultiPartIdentifier.Identifiers.Last().Value + "]"))})");
                        break;
                    default:
                        if (fresh && st is InsertStatement or UpdateStatement or DeleteStatement or DeclareVariableStatement or SetVariableStatement or IfStatement)
                            Run(ctx, st);
                        break;
                }
            }
        }
        current = null;
    }

    void AddRoutine(SchemaObjectName name, IList<ProcedureParameter> pars, IList<TSqlStatement> body, SelectStatement inline, Tx tx)
    {
        var r = new Routine { Name = name.BaseIdentifier.Value, Tx = tx, Body = body, Inline = inline };
        foreach (var p in pars) r.Pars.Add((p.VariableName.Value, SqlType.Parse(tx.Text(p.DataType)), p.Value));
        Routines[r.Name] = r;
        // An inline table-valued function is also listed with type 'FN'. SQL Server lists it as
        // 'IF'.
        Exec($"INSERT INTO sys_objects(name, type) VALUES ('{r.Name}', 'FN')");
        if (inline == null && body != null)
            Db.CreateFunction(r.Name.ToLowerInvariant(), (object[] args) => Conv.ToDb(CallScalar(r, args)), false);
    }

    object CallScalar(Routine r, object[] args)
    {
        var outer = current;
        var ctx = new Ctx { S = outer?.S ?? new Session(null, this, 0), W = new TdsWriter(), InProc = true, Tx = r.Tx };
        for (int i = 0; i < r.Pars.Count; i++)
            ctx.Vars[r.Pars[i].name] = new Var { Type = r.Pars[i].type, Value = Coerce(i < args.Length ? args[i] : null, r.Pars[i].type) };
        try { current = ctx; RunList(ctx, r.Body); return null; }
        catch (ReturnSignal rs) { return rs.Value; }
        finally { current = outer; }
    }

    void CreateTable(CreateTableStatement ct, Tx tx)
    {
        var name = ct.SchemaObjectName.BaseIdentifier.Value;
        var td = new TableDef { Name = name };
        var pk = new List<string>();
        foreach (var con in ct.Definition.TableConstraints.OfType<UniqueConstraintDefinition>().Where(u => u.IsPrimaryKey))
            pk.AddRange(con.Columns.Select(c => c.Column.MultiPartIdentifier.Identifiers.Last().Value));
        var defaults = new Dictionary<ColDef, string>();
        foreach (var cd in ct.Definition.ColumnDefinitions)
        {
            var col = new ColDef { Name = cd.ColumnIdentifier.Value, Type = cd.DataType == null ? SqlType.Parse("int") : SqlType.Parse(tx.Text(cd.DataType)), Identity = cd.IdentityOptions != null };
            foreach (var c in cd.Constraints)
            {
                if (c is NullableConstraintDefinition n) col.Nullable = n.Nullable;
                if (c is UniqueConstraintDefinition u && u.IsPrimaryKey) pk.Add(col.Name);
            }
            if (cd.DefaultConstraint != null) defaults[col] = tx.Render(cd.DefaultConstraint.Expression);
            td.Cols.Add(col);
        }
        foreach (var k in pk) { var c = td.Col(k); c.Key = true; c.Nullable = false; }
        // IDENTITY seed and increment are not read: values start at 1 and step by 1 via
        // AUTOINCREMENT. An identity column that is not the table's only key column gets no
        // automatic value at all.
        bool identityPk = td.Cols.Any(c => c.Identity) && (pk.Count == 0 || pk.Count == 1 && td.Col(pk[0]).Identity);
        // Only column types, NOT NULL, DEFAULT and the primary key reach SQLite. CHECK, FOREIGN
        // KEY and non-key UNIQUE constraints are not enforced here, as SQL Server would enforce
        // them.
        var parts = new List<string>();
        foreach (var c in td.Cols)
        {
            if (c.Identity && identityPk) { parts.Add($"[{c.Name}] INTEGER PRIMARY KEY AUTOINCREMENT"); continue; }
            var typeText = tx.Text(ct.Definition.ColumnDefinitions[td.Cols.IndexOf(c)].DataType).Replace("[", "").Replace("]", "");
            typeText = Regex.Replace(typeText, @"\(\s*max\s*\)", "(2147483647)", RegexOptions.IgnoreCase);
            parts.Add($"[{c.Name}] {typeText}" + (c.Type.IsString ? " COLLATE NOCASE" : "") + (!c.Nullable && !c.Type.IsRowVersion ? " NOT NULL" : "")
                + (defaults.TryGetValue(c, out var d) ? $" DEFAULT ({d})" : ""));
        }
        if (pk.Count > 0 && !identityPk) parts.Add("PRIMARY KEY (" + string.Join(", ", pk.Select(k => $"[{k}]")) + ")");
        Exec($"CREATE TABLE IF NOT EXISTS [{name}] ({string.Join(", ", parts)})");
        foreach (var rv in td.Cols.Where(c => c.Type.IsRowVersion))
        {
            Exec($"CREATE TRIGGER IF NOT EXISTS [rvi_{name}_{rv.Name}] AFTER INSERT ON [{name}] BEGIN UPDATE [{name}] SET [{rv.Name}] = tsql_rv() WHERE rowid = NEW.rowid; END");
            Exec($"CREATE TRIGGER IF NOT EXISTS [rvu_{name}_{rv.Name}] AFTER UPDATE ON [{name}] BEGIN UPDATE [{name}] SET [{rv.Name}] = tsql_rv() WHERE rowid = NEW.rowid; END");
        }
        // a date/time is kept as one text form whatever form its literal had ('2026-01-01'), so it compares as SQL Server's does
        foreach (var dc in td.Cols.Where(c => c.Type.Name is "datetime" or "smalldatetime" or "date" or "datetime2"))
            foreach (var (on, p) in new[] { ("INSERT", "dti"), ($"UPDATE OF [{dc.Name}]", "dtu") })
                Exec($"CREATE TRIGGER IF NOT EXISTS [{p}_{name}_{dc.Name}] AFTER {on} ON [{name}] WHEN NEW.[{dc.Name}] <> tsql_convert('{dc.Type.Name}', NEW.[{dc.Name}]) BEGIN UPDATE [{name}] SET [{dc.Name}] = tsql_convert('{dc.Type.Name}', NEW.[{dc.Name}]) WHERE rowid = NEW.rowid; END");
        Tables[name] = td;
        Exec($"INSERT INTO sys_objects(name, type) VALUES ('{name}', 'U')");
    }

    // ---------------------------------------------------------------- batches
    (TSqlScript, Tx) Parse(string sql, bool cache = true)
    {
        if (cache && parsed.TryGetValue(sql, out var hit)) return hit;
        var frag = new TSql160Parser(true).Parse(new StringReader(sql), out var errs);
        if (errs.Count > 0) throw new SqlErr(102, 15, 1, errs[0].Message);
        var tx = new Tx(sql, this); frag.Accept(tx);
        var r = ((TSqlScript)frag, tx);
        if (cache) { if (parsed.Count > 5000) parsed.Clear(); parsed[sql] = r; }
        return r;
    }

    public void Batch(Session s, TdsWriter w, string sql, Dictionary<string, (SqlType, object)> pars, bool inProc)
    {
        var ctx = new Ctx { S = s, W = w, InProc = inProc };
        if (pars != null) foreach (var kv in pars) ctx.Vars[kv.Key] = new Var { Type = kv.Value.Item1, Value = kv.Value.Item2 };
        var outer = current; current = ctx;
        var saved = (s.FmtOnly, s.NoBrowse, s.NoCount); // SET options inside sp_executesql last for its scope only
        try
        {
            var (script, tx) = Parse(sql);
            ctx.Tx = tx;
            foreach (var b in script.Batches) RunList(ctx, b.Statements);
        }
        catch (SqlErr e) { ErrorToken(ctx, e); }
        catch (ReturnSignal) { }
        catch (Exception e) when (e is not IOException) { Console.Error.WriteLine(e); ErrorToken(ctx, new SqlErr(50000, 16, 2, e.Message)); }
        finally { current = outer; if (inProc) (s.FmtOnly, s.NoBrowse, s.NoCount) = saved; }
        if (!inProc) w.Done(0xFD, s.Tran != null ? TdsWriter.DoneInXact : 0, 0, 0);
    }

    int DoneToken(Ctx c) => c.InProc ? 0xFF : 0xFD;
    void ErrorToken(Ctx c, SqlErr e)
    {
        c.W.Message(true, e.Number, e.State, e.Class, e.Message);
        c.W.Done(DoneToken(c), TdsWriter.DoneMore | TdsWriter.DoneError, 0, 0);
    }

    void RunList(Ctx c, IList<TSqlStatement> list)
    {
        foreach (var st in list)
        {
            try { Run(c, st); }
            catch (SqlErr e) when (e.Number is 2627 or 515 or 547 or 8152 or 8134) { ErrorToken(c, e); } // ends the statement only
        }
    }

    void Run(Ctx c, TSqlStatement st)
    {
        var s = c.S;
        if (c.Tx != null) foreach (var d in c.Tx.Describes) if (d.pos >= st.StartOffset && d.end <= st.StartOffset + st.FragmentLength) Describe(c, d.args, d.id);
        if (c.Tx != null) foreach (var d in c.Tx.Nodes) if (d.pos >= st.StartOffset && d.end <= st.StartOffset + st.FragmentLength) XmlNodes(c, d.var, d.path, d.col, d.id);
        switch (st)
        {
            case SelectStatement sel when sel.QueryExpression is QuerySpecification qs && qs.SelectElements.Any(e => e is SelectSetVariable):
                {
                    var rows = Query(c, c.Tx.Render(sel), out _);
                    var targets = qs.SelectElements.OfType<SelectSetVariable>().ToList();
                    // SQL Server assigns row by row: each row sees the values the previous rows gave (SELECT @s = @s + x FROM t)
                    for (int k = qs.FromClause == null ? Math.Max(0, rows.Count - 1) : 0; k < rows.Count; k++)
                    {
                        if (k > 0 && qs.FromClause != null) rows = Query(c, c.Tx.Render(sel), out _);
                        for (int i = 0; i < targets.Count; i++) SetVar(c, targets[i].Variable.Name, rows[k][i], targets[i].AssignmentKind);
                    }
                    s.RowCount = rows.Count;
                    break;
                }
            case SelectStatement sel:
                if (sel.Into != null) throw new SqlErr(50000, 16, 2, "SELECT ... INTO is not supported by the SQLite stand-in.");
                ResultSet(c, sel, c.Tx.Render(sel));
                break;
            case InsertStatement or UpdateStatement or DeleteStatement:
                Dml(c, st);
                break;
            case DeclareVariableStatement d:
                foreach (var el in d.Declarations)
                {
                    var t = SqlType.Parse(c.Tx.Text(el.DataType));
                    c.Vars[el.VariableName.Value] = new Var { Type = t, Value = el.Value == null ? null : Coerce(Eval(c, el.Value), t) };
                }
                break;
            case DeclareTableVariableStatement dt:
                {
                    // A table variable is a temp table named after the variable on the shared
                    // connection. Its declared keys, NOT NULL and non-string types are dropped.
                    // ROLLBACK undoes its rows, while SQL Server leaves table variables untouched
                    // by a rollback.
                    var tn = "__tv_" + dt.Body.VariableName.Value.TrimStart('@');
                    Exec($"DROP TABLE IF EXISTS temp.[{tn}]");
                    Exec($"CREATE TEMP TABLE [{tn}] (" + string.Join(", ", dt.Body.Definition.ColumnDefinitions.Select(cd =>
                        $"[{cd.ColumnIdentifier.Value}] " + (cd.DataType != null && SqlType.Parse(c.Tx.Text(cd.DataType)).IsString ? "TEXT COLLATE NOCASE" : ""))) + ")");
                    break;
                }
            case SetVariableStatement sv:
                SetVar(c, sv.Variable.Name, Eval(c, sv.Expression), sv.AssignmentKind);
                break;
            case IfStatement ifs:
                if (Pred(c, ifs.Predicate)) Run(c, ifs.ThenStatement);
                else if (ifs.ElseStatement != null) Run(c, ifs.ElseStatement);
                break;
            case BeginEndBlockStatement be: RunList(c, be.StatementList.Statements); break;
            case BeginTransactionStatement: BeginTran(s, c.W, ""); break;
            case CommitTransactionStatement: CommitTran(s, c.W, false); break;
            case RollbackTransactionStatement rb:
                if (rb.Name != null && s.Tran != null && !string.Equals(rb.Name.Value, s.Tran.Name, StringComparison.OrdinalIgnoreCase) && stack.Any(x => x.Owner == s && x.User)) RollbackTo(s, rb.Name.Value);
                else RollbackTran(s, c.W);
                break;
            case SaveTransactionStatement sv: SaveTran(s, sv.Name.Value); break;
            // Of the ON/OFF options, only FMTONLY, NO_BROWSETABLE and NOCOUNT take effect.
            // XACT_ABORT, ANSI_NULLS and the rest are accepted and ignored.
            case PredicateSetStatement ps:
                if (ps.Options.HasFlag(SetOptions.FmtOnly)) s.FmtOnly = ps.IsOn;
                if (ps.Options.HasFlag(SetOptions.NoBrowsetable)) s.NoBrowse = ps.IsOn;
                if (ps.Options.HasFlag(SetOptions.NoCount)) s.NoCount = ps.IsOn;
                break;
            case RaiseErrorStatement re:
                {
                    var first = Eval(c, re.FirstParameter);
                    int sev = (int)Conv.ToLong(Eval(c, re.SecondParameter)), state = (int)Conv.ToLong(Eval(c, re.ThirdParameter));
                    var args = re.OptionalParameters.Select(p => Eval(c, p)).ToList();
                    int num = first is long id ? (int)id : 50000;
                    string msg = first is long ? $"Error {num}" : Printf(Conv.ToStr(first) ?? "", args);
                    // A numeric message id is sent as "Error N" with that number. SQL Server looks
                    // the text up in sys.messages and raises error 18054 when the number is not
                    // there.
                    if (sev <= 10) c.W.Message(false, num, state, sev, msg);
                    else ErrorToken(c, new SqlErr(num, sev, state, msg));
                    break;
                }
            case ReturnStatement ret: throw new ReturnSignal { Value = ret.Expression == null ? null : Eval(c, ret.Expression) };
            case ExecuteStatement ex: Execute(c, ex.ExecuteSpecification); break;
            // SET IDENTITY_INSERT and SET ROWCOUNT are ignored. Explicit identity values are
            // accepted even while IDENTITY_INSERT is OFF (SQL Server rejects them), and no row
            // limit is applied.
            case SetTransactionIsolationLevelStatement or UseStatement or SetCommandStatement or SetRowCountStatement or SetIdentityInsertStatement
                or SetStatisticsStatement or SetErrorLevelStatement or SetOnOffStatement or SetTextSizeStatement or AlterTableConstraintModificationStatement:
                break;
            default:
                if (st.GetType().Name.StartsWith("Set")) break;
                ResultSet(c, null, c.Tx.Render(st));
                break;
        }
    }

    void XmlNodes(Ctx c, string var, ScalarExpression path, string col, int id)
    {
        Exec($"DROP TABLE IF EXISTS temp.__nodes{id}");
        Exec($"CREATE TEMP TABLE __nodes{id} ([{col}] TEXT)");
        var xml = c.Vars.TryGetValue(var, out var v) ? Conv.ToStr(v.Value) : null;
        if (string.IsNullOrEmpty(xml)) return;
        var doc = new System.Xml.XmlDocument(); doc.LoadXml(xml);
        using var ins = Db.CreateCommand();
        ins.CommandText = $"INSERT INTO temp.__nodes{id} VALUES ($x)";
        foreach (System.Xml.XmlNode node in doc.SelectNodes(Conv.ToStr(Eval(c, path))))
        {
            ins.Parameters.Clear(); ins.Parameters.AddWithValue("$x", node.OuterXml); ins.ExecuteNonQuery();
        }
    }

    /// <summary>xml.value('xpath', 'type') on one node: the XPath (1.0) result from that node, converted to the type.</summary>
    object XmlValue(object xml, string xpath, string type)
    {
        if (Conv.IsNull(xml)) return null;
        var doc = new System.Xml.XmlDocument(); doc.LoadXml(Conv.ToStr(xml));
        // The path is XPath 1.0 from the document element, and the first matching node's value is
        // taken. SQL Server's value() takes XQuery and raises an error unless the path is a
        // singleton.
        var r = doc.DocumentElement.CreateNavigator().Evaluate(xpath);
        object v = r is System.Xml.XPath.XPathNodeIterator it ? (it.MoveNext() ? it.Current.Value : null) : r is double d ? d : r is bool b ? (b ? 1L : 0L) : r;
        return v == null ? null : Convert_(SqlType.Parse(type), v, null);
    }

    /// <summary>sys.dm_exec_describe_first_result_set(@sql, @params, 0): the first SELECT's columns, into a temp table.</summary>
    void Describe(Ctx c, IList<ScalarExpression> args, int id)
    {
        var sql = Conv.ToStr(Eval(c, args[0])) ?? "";
        var pdefs = args.Count > 1 ? Conv.ToStr(Eval(c, args[1])) ?? "" : "";
        Exec($"DROP TABLE IF EXISTS temp.__describe{id}");
        Exec($"CREATE TEMP TABLE __describe{id} (column_ordinal INTEGER, name TEXT COLLATE NOCASE, is_nullable INTEGER, system_type_name TEXT, max_length INTEGER, [precision] INTEGER, scale INTEGER, is_identity_column INTEGER, is_part_of_unique_key INTEGER, source_table TEXT, source_column TEXT, is_hidden INTEGER, error_number INTEGER, error_message TEXT)");
        using var ins = Db.CreateCommand();
        ins.CommandText = $"INSERT INTO temp.__describe{id} VALUES ($o, $n, $nu, $t, $l, $p, $s, $i, $k, $st, $sc, 0, $en, $em)";
        void Row(int o, Col col, SqlErr err)
        {
            ins.Parameters.Clear();
            var t = col?.Type;
            string tn = t == null ? null : t.Name + (t.IsString || t.IsBinary ? $"({(t.IsMax ? "max" : t.Len.ToString())})" : t.Name is "decimal" or "numeric" ? $"({t.Prec},{t.Scale})" : "");
            foreach (var (k, v) in new (string, object)[] { ("$o", o), ("$n", col?.Name), ("$nu", col?.Nullable), ("$t", tn), ("$l", t == null ? null : t.IsMax ? -1 : t.FixedLen > 0 ? t.FixedLen : t.Len),
                ("$p", t?.Prec), ("$s", t?.Scale), ("$i", col?.Identity), ("$k", col?.Key), ("$st", col?.BaseTable), ("$sc", col?.BaseColumn), ("$en", err?.Number), ("$em", err?.Message) })
                ins.Parameters.AddWithValue(k, Conv.ToDb(v));
            ins.ExecuteNonQuery();
        }
        try
        {
            var (script, tx) = Parse(sql);
            var sel = script.Batches.SelectMany(b => b.Statements).OfType<SelectStatement>().FirstOrDefault();
            if (sel == null) return;
            var n = new Ctx { S = c.S, W = new TdsWriter(), Tx = tx, InProc = true };
            foreach (Match m in Regex.Matches(pdefs + " " + sql, @"@\w+")) n.Vars.TryAdd(m.Value, new Var());
            // The first SELECT really runs against the data, with every @name found in the text
            // bound to NULL. A column typed neither by the schema nor by its expression is
            // described as int, since Infer gets no rows. SQL Server only compiles the batch.
            var rows = Query(n, tx.Render(sel), out var cols, sel);
            Infer(cols, new List<object[]>());
            for (int i = 0; i < cols.Count; i++) Row(i + 1, cols[i], null);
        }
        catch (SqlErr e) { Row(0, null, e); }
    }

    void SetVar(Ctx c, string name, object v, AssignmentKind kind)
    {
        if (!c.Vars.TryGetValue(name, out var var)) throw new SqlErr(137, 15, 2, $"Must declare the scalar variable \"{name}\".");
        if (kind == AssignmentKind.AddEquals) v = Add(var.Value, v);
        else if (kind != AssignmentKind.Equals)
        {
            double a = Conv.ToDouble(var.Value ?? 0L), b = Conv.ToDouble(v ?? 0L);
            v = kind switch { AssignmentKind.SubtractEquals => a - b, AssignmentKind.MultiplyEquals => a * b, AssignmentKind.DivideEquals => a / b, _ => v };
        }
        var.Value = Coerce(v, var.Type);
    }

    object Coerce(object v, SqlType t)
    {
        if (Conv.IsNull(v)) return null;
        if (t == null) return v;
        // A conversion failing with anything other than SqlErr, such as a decimal overflow, keeps
        // the unconverted value here, where SQL Server raises a conversion or overflow error.
        try { return Convert_(t, v, null); } catch (SqlErr) { throw; } catch (Exception) { return v; }
    }

    void Execute(Ctx c, ExecuteSpecification spec)
    {
        var pr = spec.ExecutableEntity as ExecutableProcedureReference;
        var name = pr?.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value;
        var pars = pr?.Parameters;
        // Only sp_executesql can be executed; any other procedure name gives 2812. Variables set
        // inside sp_executesql are never copied back, so OUTPUT parameters keep their values in
        // the caller, unlike SQL Server.
        if (string.Equals(name, "sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var sql = Conv.ToStr(Eval(c, pars[0].ParameterValue));
            var vars = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
            var defs = pars.Count > 1 ? Regex.Matches(Conv.ToStr(Eval(c, pars[1].ParameterValue)) ?? "", @"(@\w+)\s+([\w\(\), ]+?)(?=\s*(,\s*@|$|\s+out))", RegexOptions.IgnoreCase).Select(m => (m.Groups[1].Value, m.Groups[2].Value)).ToList() : new();
            for (int i = 2; i < pars.Count; i++)
            {
                var n = pars[i].Variable?.Name ?? (i - 2 < defs.Count ? defs[i - 2].Item1 : "@p" + i);
                var def = defs.FirstOrDefault(x => string.Equals(x.Item1, n, StringComparison.OrdinalIgnoreCase));
                vars[n] = new Var { Type = def.Item2 != null ? SqlType.Parse(def.Item2) : null, Value = Eval(c, pars[i].ParameterValue) };
            }
            Nested(c, sql, vars);
            return;
        }
        throw new SqlErr(2812, 16, 62, $"Could not find stored procedure '{name}'.");
    }

    void Nested(Ctx c, string sql, Dictionary<string, Var> vars)
    {
        var (script, tx) = Parse(sql);
        var n = new Ctx { S = c.S, W = c.W, InProc = true, Tx = tx, Vars = vars };
        var saved = (c.S.FmtOnly, c.S.NoBrowse, c.S.NoCount);
        try { foreach (var b in script.Batches) RunList(n, b.Statements); }
        catch (ReturnSignal) { }
        finally { (c.S.FmtOnly, c.S.NoBrowse, c.S.NoCount) = saved; }
    }

    object Eval(Ctx c, ScalarExpression e)
    {
        if (e is IntegerLiteral il) return long.Parse(il.Value);
        if (e is StringLiteral sl) return sl.Value;
        if (e is NullLiteral) return null;
        var rows = Query(c, "SELECT " + c.Tx.Render(e), out _);
        var v = rows.Count > 0 ? rows[0][0] : null;
        if (v is DBNull) return null;
        if (e is VariableReference vr && c.Vars.TryGetValue(vr.Name, out var var) && var.Value != null && v != null) return var.Value is DateTime or Guid or decimal ? var.Value : v;
        return v;
    }
    bool Pred(Ctx c, BooleanExpression b)
    {
        var rows = Query(c, "SELECT CASE WHEN " + c.Tx.Render(b) + " THEN 1 ELSE 0 END", out _);
        return rows.Count > 0 && Conv.ToLong(rows[0][0]) == 1;
    }

    SqliteCommand Cmd(Ctx c, string sql)
    {
        var cmd = Db.CreateCommand(); cmd.CommandText = sql;
        foreach (var kv in c.Vars) cmd.Parameters.AddWithValue(kv.Key.ToLowerInvariant(), Conv.ToDb(kv.Value.Value));
        cmd.Parameters.AddWithValue("@__identity", (object)c.S.Identity ?? DBNull.Value);
        cmd.Parameters.AddWithValue("@__rowcount", c.S.RowCount);
        return cmd;
    }

    List<object[]> Query(Ctx c, string sql, out List<Col> cols, SelectStatement ast = null)
    {
        var outer = current; current = c;
        try
        {
            using var cmd = Cmd(c, sql);
            using var r = cmd.ExecuteReader();
            var rows = new List<object[]>();
            cols = null;
            if (r.FieldCount == 0) { c.S.RowCount = Math.Max(0, r.RecordsAffected); return null; }
            cols = Columns(r, ast);
            while (r.Read()) { var row = new object[r.FieldCount]; r.GetValues(row); rows.Add(row); }
            return rows;
        }
        catch (SqliteException e) { throw Map(e); }
        finally { current = outer; }
    }

    [ThreadStatic] static SqlErr functionError;
    SqlErr Map(SqliteException e)
    {
        if (functionError != null) { var f = functionError; functionError = null; return f; }
        var m = Regex.Match(e.Message, @"'(.*)'\.?$", RegexOptions.Singleline);
        var msg = m.Success ? m.Groups[1].Value : e.Message;
        Match x;
        if ((x = Regex.Match(msg, @"no such table: (?:\w+\.)?(.+)")).Success) return new SqlErr(208, 16, 1, $"Invalid object name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(msg, @"no such column: (.+)")).Success) return new SqlErr(207, 16, 1, $"Invalid column name '{x.Groups[1].Value}'.");
        if ((x = Regex.Match(msg, @"no such function: (.+)")).Success) return new SqlErr(195, 15, 10, $"'{x.Groups[1].Value}' is not a recognized built-in function name.");
        // Any unique violation, including one on a unique index, becomes 2627 naming a constraint
        // PK_ plus the table name. SQL Server gives 2601 for a unique index and names the actual
        // constraint.
        if ((x = Regex.Match(msg, @"(UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.")).Success) return new SqlErr(2627, 14, 1, $"Violation of PRIMARY KEY constraint 'PK_{x.Groups[2].Value}'. Cannot insert duplicate key in object 'dbo.{x.Groups[2].Value}'.");
        if ((x = Regex.Match(msg, @"NOT NULL constraint failed: (\w+)\.(\w+)")).Success) return new SqlErr(515, 16, 2, $"Cannot insert the value NULL into column '{x.Groups[2].Value}', table '{x.Groups[1].Value}'; column does not allow nulls.");
        if ((x = Regex.Match(msg, "near \"(.*)\": syntax error")).Success) return new SqlErr(102, 15, 1, $"Incorrect syntax near '{x.Groups[1].Value}'.");
        if (msg.StartsWith("Must add values for the following parameters: ")) return new SqlErr(137, 15, 2, $"Must declare the scalar variable \"{msg[46..].Split(',')[0].Trim()}\".");
        return new SqlErr(50000, 16, 2, msg);
    }

    List<Col> Columns(SqliteDataReader r, SelectStatement ast)
    {
        var schema = r.GetSchemaTable();
        var spec = ast?.QueryExpression as QuerySpecification;
        var aliases = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        if (spec != null) foreach (var el in spec.SelectElements.OfType<SelectScalarExpression>()) if (el.ColumnName != null) aliases.Add(el.ColumnName.Value);
        bool positional = spec != null && !spec.SelectElements.Any(e => e is SelectStarExpression) && spec.SelectElements.Count == r.FieldCount;
        var cols = new List<Col>();
        for (int i = 0; i < r.FieldCount; i++)
        {
            var row = schema.Rows[i];
            string bt = row["BaseTableName"] as string, bc = row["BaseColumnName"] as string;
            var col = new Col { Name = r.GetName(i) };
            if (!string.IsNullOrEmpty(bt) && Tables.TryGetValue(bt, out var td) && td.Col(bc) is ColDef cd)
            {
                col.Type = cd.Type; col.Nullable = cd.Nullable; col.Identity = cd.Identity; col.Key = cd.Key; col.BaseTable = td.Name; col.BaseColumn = cd.Name;
            }
            else
            {
                col.Expression = string.IsNullOrEmpty(bc);
                if (col.Expression && !aliases.Contains(col.Name) && positional && spec.SelectElements[i] is SelectScalarExpression sse && sse.Expression is not ColumnReferenceExpression) col.Name = "";
                if (positional && spec.SelectElements[i] is SelectScalarExpression se) { col.Type = Hint(se.Expression); col.Guess = TypeOf(se.Expression, spec); }
            }
            cols.Add(col);
        }
        return cols;
    }

    SqlType Hint(ScalarExpression e) => e switch
    {
        CastCall cc => SqlType.Parse(current.Tx.Text(cc.DataType)),
        ConvertCall cv => SqlType.Parse(current.Tx.Text(cv.DataType)),
        FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "GETDATE" or "GETUTCDATE" or "DATEADD" => new SqlType { Name = "datetime" },
        FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "SYSDATETIME" => new SqlType { Name = "datetime2" },
        FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "COUNT" or "LEN" => new SqlType { Name = "int" },
        FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "NEWID" => new SqlType { Name = "uniqueidentifier" },
        FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "HASHBYTES" => new SqlType { Name = "varbinary", Len = 8000 },
        ParenthesisExpression p => Hint(p.Expression),
        _ => null
    };

    static IEnumerable<NamedTableReference> Flatten(TableReference t) => t switch
    {
        NamedTableReference n => new[] { n },
        JoinTableReference j => Flatten(j.FirstTableReference).Concat(Flatten(j.SecondTableReference)),
        _ => Enumerable.Empty<NamedTableReference>()
    };
    /// <summary>The type an expression would have on SQL Server, where it can be told from the schema (used for empty results).</summary>
    SqlType TypeOf(ScalarExpression e, QuerySpecification q)
    {
        switch (e)
        {
            case ParenthesisExpression p: return TypeOf(p.Expression, q);
            case ColumnReferenceExpression cr when cr.MultiPartIdentifier != null:
                {
                    var ids = cr.MultiPartIdentifier.Identifiers; var qual = ids.Count > 1 ? ids[^2].Value : null;
                    foreach (var t in q?.FromClause?.TableReferences.SelectMany(Flatten) ?? Enumerable.Empty<NamedTableReference>())
                        if ((qual == null || string.Equals(qual, t.Alias?.Value ?? t.SchemaObject.BaseIdentifier.Value, StringComparison.OrdinalIgnoreCase))
                            && Tables.TryGetValue(t.SchemaObject.BaseIdentifier.Value, out var td) && td.Col(ids[^1].Value) is ColDef cd) return cd.Type;
                    return null;
                }
            case StringLiteral: return new SqlType { Name = "varchar", Len = 4000 };
            case IntegerLiteral: return new SqlType { Name = "int" };
            case NumericLiteral: return new SqlType { Name = "decimal", Prec = 38, Scale = 6 };
            case CoalesceExpression c: return TypeOf(c.Expressions[0], q);
            case NullIfExpression n: return TypeOf(n.FirstExpression, q);
            case SearchedCaseExpression sc: return TypeOf(sc.WhenClauses[0].ThenExpression, q);
            case SimpleCaseExpression sc: return TypeOf(sc.WhenClauses[0].ThenExpression, q);
            case ScalarSubquery ss when ss.QueryExpression is QuerySpecification sq && sq.SelectElements.FirstOrDefault() is SelectScalarExpression se: return TypeOf(se.Expression, sq);
            case BinaryExpression b:
                {
                    SqlType l = TypeOf(b.FirstExpression, q), r = TypeOf(b.SecondExpression, q);
                    return l?.IsString == true || r?.IsString == true ? new SqlType { Name = "nvarchar", Len = 4000 } : l ?? r;
                }
            case FunctionCall f when f.Parameters.Count > 0 && f.FunctionName.Value.ToUpperInvariant() is "ISNULL" or "MAX" or "MIN" or "SUM" or "ABS" or "ROUND":
                return TypeOf(f.Parameters[0], q);
            case FunctionCall f when f.FunctionName.Value.ToUpperInvariant() is "UPPER" or "LOWER" or "LTRIM" or "RTRIM" or "TRIM" or "REPLACE" or "SUBSTRING" or "CONCAT" or "STUFF":
            case LeftFunctionCall or RightFunctionCall:
                return new SqlType { Name = "nvarchar", Len = 4000 };
            default: return Hint(e);
        }
    }

    static void Infer(List<Col> cols, List<object[]> rows)
    {
        for (int i = 0; i < cols.Count; i++)
        {
            if (cols[i].Type != null) continue;
            if (cols[i].Guess != null && rows.All(r => r[i] is null or DBNull)) { cols[i].Type = cols[i].Guess; continue; }
            bool l = false, d = false, s = false, b = false, dates = true, big = false; int maxLen = 1;
            foreach (var row in rows)
                switch (row[i])
                {
                    case long v: l = true; big |= v > int.MaxValue || v < int.MinValue; break;
                    case double: d = true; break;
                    case string v: s = true; dates &= Conv.DatePattern.IsMatch(v); maxLen = Math.Max(maxLen, v.Length); break;
                    case byte[]: b = true; break;
                }
            cols[i].Type = b ? new SqlType { Name = "varbinary", Len = -1 }
                : s ? (dates && !l && !d ? new SqlType { Name = "datetime" } : new SqlType { Name = "nvarchar", Len = maxLen > 4000 ? -1 : 4000 })
                : d ? new SqlType { Name = "float" } : new SqlType { Name = big ? "bigint" : "int" };
        }
    }

    void ResultSet(Ctx c, SelectStatement sel, string sql)
    {
        var s = c.S;
        var rows = Query(c, sql, out var cols, sel);
        if (cols == null) { Wrote(s, c, st: null); return; }
        Infer(cols, rows);
        long mark = c.W.Ms.Length;
        c.W.ColMetadata(cols);
        if (s.NoBrowse)
        {
            var tables = cols.Where(x => x.BaseTable != null).Select(x => x.BaseTable).Distinct().ToList();
            c.W.TabName(tables); c.W.ColInfo(cols, tables);
        }
        if (!s.FmtOnly)
            foreach (var row in rows)
            {
                try { c.W.Row(cols, row); }
                catch (Exception e) { c.W.Ms.SetLength(mark); throw e as SqlErr ?? new SqlErr(245, 16, 1, $"Conversion failed: {e.Message}"); }
            }
        s.RowCount = s.FmtOnly ? 0 : rows.Count;
        c.W.Done(DoneToken(c), TdsWriter.DoneMore | (s.NoCount ? 0 : TdsWriter.DoneCount), s.RowCount, 0xC1);
    }

    void Dml(Ctx c, TSqlStatement st)
    {
        if (c.S.FmtOnly) return;
        Query(c, c.Tx.Render(st), out _);
        Wrote(c.S, c, st);
    }

    void Wrote(Session s, Ctx c, TSqlStatement st)
    {
        long n = s.RowCount;
        if (st is InsertStatement ins && ins.InsertSpecification.Target is NamedTableReference nt
            && Tables.TryGetValue(nt.SchemaObject.BaseIdentifier.Value, out var td) && td.Cols.Any(x => x.Identity) && n > 0)
        {
            using var cmd = Db.CreateCommand(); cmd.CommandText = "SELECT last_insert_rowid()";
            s.Identity = (long)cmd.ExecuteScalar();
        }
        if (n > 0) foreach (var e in stack) if (e.Owner != s) e.DirtyByOthers = true;
        s.RowCount = n;
        c.W.Done(DoneToken(c), TdsWriter.DoneMore | (s.NoCount ? 0 : TdsWriter.DoneCount), n, st is InsertStatement ? 0xC3 : st is DeleteStatement ? 0xC4 : 0xC5);
    }

    // ---------------------------------------------------------------- transactions (savepoints on the shared connection)
    public void BeginTran(Session s, TdsWriter w, string name)
    {
        // All sessions share one SQLite connection, and a transaction is a SAVEPOINT on it. Other
        // sessions therefore see uncommitted rows at once and nothing blocks, unlike SQL Server's
        // locking and isolation.
        s.TranCount++;
        if (s.Tran != null) return;
        var e = new TxEntry { Owner = s, Sp = $"t{s.Id}_{++spCounter}", Name = name };
        Exec("SAVEPOINT " + e.Sp); stack.Add(e); s.Tran = e; s.TranDesc = s.NewDescriptor();
        w?.EnvTran(8, s.TranDesc);
    }
    public void CommitTran(Session s, TdsWriter w, bool all)
    {
        if (s.Tran == null) throw new SqlErr(3902, 16, 1, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (!all && --s.TranCount > 0) return;
        foreach (var e in stack.Where(x => x.Owner == s)) e.Committed = true;
        Collapse(); EndTran(s, w, 9);
    }
    public void RollbackTran(Session s, TdsWriter w)
    {
        if (s.Tran == null) throw new SqlErr(3903, 16, 1, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        Undo(s, s.Tran, true); EndTran(s, w, 10);
    }
    void EndTran(Session s, TdsWriter w, int type) { w?.EnvTran(type, s.TranDesc); s.Tran = null; s.TranCount = 0; }
    public void SaveTran(Session s, string name)
    {
        if (s.Tran == null) throw new SqlErr(628, 16, 0, "Cannot issue SAVE TRANSACTION when there is no active transaction.");
        var e = new TxEntry { Owner = s, Sp = $"t{s.Id}_{++spCounter}", Name = name, User = true };
        Exec("SAVEPOINT " + e.Sp); stack.Add(e);
    }
    public void RollbackTo(Session s, string name)
    {
        var e = stack.LastOrDefault(x => x.Owner == s && x.User && string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
        if (e == null) throw new SqlErr(6401, 16, 1, $"Cannot roll back {name}. No transaction or savepoint of that name was found.");
        Undo(s, e, false);
    }
    void Undo(Session s, TxEntry e, bool release)
    {
        int i = stack.IndexOf(e); if (i < 0) return;
        // When another session wrote after this transaction began, its rollback keeps the changes
        // and only logs a warning. SQL Server would undo the session's own work.
        if (e.DirtyByOthers || stack.Skip(i + 1).Any(x => x.Owner != s))
        {
            Console.Error.WriteLine($"warning: rollback in session {s.Id} would also undo other sessions' work; its changes are kept");
            if (release) foreach (var x in stack.Where(x => x.Owner == s)) x.Committed = true;
        }
        else
        {
            Exec("ROLLBACK TO " + e.Sp);
            if (release) { Exec("RELEASE " + e.Sp); stack.RemoveRange(i, stack.Count - i); }
            else stack.RemoveRange(i + 1, stack.Count - i - 1);
        }
        Collapse();
    }
    void Collapse()
    {
        while (stack.Count > 0 && stack[^1].Committed) { Exec("RELEASE " + stack[^1].Sp); stack.RemoveAt(stack.Count - 1); }
    }
    public void Reset(Session s, TdsWriter w, bool keepTran)
    {
        if (!keepTran && s.Tran != null) { Undo(s, s.Tran, true); s.Tran = null; s.TranCount = 0; }
        s.FmtOnly = s.NoBrowse = s.NoCount = false; s.Identity = null; s.Prepared.Clear();
    }

    // ---------------------------------------------------------------- functions
    static string Printf(string fmt, List<object> args)
    {
        int k = 0;
        return Regex.Replace(fmt, @"%([-+ 0#]*)(\d+)?(?:\.(\d+))?(?:h|l)?([sdiuxXo%])", m =>
        {
            if (m.Groups[4].Value == "%") return "%";
            var a = k < args.Count ? args[k++] : null;
            string v = m.Groups[4].Value switch
            {
                "x" => Conv.ToLong(a).ToString("x"), "X" => Conv.ToLong(a).ToString("X"), "o" => Convert.ToString(Conv.ToLong(a), 8),
                _ => Conv.IsNull(a) ? "(null)" : Conv.ToStr(a)
            };
            if (m.Groups[3].Success && m.Groups[4].Value == "s" && v.Length > int.Parse(m.Groups[3].Value)) v = v[..int.Parse(m.Groups[3].Value)];
            if (m.Groups[2].Success) { int wdt = int.Parse(m.Groups[2].Value); v = m.Groups[1].Value.Contains('-') ? v.PadRight(wdt) : v.PadLeft(wdt, m.Groups[1].Value.Contains('0') ? '0' : ' '); }
            return v;
        });
    }

    static object Add(object a, object b)
    {
        if (Conv.IsNull(a) || Conv.IsNull(b)) return null;
        if (a is string sa && b is string sb) return sa + sb;
        if (a is byte[] ba && b is byte[] bb) return ba.Concat(bb).ToArray();
        // A string in the stored date form plus a number adds days. SQL Server treats a genuine
        // varchar here as a number to convert, and that conversion fails.
        if (a is string da && Conv.DatePattern.IsMatch(da) && b is long or double) return Conv.ToDate(da).AddDays(Conv.ToDouble(b));
        if (a is string || b is string)
        {
            var num = a is string ? b : a; var str = (string)(a is string ? a : b);
            if (num is long) { long l = Conv.ToLong(str); return (long)num + l; }
            return Conv.ToDouble(a) + Conv.ToDouble(b);
        }
        // Integer sums are 64-bit, so an int sum past the int range gives a larger value where SQL
        // Server raises an arithmetic overflow.
        if (a is long la && b is long lb) return la + lb;
        return Conv.ToDouble(a) + Conv.ToDouble(b);
    }

    /// <summary>
    /// microsecond and nanosecond are not listed, so DATEADD with them raises 155 here. SQL Server
    /// accepts both.
    /// </summary>
    static readonly Dictionary<string, string> Parts = new(StringComparer.OrdinalIgnoreCase)
    {
        ["year"] = "yy", ["yy"] = "yy", ["yyyy"] = "yy", ["quarter"] = "qq", ["qq"] = "qq", ["q"] = "qq", ["month"] = "mm", ["mm"] = "mm", ["m"] = "mm",
        ["dayofyear"] = "dy", ["dy"] = "dy", ["y"] = "dy", ["day"] = "dd", ["dd"] = "dd", ["d"] = "dd", ["week"] = "wk", ["wk"] = "wk", ["ww"] = "wk",
        ["weekday"] = "dw", ["dw"] = "dw", ["w"] = "dw", ["hour"] = "hh", ["hh"] = "hh", ["minute"] = "mi", ["mi"] = "mi", ["n"] = "mi",
        ["second"] = "ss", ["ss"] = "ss", ["s"] = "ss", ["millisecond"] = "ms", ["ms"] = "ms"
    };
    static string Part(object p) => Parts.TryGetValue(Conv.ToStr(p) ?? "", out var r) ? r : throw new SqlErr(155, 15, 1, $"'{p}' is not a recognized datepart option.");
    static DateTime Trunc(DateTime d, long ticks) => new(d.Ticks - d.Ticks % ticks);

    static object DateAdd(object part, object n, object d)
    {
        if (Conv.IsNull(n) || Conv.IsNull(d)) return null;
        var dt = Conv.ToDate(d); int k = (int)Conv.ToLong(n is double x ? (long)x : n);
        dt = Part(part) switch
        {
            "yy" => dt.AddYears(k), "qq" => dt.AddMonths(3 * k), "mm" => dt.AddMonths(k), "dy" or "dd" or "dw" => dt.AddDays(k), "wk" => dt.AddDays(7 * k),
            "hh" => dt.AddHours(k), "mi" => dt.AddMinutes(k), "ss" => dt.AddSeconds(k), _ => dt.AddMilliseconds(k)
        };
        return dt;
    }

    static string DateStyle(DateTime d, long? style)
    {
        var IC = CultureInfo.InvariantCulture;
        // Styles the table does not list, such as 9, 109, 13 and 113, fall back to the style 0
        // form. Style 126 always shows milliseconds, where SQL Server omits a zero fraction.
        string f = style switch
        {
            1 => "MM/dd/yy", 101 => "MM/dd/yyyy", 2 => "yy.MM.dd", 102 => "yyyy.MM.dd", 3 => "dd/MM/yy", 103 => "dd/MM/yyyy", 4 => "dd.MM.yy", 104 => "dd.MM.yyyy",
            5 => "dd-MM-yy", 105 => "dd-MM-yyyy", 106 => "dd MMM yyyy", 107 => "MMM dd, yyyy", 8 or 108 => "HH:mm:ss", 10 => "MM-dd-yy", 110 => "MM-dd-yyyy",
            11 => "yy/MM/dd", 111 => "yyyy/MM/dd", 12 => "yyMMdd", 112 => "yyyyMMdd", 14 or 114 => "HH:mm:ss:fff", 20 or 120 => "yyyy-MM-dd HH:mm:ss",
            21 or 25 or 121 => "yyyy-MM-dd HH:mm:ss.fff", 23 => "yyyy-MM-dd", 126 or 127 => "yyyy-MM-ddTHH:mm:ss.fff", _ => null
        };
        if (f != null) return d.ToString(f, IC);
        var h = d.ToString("h:mmtt", IC);
        return $"{d.ToString("MMM", IC)} {d.Day,2} {d.Year} {h}";
    }

    /// <summary>CAST/CONVERT to a T-SQL type, on SQLite values.</summary>
    static object Convert_(SqlType t, object v, long? style)
    {
        if (Conv.IsNull(v)) return null;
        // A string other than true, false, 1 or 0 raises 245. SQL Server turns any nonzero numeric
        // string, such as '2', into 1.
        if (t.Name is "bit") return v is string bs ? (bs.Trim().ToLowerInvariant() is "true" or "1" ? 1L : bs.Trim().ToLowerInvariant() is "false" or "0" ? 0L : throw new SqlErr(245, 16, 1, $"Conversion failed when converting the varchar value '{bs}' to data type bit.")) : Conv.ToDouble(v) != 0 ? 1L : 0L;
        // There is no range check: CAST(300 AS tinyint) gives 300 here, where SQL Server raises an
        // arithmetic overflow.
        if (t.IsInteger) return v is double d ? (long)Math.Truncate(d) : v is string s0 && s0.Contains('.') && t.Name != "int" ? (long)Conv.ToDecimal(v) : Conv.ToLong(v);
        if (t.Name is "decimal" or "numeric" or "money" or "smallmoney")
        {
            var m = Math.Round(Conv.ToDecimal(v), t.Name is "decimal" or "numeric" ? t.Scale : 4);
            return m == Math.Truncate(m) ? (object)(long)m : (double)m;
        }
        if (t.Name is "float" or "real") return Conv.ToDouble(v);
        if (t.IsDate)
        {
            var d = Conv.ToDate(v);
            if (t.Name == "date") d = d.Date;
            if (t.Name == "smalldatetime") d = Trunc(d.AddSeconds(30), TimeSpan.TicksPerMinute);
            return d;
        }
        if (t.Name == "uniqueidentifier") return Conv.ToGuid(v).ToString().ToUpperInvariant();
        if (t.IsBinary || t.IsRowVersion)
        {
            if (v is string hs && style is 1 or 2) { hs = hs.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? hs[2..] : hs; return Convert.FromHexString(hs); }
            var b = Conv.ToBytes(v);
            // binary(n) is only cut to n bytes, not padded. SQL Server pads a shorter value with
            // zero bytes, so CAST(0x01 AS binary(4)) gives 0x01000000 there.
            return t.Len > 0 && b.Length > t.Len ? b[..t.Len] : b;
        }
        // Any string in the stored date form is reformatted by style, even a genuine varchar,
        // which SQL Server leaves unchanged. A float is written with G, where SQL Server's style 0
        // gives at most 6 significant digits.
        string r = v switch
        {
            byte[] b when style is 1 => "0x" + Convert.ToHexString(b), byte[] b when style is 2 => Convert.ToHexString(b),
            string s when Conv.DatePattern.IsMatch(s) && (style != null || true) => DateStyle(Conv.ToDate(s), style),
            double d => d.ToString(style is 1 or 2 ? "E16" : "G", CultureInfo.InvariantCulture),
            _ => Conv.ToStr(v)
        };
        // char(n) and nchar(n) are only truncated. SQL Server pads shorter values with spaces to n
        // characters.
        if (t.Len > 0 && r.Length > t.Len) r = r[..t.Len];
        return r;
    }

    void Fn(string name, Func<object[], object> f)
    {
        Db.CreateFunction(name, (object[] a) =>
        {
            try
            {
                for (int i = 0; i < a.Length; i++) if (a[i] is DBNull) a[i] = null;
                return Conv.ToDb(f(a));
            }
            catch (SqlErr e) { functionError = e; throw; }
        }, false);
    }

    void Functions()
    {
        Fn("getdate", a => DateTime.Now);
        Fn("tsql_rv", a => BitConverter.GetBytes(Interlocked.Increment(ref rowVersion)).Reverse().ToArray());
        Fn("tsql_add", a => Add(a[0], a[1]));
        Fn("tsql_div", a =>
        {
            if (a[0] == null || a[1] == null) return null;
            if (Conv.ToDouble(a[1]) == 0) throw new SqlErr(8134, 16, 1, "Divide by zero error encountered.");
            return a[0] is long x && a[1] is long y ? (object)(x / y) : Conv.ToDouble(a[0]) / Conv.ToDouble(a[1]);
        });
        // SQL Server's case-insensitive collation and LIKE (with [..] classes) for every text column and comparison
        Db.CreateCollation("NOCASE", (x, y) => string.Compare(x.TrimEnd(' '), y.TrimEnd(' '), StringComparison.OrdinalIgnoreCase));
        var likes = new Dictionary<string, Regex>();
        Regex Like(string pattern, string esc)
        {
            if (likes.TryGetValue(pattern + "\0" + esc, out var re)) return re;
            var sb = new StringBuilder("^");
            for (int i = 0; i < pattern.Length; i++)
            {
                char ch = pattern[i];
                if (esc != null && esc.Length > 0 && ch == esc[0] && i + 1 < pattern.Length) { sb.Append(Regex.Escape(pattern[++i].ToString())); continue; }
                int close = ch == '[' ? pattern.IndexOf(']', i + 2) : -1;
                if (ch == '%') sb.Append(".*");
                else if (ch == '_') sb.Append('.');
                else if (close > 0) { var cls = pattern[(i + 1)..close]; sb.Append('[').Append(cls.StartsWith("^") ? "^" + cls[1..].Replace("\\", "\\\\") : cls.Replace("\\", "\\\\")).Append(']'); i = close; }
                else sb.Append(Regex.Escape(ch.ToString()));
            }
            if (likes.Count > 2000) likes.Clear();
            return likes[pattern + "\0" + esc] = new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
        }
        // LIKE is always case-insensitive, even on a _CS or _BIN collation. SQL Server's LIKE
        // follows the collation.
        Fn("like", a => a[0] == null || a[1] == null ? null : Like(Conv.ToStr(a[0]), a.Length > 2 ? Conv.ToStr(a[2]) : null).IsMatch(Conv.ToStr(a[1])) ? 1L : 0L);
        Fn("tsql_convert", a => Convert_(SqlType.Parse(Conv.ToStr(a[0])), a[1], a.Length > 2 && a[2] != null ? Conv.ToLong(a[2]) : null));
        Fn("tsql_xml_value", a => XmlValue(a[0], Conv.ToStr(a[1]), Conv.ToStr(a[2])));
        Fn("tsql_left", a => a[0] == null || a[1] == null ? null : Conv.ToStr(a[0]) is var s && s.Length > (int)Conv.ToLong(a[1]) ? s[..(int)Math.Max(0, Conv.ToLong(a[1]))] : Conv.ToStr(a[0]));
        Fn("len", a => a[0] == null ? null : (long)Conv.ToStr(a[0]).TrimEnd(' ').Length);
        Fn("upper", a => Conv.ToStr(a[0])?.ToUpperInvariant());
        Fn("dateadd", a => DateAdd(a[0], a[1], a[2]));
        Fn("isnumeric", a => a[0] is long or double ? 1L : a[0] is string s && double.TryParse(s.Trim(), NumberStyles.Float | NumberStyles.AllowThousands | NumberStyles.AllowCurrencySymbol, CultureInfo.InvariantCulture, out _) ? 1L : 0L);
        Fn("hashbytes", a =>
        {
            // Strings are hashed as their code page 1252 bytes. SQL Server hashes nvarchar input
            // as its UTF-16 bytes, so the hash of an N'' value differs.
            if (a[1] == null) return null;
            var data = Conv.ToBytes(a[1]);
            return Conv.ToStr(a[0]).ToUpperInvariant() switch
            {
                "MD5" => MD5.HashData(data), "SHA1" or "SHA" => SHA1.HashData(data), "SHA2_256" => SHA256.HashData(data), "SHA2_512" => SHA512.HashData(data),
                _ => throw new SqlErr(50000, 16, 2, "HASHBYTES algorithm not supported.")
            };
        });
    }
}
