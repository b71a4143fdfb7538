// Part of the SQL Server stand-in (see SqlConnection.cs): runs a T-SQL batch, as the code sends it,
// on PostgreSQL. The batch is split into statements. declare, if/else, begin…end, exec and the
// @variables they hold run here; every other statement is rewritten into PostgreSQL and sent
// through Npgsql with the variables and parameters it names:
//   [name] and #temp -> "name" and "#temp" (create table #t -> create temp table), N'x' -> 'x',
//   TOP n -> LIMIT n, isnull -> coalesce, like -> ilike (SQL Server compares without case),
//   a = b collate …_CI_AI -> ci_ai(a) = ci_ai(b), PIVOT -> aggregates with FILTER and GROUP BY,
//   ;with -> with recursive, insert t -> insert into t, DATEDIFF(N, …) -> datediff('N', …),
//   T-SQL type names -> PostgreSQL ones (bit -> smallint, which the reader gives back as bool).
// getutcdate, getdate, datediff, datalength, object_id, scope_identity and ci_ai are functions of
// the schema (schema/mimerex.sql).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Npgsql;

namespace Microsoft.Data.SqlClient
{
    internal enum TokenKind { Word, Variable, Name, String, Number, Symbol }

    internal class Token
    {
        public readonly TokenKind Kind;
        /// <summary>A variable's name is held lower-case without its @; a name or string without its quotes.</summary>
        public readonly string Text;

        public Token(TokenKind kind, string text)
        {
            Kind = kind;
            Text = text;
        }

        public Token(string symbolOrWord) : this(char.IsLetter(symbolOrWord[0]) ? TokenKind.Word : TokenKind.Symbol, symbolOrWord) { }

        public bool Is(string text) => (Kind == TokenKind.Word || Kind == TokenKind.Symbol) && string.Equals(Text, text, StringComparison.OrdinalIgnoreCase);

        public override string ToString()
        {
            switch (Kind)
            {
                case TokenKind.Name: return "\"" + Text.Replace("\"", "\"\"") + "\"";
                case TokenKind.String: return "'" + Text.Replace("'", "''") + "'";
                case TokenKind.Variable: return "@" + Text;
                default: return Text;
            }
        }
    }

    internal class TSqlBatch
    {
        static readonly string[] StatementWords = { "select", "insert", "update", "delete", "declare", "if", "else", "begin", "end", "exec", "execute", "create", "drop", "with" };

        readonly NpgsqlConnection session;
        /// <summary>The command's parameters and the batch's declared variables, by name without @.</summary>
        readonly Dictionary<string, SqlParameter> variables = new Dictionary<string, SqlParameter>(StringComparer.OrdinalIgnoreCase);
        List<Token> tokens;
        int pos;

        public readonly List<DataTable> Results = new List<DataTable>();
        public int RecordsAffected = -1;
        public int CommandTimeout = 30;

        public TSqlBatch(NpgsqlConnection session, IEnumerable<SqlParameter> parameters)
        {
            this.session = session;
            foreach (var parameter in parameters)
                variables[parameter.ParameterName.TrimStart('@')] = parameter;
        }

        public void Run(string batch)
        {
            tokens = Tokenize(batch);
            pos = 0;
            while (SkipSemicolons())
                RunStatement(true);
        }

        bool SkipSemicolons()
        {
            while (pos < tokens.Count && tokens[pos].Is(";")) pos++;
            return pos < tokens.Count;
        }

        /// <summary>Reads one statement (with the block or branches it governs) and runs it when run is true.</summary>
        void RunStatement(bool run)
        {
            var first = tokens[pos];
            if (first.Is("if"))
            {
                pos++;
                var condition = ReadStatement("if");
                bool yes = run && Condition(condition);
                SkipSemicolons();
                RunStatement(run && yes);
                if (SkipSemicolons() && tokens[pos].Is("else"))
                {
                    pos++;
                    SkipSemicolons();
                    RunStatement(run && !yes);
                }
            }
            else if (first.Is("begin"))
            {
                pos++;
                while (SkipSemicolons() && !tokens[pos].Is("end"))
                    RunStatement(run);
                pos++;
            }
            else
            {
                var statement = ReadStatement(first.Text.ToLowerInvariant());
                if (run) Execute(statement);
            }
        }

        /// <summary>
        /// Takes tokens up to where the next statement begins: a statement word at the outer level,
        /// except the select of insert … select, the statement after with's expressions, a select after
        /// union, or a with that gives table hints.
        /// </summary>
        List<Token> ReadStatement(string kind)
        {
            var statement = new List<Token>();
            bool mainPartSeen = kind != "insert" && kind != "with";
            int depth = 0, cases = 0;
            for (; pos < tokens.Count; pos++)
            {
                var token = tokens[pos];
                if (token.Is("(")) depth++;
                else if (token.Is(")")) depth--;
                else if (depth == 0 && token.Is("case")) cases++;
                else if (depth == 0 && cases > 0 && token.Is("end")) cases--;
                else if (statement.Count > 0 && depth == 0 && cases == 0 && token.Kind == TokenKind.Word)
                {
                    var word = token.Text.ToLowerInvariant();
                    var previous = statement[statement.Count - 1];
                    if (word == "values") mainPartSeen = true;
                    if (!StatementWords.Contains(word)
                        || word == "select" && (previous.Is("union") || previous.Is("all") || previous.Is("except") || previous.Is("intersect"))
                        || word == "with" && pos + 1 < tokens.Count && tokens[pos + 1].Is("("))
                    {
                        // part of this statement
                    }
                    else if (!mainPartSeen && (word == "select" || word == "insert" || word == "update" || word == "delete"))
                        mainPartSeen = word != "insert";
                    else
                        break;
                }
                else if (depth == 0 && cases == 0 && token.Is(";"))
                    break;
                statement.Add(token);
            }
            return statement;
        }

        void Execute(List<Token> statement)
        {
            var first = statement[0];
            if (first.Is("declare"))
            {
                Declare(statement);
                return;
            }
            if (first.Is("exec") || first.Is("execute"))
            {
                // exec [@result =] procedure arguments -> select procedure(arguments)
                string result = statement.Count > 2 && statement[1].Kind == TokenKind.Variable && statement[2].Is("=") ? statement[1].Text : null;
                int name = result == null ? 1 : 3;
                var call = new List<Token> { new Token("select"), statement[name], new Token("(") };
                call.AddRange(statement.Skip(name + 1));
                call.Add(new Token(")"));
                var table = Query(call);
                if (result != null) variables[result].Value = table.Rows[0][0];
                return;
            }

            // select @a = x, @b = y from … sets the variables from the last row
            var targets = new List<string>();
            if (first.Is("select"))
            {
                int depth = 0;
                for (int i = 1; i + 1 < statement.Count && !(depth == 0 && statement[i].Is("from")); i++)
                {
                    if (statement[i].Is("(")) depth++;
                    else if (statement[i].Is(")")) depth--;
                    else if (depth == 0 && statement[i].Kind == TokenKind.Variable && statement[i + 1].Is("=") && (statement[i - 1].Is("select") || statement[i - 1].Is(",")))
                    {
                        targets.Add(statement[i].Text);
                        statement.RemoveRange(i--, 2);
                    }
                }
            }
            var rows = Query(statement);
            if (targets.Count > 0)
            {
                if (rows.Rows.Count > 0)
                    for (int i = 0; i < targets.Count; i++)
                        variables[targets[i]].Value = rows.Rows[rows.Rows.Count - 1][i];
            }
            else if (rows != null)
                Results.Add(rows);
        }

        /// <summary>declare @name type[(size)], … adds the variables, NULL.</summary>
        void Declare(List<Token> statement)
        {
            for (int i = 1; i + 1 < statement.Count; i++)
            {
                if (statement[i].Kind != TokenKind.Variable || !(statement[i - 1].Is("declare") || statement[i - 1].Is(","))) continue;
                Enum.TryParse(statement[i + 1].Text, true, out SqlDbType type);
                variables[statement[i].Text] = new SqlParameter { ParameterName = statement[i].Text, SqlDbType = type, Value = DBNull.Value };
            }
        }

        bool Condition(List<Token> condition)
        {
            var query = new List<Token> { new Token("select"), new Token("case"), new Token("when") };
            query.AddRange(condition);
            query.AddRange(new[] { new Token("then"), new Token(TokenKind.Number, "1"), new Token("else"), new Token(TokenKind.Number, "0"), new Token("end") });
            return Convert.ToInt32(Query(query).Rows[0][0]) == 1;
        }

        /// <summary>Sends one statement; returns its rows, or null for a statement that gives none.</summary>
        DataTable Query(List<Token> statement)
        {
            var sql = Translate(statement);
            try
            {
                using (var command = new NpgsqlCommand(sql, session) { CommandTimeout = CommandTimeout })
                {
                    foreach (var name in statement.Where(t => t.Kind == TokenKind.Variable).Select(t => t.Text).Distinct())
                    {
                        if (!variables.TryGetValue(name, out var variable))
                            throw new SqlException("Must declare the scalar variable \"@" + name + "\".", null);
                        var (type, value) = variable.ToPostgreSql();
                        command.Parameters.Add(new NpgsqlParameter(name, type) { Value = value });
                    }
                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.FieldCount == 0)
                        {
                            if (reader.RecordsAffected >= 0) RecordsAffected = Math.Max(RecordsAffected, 0) + reader.RecordsAffected;
                            return null;
                        }
                        return Load(reader);
                    }
                }
            }
            catch (NpgsqlException e)
            {
                throw new SqlException(e.Message, e);
            }
        }

        static DataTable Load(NpgsqlDataReader reader)
        {
            var table = new DataTable();
            var bits = new List<int>();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                var name = reader.GetName(i) == "?column?" ? "" : reader.GetName(i);
                while (name != "" && table.Columns.Contains(name)) name += "1";
                var type = reader.GetFieldType(i);
                if (reader.GetDataTypeName(i) == "smallint")
                {
                    bits.Add(i);
                    type = typeof(bool);
                }
                table.Columns.Add(name, type == null || type == typeof(DBNull) ? typeof(object) : type);
            }
            var values = new object[reader.FieldCount];
            while (reader.Read())
            {
                reader.GetValues(values);
                foreach (int i in bits)
                    if (values[i] != DBNull.Value) values[i] = Convert.ToInt16(values[i]) != 0;
                table.Rows.Add(values);
            }
            return table;
        }

        static List<Token> Tokenize(string sql)
        {
            var list = new List<Token>();
            int i = 0, n = sql.Length;
            while (i < n)
            {
                char c = sql[i];
                int start = i;
                if (char.IsWhiteSpace(c))
                    i++;
                else if (c == '-' && i + 1 < n && sql[i + 1] == '-')
                    while (i < n && sql[i] != '\n') i++;
                else if (c == '/' && i + 1 < n && sql[i + 1] == '*')
                    i = sql.IndexOf("*/", i + 2) < 0 ? n : sql.IndexOf("*/", i + 2) + 2;
                else if (c == '\'' || c == '[' || c == '"' || (c == 'N' || c == 'n') && i + 1 < n && sql[i + 1] == '\'')
                {
                    if (c == 'N' || c == 'n') c = sql[++i];
                    char close = c == '[' ? ']' : c;
                    var text = new StringBuilder();
                    for (i++; i < n && (sql[i] != close || i + 1 < n && sql[i + 1] == close); i++)
                    {
                        text.Append(sql[i]);
                        if (sql[i] == close) i++;
                    }
                    i++;
                    list.Add(new Token(c == '\'' ? TokenKind.String : TokenKind.Name, text.ToString()));
                }
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
                {
                    for (i++; i < n && (char.IsLetterOrDigit(sql[i]) || "_@#$".IndexOf(sql[i]) >= 0); i++) ;
                    var word = sql.Substring(start, i - start);
                    list.Add(c == '#' ? new Token(TokenKind.Name, word)
                        : c == '@' && !word.StartsWith("@@") ? new Token(TokenKind.Variable, word.Substring(1).ToLowerInvariant())
                        : new Token(TokenKind.Word, word));
                }
                else if (char.IsDigit(c))
                {
                    for (i++; i < n && (char.IsDigit(sql[i]) || sql[i] == '.'); i++) ;
                    list.Add(new Token(TokenKind.Number, sql.Substring(start, i - start)));
                }
                else
                {
                    var pair = i + 1 < n ? sql.Substring(i, 2) : "";
                    i += pair == "<>" || pair == "!=" || pair == "<=" || pair == ">=" ? 2 : 1;
                    list.Add(new Token(TokenKind.Symbol, sql.Substring(start, i - start)));
                }
            }
            return list;
        }

        static string Translate(List<Token> statement)
        {
            var t = new List<Token>(statement);
            RewritePivot(t);
            RewriteCollate(t);
            RewriteTop(t);
            var sql = new StringBuilder();
            for (int i = 0; i < t.Count; i++)
            {
                var next = i + 1 < t.Count ? t[i + 1] : null;
                var text = t[i].ToString();
                if (t[i].Kind == TokenKind.Word)
                {
                    switch (t[i].Text.ToLowerInvariant())
                    {
                        case "isnull": text = "coalesce"; break;
                        case "like": text = "ilike"; break;
                        case "do": text = "\"do\""; break;
                        case "bit": text = "smallint"; break;
                        case "tinyint":
                        case "smallint": text = "int"; break;
                        case "nchar": text = "char"; break;
                        case "ntext": text = "text"; break;
                        case "datetime":
                        case "datetime2":
                        case "smalldatetime": text = "timestamp"; break;
                        case "uniqueidentifier": text = "uuid"; break;
                        case "nvarchar":
                        case "varchar":
                            text = "varchar";
                            if (next != null && next.Is("(") && t[i + 2].Is("max"))
                            {
                                text = "text";
                                i += 3;
                            }
                            break;
                        case "insert": if (next != null && !next.Is("into")) text = "insert into"; break;
                        case "table": if (i > 0 && t[i - 1].Is("create") && next != null && next.Text.StartsWith("#")) text = "temp table"; break;
                        case "with": if (i == 0) text = "with recursive"; break;
                        case "datediff": if (next != null && next.Is("(")) t[i + 2] = new Token(TokenKind.String, t[i + 2].Text); break;
                        case "dbo": if (next != null && next.Is(".")) { i++; continue; } break;
                    }
                }
                if (sql.Length > 0 && !t[i].Is(".") && !t[i - 1].Is(".")) sql.Append(' ');
                sql.Append(text);
            }
            return sql.ToString();
        }

        /// <summary>select top n … -> select … limit n, at the end of that select.</summary>
        static void RewriteTop(List<Token> t)
        {
            for (int i = 0; i + 2 < t.Count; i++)
            {
                int top = t[i + 1].Is("distinct") ? i + 2 : i + 1;
                if (!t[i].Is("select") || !t[top].Is("top")) continue;
                bool parenthesis = t[top + 1].Is("(");
                var count = t[parenthesis ? top + 2 : top + 1];
                t.RemoveRange(top, parenthesis ? 4 : 2);
                int end = top;
                for (int depth = 0; end < t.Count && !(t[end].Is(")") && depth-- == 0); end++)
                    if (t[end].Is("(")) depth++;
                t.InsertRange(end, new[] { new Token("limit"), count });
            }
        }

        /// <summary>a = b collate X_CI_AI (or like) -> ci_ai(a) = ci_ai(b); any other collate clause is dropped.</summary>
        static void RewriteCollate(List<Token> t)
        {
            for (int i = t.Count - 2; i > 0; i--)
            {
                if (!t[i].Is("collate")) continue;
                bool ignoreCaseAndAccents = t[i + 1].Text.EndsWith("_CI_AI", StringComparison.OrdinalIgnoreCase);
                t.RemoveRange(i, 2);
                int op = i - 1;
                for (int depth = 0; op > 0; op--)
                {
                    if (t[op].Is(")")) depth++;
                    else if (t[op].Is("(") && depth-- == 0) break;
                    else if (depth == 0 && (t[op].Is("=") || t[op].Is("like") || t[op].Is("<>") || t[op].Is("!=") || t[op].Is(",") || t[op].Is("and") || t[op].Is("or") || t[op].Is("where") || t[op].Is("on"))) break;
                }
                if (!ignoreCaseAndAccents || op <= 0 || !(t[op].Is("=") || t[op].Is("like") || t[op].Is("<>") || t[op].Is("!="))) continue;
                int left = op - 1;
                if (t[left].Is(")"))
                {
                    left = Opening(t, left);
                    if (left > 0 && t[left - 1].Kind == TokenKind.Word) left--;
                }
                while (left >= 2 && t[left - 1].Is(".")) left -= 2;
                t.Insert(i, new Token(")"));
                t.InsertRange(op + 1, new[] { new Token("ci_ai"), new Token("(") });
                t.Insert(op, new Token(")"));
                t.InsertRange(left, new[] { new Token("ci_ai"), new Token("(") });
            }
        }

        /// <summary>
        /// (source) alias pivot (agg(value) for column in ([a], [b])) -> (select groups, agg(value)
        /// filter (where column = 'a') "a", … from (source) alias group by groups), where the groups
        /// are the source's other output columns.
        /// </summary>
        static void RewritePivot(List<Token> t)
        {
            int pivot;
            while ((pivot = t.FindIndex(x => x.Is("pivot"))) > 1 && t[pivot + 1].Is("("))
            {
                var alias = t[pivot - 1];
                int sourceEnd = t[pivot - 2].Is("as") ? pivot - 3 : pivot - 2;
                int sourceStart = Opening(t, sourceEnd);
                int close = Closing(t, pivot + 1);
                int forAt = t.FindIndex(pivot, x => x.Is("for"));
                int inAt = t.FindIndex(forAt, x => x.Is("in"));
                var aggregate = t.GetRange(pivot + 2, forAt - pivot - 2);
                var column = t.GetRange(forAt + 1, inAt - forAt - 1);
                var values = t.GetRange(inAt + 2, close - inAt - 3).Where(x => !x.Is(",")).ToList();
                var source = t.GetRange(sourceStart, sourceEnd - sourceStart + 1);

                var groups = new List<Token>();
                for (int i = 2, depth = 0; i < source.Count - 1 && !(depth == 0 && source[i].Is("from")); i++)
                {
                    if (source[i].Is("(")) depth++;
                    else if (source[i].Is(")")) depth--;
                    var item = source[i];
                    if (depth == 0 && (source[i + 1].Is(",") || source[i + 1].Is("from")) && (item.Kind == TokenKind.Word || item.Kind == TokenKind.Name)
                        && !item.Text.Equals(aggregate[aggregate.Count - 2].Text, StringComparison.OrdinalIgnoreCase)
                        && !item.Text.Equals(column[column.Count - 1].Text, StringComparison.OrdinalIgnoreCase))
                        groups.Add(item);
                }

                var rewritten = new List<Token> { new Token("("), new Token("select") };
                foreach (var group in groups)
                    rewritten.AddRange(new[] { group, new Token(",") });
                foreach (var value in values)
                {
                    rewritten.AddRange(aggregate);
                    rewritten.AddRange(new[] { new Token("filter"), new Token("("), new Token("where") });
                    rewritten.AddRange(column);
                    rewritten.AddRange(new[] { new Token("="), new Token(TokenKind.String, value.Text), new Token(")"), new Token(TokenKind.Name, value.Text), new Token(",") });
                }
                rewritten[rewritten.Count - 1] = new Token("from");
                rewritten.AddRange(source);
                rewritten.AddRange(new[] { alias, new Token("group"), new Token("by") });
                rewritten.AddRange(groups.SelectMany((group, i) => i == 0 ? new[] { group } : new[] { new Token(","), group }));
                rewritten.Add(new Token(")"));
                t.RemoveRange(sourceStart, close - sourceStart + 1);
                t.InsertRange(sourceStart, rewritten);
            }
        }

        static int Opening(List<Token> t, int closing)
        {
            for (int i = closing - 1, depth = 0; i >= 0; i--)
            {
                if (t[i].Is(")")) depth++;
                else if (t[i].Is("(") && depth-- == 0) return i;
            }
            return 0;
        }

        static int Closing(List<Token> t, int opening)
        {
            for (int i = opening + 1, depth = 0; i < t.Count; i++)
            {
                if (t[i].Is("(")) depth++;
                else if (t[i].Is(")") && depth-- == 0) return i;
            }
            return t.Count - 1;
        }
    }
}
