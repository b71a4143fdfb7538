using System;
using Hangfire;
using Hangfire.InMemory;
using Mimerex.API.Context;

namespace Mimerex.API.Setting
{
    /// <summary>
    /// Gives the background job client the library enqueues its jobs with.
    /// </summary>
    public interface IBackgroundJobClientProvider
    {
        Func<IBackgroundJobClient> GetProvider();
    }

    /// <summary>
    /// What the host hands the library: its context, its database connection and its job client.
    /// </summary>
    public static class ProviderSetting
    {
        public static IApplicationContextProvider ApplicationContextProvider { get; set; }

        public static IDbConnectionProvider ConnectionProvider { get; set; }

        public static IBackgroundJobClientProvider BackgroundJobClientProvider { get; set; }
    }

    /// <summary>
    /// Begins and ends the library's use in a process: Init sets up the store of background jobs,
    /// which is kept in memory, and DisposeLibrary releases it.
    /// </summary>
    public static class LibraryLifecycle
    {
        private static InMemoryStorage _Storage;

        public static void Init()
        {
            JobStorage.Current = _Storage = new InMemoryStorage();
        }

        public static void DisposeLibrary()
        {
            _Storage?.Dispose();
            _Storage = null;
        }
    }
}

namespace Mimerex.API.Setting.Hangfire.MimerexBackgroundJob
{
    /// <summary>
    /// Makes the background job clients of a database. Jobs are kept in the library's in-memory
    /// store (LibraryLifecycle), so the connection string names no job storage.
    /// </summary>
    public static class MimerexBackgroundJobClientFactory
    {
        public static Func<global::Hangfire.IBackgroundJobClient> Invoke(string connectionString)
        {
            return () => new global::Hangfire.BackgroundJobClient(global::Hangfire.JobStorage.Current);
        }
    }
}
