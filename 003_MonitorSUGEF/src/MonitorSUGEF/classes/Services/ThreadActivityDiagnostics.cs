using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace MonitorSUGEF.classes.Services
{
    /// <summary>What each worker (timerId) is doing now, for the monitor's thread list.</summary>
    public static class ThreadActivityDiagnostics
    {
        private static readonly ConcurrentDictionary<int, string> states = new ConcurrentDictionary<int, string>();

        public static void SetState(int timerId, string state, string reqid, string action)
        {
            states[timerId] = $"{DateTime.Now:HH:mm:ss} {state} {reqid} {action}".Trim();
        }

        public static SortedDictionary<int, string> GetStates()
        {
            return new SortedDictionary<int, string>(states);
        }
    }
}
