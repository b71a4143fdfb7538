/*
 * Keeps a cache of log writers keyed by name, ignoring case, and a list of log entries with a
 * volatile pointer to the most recently added one. Each writer is an EventNotifier created with
 * this factory and its name, and each name gets at most one. Changes to the entry list lock on the
 * list itself, while Current reads the pointer without locking.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;

/// <summary>
/// Creates and caches log writers by name and keeps registered log entries.
/// </summary>
internal sealed class TypeResolver : ILoggerFactory
{
    /// <summary>
    /// Dictionary of all created log writers by name.
    /// </summary>
    private readonly Dictionary<string, ILogWriter> loggers =
        new Dictionary<string, ILogWriter>(StringComparer.OrdinalIgnoreCase);
    /// <summary>
    /// The registered log entries.
    /// </summary>
    public readonly IList<LogEntry> entries =
        new List<LogEntry>();
    /// <summary>
    /// The most recently added log entry.
    /// </summary>
    private volatile LogEntry current = null;

    public LogEntry Current()
    {
        return this.current;
    }
    /// <summary>
    /// Removes all registered log entries.
    /// </summary>
    public void Clear()
    {
        // The pointer is reset inside the lock, before the list is emptied.
        lock (entries)
        {
            this.ClearCurrent();
            this.entries.Clear();
        }
    }
    /// <summary>
    /// Forgets the most recently added log entry.
    /// </summary>
    public void ClearCurrent()
    {
        this.current = null;
    }
    /// <summary>
    /// Registers a new log entry and makes it the current one.
    /// </summary>
    public void Add(LogEntry fontCollection)
    {
        // The pointer is set before the lock is taken, so Current can return an entry briefly
        // before it appears in the list.
        this.current = fontCollection;
        lock (this.entries)
        {
            this.entries.Add(fontCollection);
        }
    }
    /// <summary>
    /// Gets the log writer for the given type, creating and caching it if needed.
    /// </summary>
    /// <param name="resourceType">
    /// The type whose full name is used.
    /// </param>
    public ILogWriter CreateLoggerForType(Type resourceType)
    {
        // A null type throws NullReferenceException here. Writers requested by type share the
        // cache with writers requested by the same full name.
        return this.CreateLoggerForName(resourceType.FullName);
    }
    /// <summary>
    /// Gets the log writer for the given name, creating and caching it if needed.
    /// </summary>
    /// <param name="resourceName">
    /// The name of the log writer.
    /// </param>
    public ILogWriter CreateLoggerForName(string resourceName)
    {
        ILogWriter apsi;
        /**
         * The lookup and the insertion are made while holding the
         * dictionary's SyncRoot lock.
         */
        lock (((System.Collections.ICollection)this.loggers).SyncRoot)
            if (!this.loggers.TryGetValue(resourceName, out apsi))
            {
                // Reached only when the lookup, made under SyncRoot, misses, so a writer created
                // by another thread is reused and each name maps to one instance in any letter
                // case.
                apsi = new EventNotifier(this, resourceName);
                this.loggers[resourceName] = apsi;
            }
        return apsi;
    }
}
