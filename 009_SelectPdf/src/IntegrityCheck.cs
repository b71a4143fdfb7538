/*
 * Computes and caches a 64-bit identifier tied to this assembly. The value mixes the public key
 * token, the simple name and two metadata tokens. It returns 0 unless the direct caller is in this
 * assembly and the stack frame check passes. The value is kept in a locked HashState, where 0
 * means nothing is cached yet.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.CompilerServices;

internal static partial class IntegrityCheck
{
    private static HashState state = new HashState();

    /// <summary>
    /// NoInlining on these methods keeps GetCallingAssembly and the fixed frame depth in
    /// VerifyCallerFrame correct.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static long ComputeApplicationId()
    {
        // Verify our caller is ourselves
        if (Assembly.GetCallingAssembly() != typeof(IntegrityCheck).Assembly
             || !IsTrustedCaller()) return 0L;

        lock (state)
        {
            long id = state.GetValue();
            // Zero marks "not computed", so a result that happened to be zero would be recomputed
            // on every call.
            if (id == 0L)
            {
                Assembly executing = Assembly.GetExecutingAssembly();
                List<byte> sequentialData = new List<byte>();
                AssemblyName assemblyName;
                try
                {
                    assemblyName = executing.GetName();
                }
                catch
                {
                    // If GetName throws, the name is rebuilt by parsing FullName.
                    assemblyName = new AssemblyName(executing.FullName);
                }
                byte[] publicKeyToken = assemblyName.GetPublicKeyToken();
                // An empty token counts as none, so an unsigned assembly adds only its name bytes.
                if (publicKeyToken != null && publicKeyToken.Length == 0) publicKeyToken = null;
                if (publicKeyToken != null) sequentialData.AddRange(publicKeyToken);
                sequentialData.AddRange(System.Text.Encoding.Unicode.GetBytes(assemblyName.Name));
                int typeToken = GetMetadataToken(typeof(IntegrityCheck));
                int sourceToken = TokenSource.GetToken();
                // The bytes of both tokens are interleaved in this fixed order, and any change in
                // order changes the identifier.
                sequentialData.Add((byte)typeToken);
                sequentialData.Add((byte)sourceToken);
                sequentialData.Add((byte)(typeToken >> 8));
                sequentialData.Add((byte)(sourceToken >> 16));
                sequentialData.Add((byte)(typeToken >> 24));
                sequentialData.Add((byte)(sourceToken >> 24));
                sequentialData.Add((byte)(typeToken >> 16));
                sequentialData.Add((byte)(sourceToken >> 8));
                int count = sequentialData.Count;
                ulong hash = 0;
                // Each byte is added and mixed by shift-add and shift-xor steps, and the list
                // entry is cleared after it is used.
                for (int index = 0; index != count; index++)
                {
                    hash += sequentialData[index];
                    hash += hash << 20;
                    hash ^= hash >> 12;
                    sequentialData[index] = 0;
                }
                // Final mixing steps, followed by an XOR with a fixed constant.
                hash += hash << 6;
                hash ^= hash >> 22;
                hash += hash << 30;
                id = (long)hash;
                id ^= -5638551316987037797L;
                state.SetValue(id);
            }
            return id;
        }
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool IsTrustedCaller()
    {
        if (!VerifyCallerFrame()) return false;
        return true;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static bool VerifyCallerFrame()
    {
        System.Diagnostics.StackTrace trace = new System.Diagnostics.StackTrace();
        // Frame 0 is this method, 1 is IsTrustedCaller, 2 is ComputeApplicationId and 3 is its
        // caller, which must be declared in this assembly.
        System.Diagnostics.StackFrame frame = trace.GetFrame(3);
        MethodBase method = frame == null ? null : frame.GetMethod();
        Type declaringType = method == null ? null : method.DeclaringType;
        if (declaringType == typeof(RuntimeMethodHandle)) return false;
        if (declaringType == null) return false;
        if (declaringType.Assembly != typeof(IntegrityCheck).Assembly) return false;
        return true;
    }

    private static int GetMetadataToken(Type type)
    {
        return type.MetadataToken;
    }

    private sealed partial class HashState
    {
        private int first;
        private int second;

        /// <summary>
        /// Starts at zero, which ComputeApplicationId reads as "no identifier cached".
        /// </summary>
        internal HashState()
        {
            SetValue(0L);
        }
    }
}
