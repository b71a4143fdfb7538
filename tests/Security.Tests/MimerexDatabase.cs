using System;
using System.IO;

namespace Security.Tests
{
    /// <summary>A Mimerex database of one test, made by the shipped script (stubs/SqlClient/schema/create-db.sh), dropped after it.</summary>
    public sealed class MimerexDatabase : IDisposable
    {
        public readonly string Name = "test_" + Guid.NewGuid().ToString("N");

        public MimerexDatabase(string version, string sql)
        {
            var created = TestEnv.Run("/bin/sh", Path.Combine(TestEnv.Root, "stubs/SqlClient/schema/create-db.sh") + " " + Name + " " + version);
            if (created.ExitCode != 0) throw new InvalidOperationException(created.Output);
            Query(sql);
        }

        public string ConnectionString => "Data Source=.;Initial Catalog=" + Name + ";Integrated Security=True";

        /// <summary>Runs SQL through psql; returns the rows, one a line, values split by |.</summary>
        public string Query(string sql)
        {
            var file = Path.Combine(TestEnv.NewTempDir(), "query.sql");
            File.WriteAllText(file, sql);
            var result = TestEnv.Run("psql", "-X -q -A -t -v ON_ERROR_STOP=1 -d " + Name + " -f " + file);
            if (result.ExitCode != 0) throw new InvalidOperationException(result.Output);
            return result.Output.Trim();
        }

        public void Dispose() => TestEnv.Run("dropdb", Name);
    }
}
