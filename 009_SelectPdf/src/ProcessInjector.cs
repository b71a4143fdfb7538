/*
 * Runs the rendering engine as a child process and carries out one conversion with it over two
 * pipes. The constructor fixes the executable path: either the producer named in the settings, or
 * a file found beside the entry or executing assembly. Refresh calls RunConversion once, or twice
 * for some non-ASCII subjects. RunConversion starts the child, writes the marshalled settings
 * structure and seven length-headed string fields, then reads a HeaderInfo reply. A reply error
 * code ends the run; otherwise data blocks, section records and optional secondary blocks fill
 * lists that callers read through the getters after checking IsFaulted.
 */
using global::System;
using global::System.Collections;
using global::System.Diagnostics;
using global::System.IO;
using global::System.Runtime.InteropServices;
using global::System.Security;
using global::System.Security.Principal;
using global::System.Text;
using global::System.Threading;

internal sealed partial class ProcessInjector
{
    /// <summary>
    /// Fills the shared code-to-message table used when the child's reply carries a positive error
    /// code; codes 0 through 8 have entries, and any other code gets a generic decoded message at
    /// the lookup.
    /// </summary>
    static ProcessInjector()
    {
        ProcessInjector.errorMessages = new Hashtable();
        ProcessInjector.syncRoot = new object();
        ProcessInjector.errorMessages[0] = StringResolver.Decode(-75732606);
        ProcessInjector.errorMessages[1] = StringResolver.Decode(-75734228);
        ProcessInjector.errorMessages[2] = StringResolver.Decode(-75734841);
        ProcessInjector.errorMessages[3] = StringResolver.Decode(-75734804);
        ProcessInjector.errorMessages[4] = StringResolver.Decode(-75734800);
        ProcessInjector.errorMessages[5] = StringResolver.Decode(-75734895);
        ProcessInjector.errorMessages[6] = StringResolver.Decode(-75734858);
        ProcessInjector.errorMessages[7] = StringResolver.Decode(-75734954);
        ProcessInjector.errorMessages[8] = StringResolver.Decode(-75735029);
    }

    /// <summary>
    /// Looks for the engine file beside the entry assembly, then beside the executing assembly,
    /// then in that folder's parent. The last folder tried is kept even when the file is not there,
    /// because existence is checked only in RunConversion. Any exception during the search is
    /// logged and empties the folder, so the path becomes the bare file name, since Path.Combine
    /// with an empty first part returns the second.
    /// </summary>
    public ProcessInjector(DocumentInfo settings)
    {
        string fileName = StringResolver.Decode(-75734999);
        this.settings = settings;
        string directory = string.Empty;
        try
        {
            string candidate = string.Empty;
            System.Reflection.Assembly entryAssembly = System.Reflection.Assembly.GetEntryAssembly();
            // GetEntryAssembly can return null; candidate then stays empty and the
            // executing-assembly branch runs.
            if (entryAssembly != null)
            {
                // EscapedCodeBase is a URI string; LocalPath turns it back into a file-system path
                // with escapes removed.
                Uri entryUri = new Uri(entryAssembly.EscapedCodeBase);
                directory = Path.GetDirectoryName(entryUri.LocalPath);
                candidate = Path.Combine(directory, fileName);
            }
            if (string.IsNullOrEmpty(candidate) || !File.Exists(candidate))
            {
                Uri executingUri = new Uri(System.Reflection.Assembly.GetExecutingAssembly().EscapedCodeBase);
                directory = Path.GetDirectoryName(executingUri.LocalPath);
                candidate = Path.Combine(directory, fileName);

                if (string.IsNullOrEmpty(candidate) || !File.Exists(candidate))
                {
                    // Steps one folder up from the executing assembly's folder; no existence check
                    // follows, so this path is used whether or not the file is there.
                    directory = Path.GetDirectoryName(directory);
                    candidate = Path.Combine(directory, fileName);
                }
            }

        }
        catch (Exception ex)
        {
            DiagnosticLog.Write(StringResolver.Decode(-75734992) + ex.Message);
            directory = string.Empty;
        }

        // A non-empty producer overrides the discovered path completely and leaves engineOption
        // empty. Only the discovered executable gets the decoded engine option, which is later
        // sent as the sixth string field.
        if (this.settings.GetProducer() != null && this.settings.GetProducer() != string.Empty)
        {
            this.executablePath = this.settings.GetProducer();
        }
        else
        {
            this.executablePath = Path.Combine(directory, fileName);
            this.engineOption = StringResolver.Decode(-75734541);
        }

    }

    /// <summary>
    /// Frees the shared buffer (FreeHGlobal ignores IntPtr.Zero, so no check is needed), closes
    /// each pipe handle that is non-zero, and kills and closes the child if it is still running.
    /// Kill and Close failures are swallowed so the remaining cleanup still runs.
    /// </summary>
    [SecuritySafeCritical]
    public void ReleaseHandles()
    {
        Marshal.FreeHGlobal(this.buffer);
        this.buffer = IntPtr.Zero;
        if (this.childInputRead != IntPtr.Zero)
        {
            NativeMethods2.ajce(this.childInputRead);
        }
        if (this.inputWrite != IntPtr.Zero)
        {
            NativeMethods2.ajce(this.inputWrite);
        }
        if (this.outputRead != IntPtr.Zero)
        {
            NativeMethods2.ajce(this.outputRead);
        }
        if (this.childOutputWrite != IntPtr.Zero)
        {
            NativeMethods2.ajce(this.childOutputWrite);
        }
        if (this.process != null && !this.process.HasExited)
        {
            try
            {
                this.process.Kill();
            }
            catch
            {
            }
            try
            {
                this.process.Close();
            }
            catch
            {
            }
            this.process = null;
        }
    }

    /// <summary>
    /// Caches the settings' subject as the form to send, so that when either the document id or the
    /// subject is plain ASCII, one run sends the subject unchanged. For example, id "abc" with
    /// subject "é" takes that single-run path.
    /// </summary>
    public void Refresh()
    {
        string subject = this.settings.GetSubject();
        this.currentSubject = subject;

        if (!ContainsNonAscii(this.settings.GetDocumentId()) || !ContainsNonAscii(subject))
        {
            this.RunConversion();
            return;
        }

        // Both forms become byte strings of at most 127 UTF-8 bytes. The prepared form is tried
        // first, and the raw form is kept for a possible retry.
        string preparedSubject = ToByteString(UnicodeQueryPreparer.PrepareQuery(subject));
        string rawSubject = ToByteString(subject);
        this.currentSubject = preparedSubject;
        this.RunConversion();

        // Retries only when the first run failed with engine error code 1 and the two forms really
        // differ. Clearing the error state and the three lists first keeps the failed run's
        // results from mixing with the retry's.
        if (this.faulted && this.errorCode == 1 && rawSubject != preparedSubject)
        {
            this.faulted = false;
            this.errorCode = 0;
            this.errorText = string.Empty;
            this.primaryBlocks.Clear();
            this.secondaryBlocks.Clear();
            this.sectionRecords.Clear();
            this.currentSubject = rawSubject;
            this.RunConversion();
        }
    }

    /// <summary>
    /// True when any UTF-16 code unit is above 127; null and empty strings count as ASCII.
    /// </summary>
    private static bool ContainsNonAscii(string value)
    {
        if (value == null)
        {
            return false;
        }
        for (int index = 0; index < value.Length; index++)
        {
            if (value[index] > 127)
            {
                return true;
            }
        }
        return false;
    }

    private static string ToByteString(string value)
    {
        byte[] bytes = Encoding.UTF8.GetBytes(value);
        if (bytes.Length > 127)
        {
            byte[] truncated = new byte[127];
            Array.Copy(bytes, truncated, 127);
            bytes = truncated;
        }
        char[] chars = new char[bytes.Length];
        for (int index = 0; index < bytes.Length; index++)
        {
            chars[index] = (char)bytes[index];
        }
        return new string(chars);
    }

    /// <summary>
    /// Performs one full exchange with a new child and records the outcome in faulted, errorText,
    /// errorCode, baseOffset and the result lists. Setup failures set errorText and return early
    /// after closing the handles opened so far. Pipe I/O failures are caught per stage, and
    /// anything else reaches the outer handler. It does not clear errorCode or the lists on entry,
    /// so Refresh does that before a retry.
    /// </summary>
    [SecuritySafeCritical]
    private void RunConversion()
    {
        object lockObject = ProcessInjector.syncRoot;
        bool lockTaken = false;
        this.faulted = false;
        // A missing executable is reported before any handle exists, so this path needs no
        // cleanup.
        if (!File.Exists(this.executablePath))
        {
            this.errorText = string.Format(StringResolver.Decode(-75734631), this.executablePath);
            this.faulted = true;
            return;
        }
        try
        {
            int processId = 0;
            try
            {
                // The static lock is held only while the pipes are created and the child is
                // started. Writing and reading happen after it is released, so separate instances
                // can exchange data at the same time.
                Monitor.Enter(lockObject, ref lockTaken);
                // One attribute block, sized from its own struct, is passed by ref to both pipe
                // creations.
                NativeMethods2.MappingSettings pipeAttributes = new NativeMethods2.MappingSettings
                {
                    ajck = (uint)Marshal.SizeOf(default(NativeMethods2.MappingSettings)),
                    ajcm = 1,
                    ajcl = IntPtr.Zero
                };
                // The first pair gives the child childInputRead to read from and keeps inputWrite
                // for writing. A zero return means failure, and the parameterless ajce supplies
                // the error number shown in the message.
                if (NativeMethods2.ajce(out this.childInputRead, out this.inputWrite, ref pipeAttributes, 8388608U) == 0)
                {
                    uint lastError = NativeMethods2.ajce();
                    this.errorText = string.Format(StringResolver.Decode(-75733084), lastError);
                    this.faulted = true;
                    return;
                }
                else
                {
                    // The second pair keeps outputRead for reading and gives the child
                    // childOutputWrite; on failure the first pair is closed before returning.
                    if (NativeMethods2.ajce(out this.outputRead, out this.childOutputWrite, ref pipeAttributes, 8388608U) == 0)
                    {
                        uint lastError = NativeMethods2.ajce();
                        this.errorText = string.Format(StringResolver.Decode(-75733084), lastError);
                        this.faulted = true;
                        NativeMethods2.ajce(this.childInputRead);
                        this.childInputRead = IntPtr.Zero;
                        NativeMethods2.ajce(this.inputWrite);
                        this.inputWrite = IntPtr.Zero;
                        return;
                    }
                    else
                    {
                        // Both calls act only on this process's own ends, inputWrite and
                        // outputRead, and both must return non-zero; otherwise all four handles
                        // are closed and the run faults.
                        if (NativeMethods2.ajce(this.inputWrite, 1U, 0U) != 0 && NativeMethods2.ajce(this.outputRead, 1U, 0U) != 0)
                        {
                            // The child's two ends go into the startup block, childOutputWrite in
                            // ajdd and childInputRead in ajdc, with bit 256 OR-ed into ajcy; the
                            // size field is filled from the struct itself.
                            NativeMethods2.ExtendedStartupInfo startupInfo = new NativeMethods2.ExtendedStartupInfo();
                            startupInfo.ajcn = (uint)Marshal.SizeOf<NativeMethods2.ExtendedStartupInfo>(startupInfo);
                            startupInfo.ajdd = this.childOutputWrite;
                            startupInfo.ajdc = this.childInputRead;
                            startupInfo.ajcy |= 256U;
                            NativeMethods2.ProcessInfo processInfo = new NativeMethods2.ProcessInfo();
                            // The first attempt duplicates the current Windows identity's token
                            // and starts the child with that copy. A failure in either step is
                            // only logged and leads to the tokenless start below.
                            IntPtr token = WindowsIdentity.GetCurrent().Token;
                            IntPtr duplicatedToken = IntPtr.Zero;
                            NativeMethods2.MappingSettings tokenAttributes = default(NativeMethods2.MappingSettings);
                            tokenAttributes.ajck = (uint)Marshal.SizeOf<NativeMethods2.MappingSettings>(tokenAttributes);
                            tokenAttributes.ajcm = 1;
                            tokenAttributes.ajcl = IntPtr.Zero;
                            bool started = true;
                            if (NativeMethods2.ajce(token, 268435456U, ref tokenAttributes, 2, 1, ref duplicatedToken) == 0)
                            {
                                uint lastError = NativeMethods2.ajce();
                                DiagnosticLog.Write(string.Format(StringResolver.Decode(-75734673), lastError));
                                started = false;
                            }
                            else if (NativeMethods2.ajce(duplicatedToken, this.executablePath, null, IntPtr.Zero, IntPtr.Zero, 1, 134217728U, IntPtr.Zero, null, ref startupInfo, out processInfo) == 0)
                            {
                                uint lastError = NativeMethods2.ajce();
                                DiagnosticLog.Write(string.Format(StringResolver.Decode(-75734722), lastError));
                                started = false;
                            }
                            // The tokenless start runs only when the token path failed. If it
                            // fails too, all four handles are closed and the run faults with the
                            // last error number.
                            if (!started && NativeMethods2.ajce(this.executablePath, null, IntPtr.Zero, IntPtr.Zero, 1, 134217728U, IntPtr.Zero, null, ref startupInfo, out processInfo) == 0)
                            {
                                uint lastError = NativeMethods2.ajce();
                                this.errorText = string.Format(StringResolver.Decode(-75751797), lastError);
                                this.faulted = true;
                                NativeMethods2.ajce(this.childInputRead);
                                this.childInputRead = IntPtr.Zero;
                                NativeMethods2.ajce(this.inputWrite);
                                this.inputWrite = IntPtr.Zero;
                                NativeMethods2.ajce(this.outputRead);
                                this.outputRead = IntPtr.Zero;
                                NativeMethods2.ajce(this.childOutputWrite);
                                this.childOutputWrite = IntPtr.Zero;
                                return;
                            }
                            else
                            {
                                // After a successful start, the child's two ends are closed in
                                // this process one at a time. If either close fails, the remaining
                                // handles of this process are closed and the run faults.
                                processId = (int)processInfo.ajci;
                                bool inputClosed = NativeMethods2.ajce(this.childInputRead) != 0;
                                if (!inputClosed)
                                {
                                    this.errorText = string.Format(StringResolver.Decode(-75733851), new object[0]);
                                    this.faulted = true;
                                    NativeMethods2.ajce(this.inputWrite);
                                    this.inputWrite = IntPtr.Zero;
                                    NativeMethods2.ajce(this.outputRead);
                                    this.outputRead = IntPtr.Zero;
                                    NativeMethods2.ajce(this.childOutputWrite);
                                    this.childOutputWrite = IntPtr.Zero;
                                    return;
                                }
                                bool outputClosed = NativeMethods2.ajce(this.childOutputWrite) != 0;
                                if (!outputClosed)
                                {
                                    this.errorText = string.Format(StringResolver.Decode(-75733894), new object[0]);
                                    this.faulted = true;
                                    NativeMethods2.ajce(this.inputWrite);
                                    this.inputWrite = IntPtr.Zero;
                                    NativeMethods2.ajce(this.outputRead);
                                    this.outputRead = IntPtr.Zero;
                                    return;
                                }
                                else
                                {
                                    // Closes the two handles returned in processInfo; from here on
                                    // the child is tracked only through processId.
                                    NativeMethods2.ajce(processInfo.ajcg);
                                    NativeMethods2.ajce(processInfo.ajch);
                                }
                            }
                        }
                        else
                        {
                            uint lastError = NativeMethods2.ajce();
                            this.errorText = string.Format(StringResolver.Decode(-75733979), lastError);
                            this.faulted = true;
                            NativeMethods2.ajce(this.childInputRead);
                            this.childInputRead = IntPtr.Zero;
                            NativeMethods2.ajce(this.inputWrite);
                            this.inputWrite = IntPtr.Zero;
                            NativeMethods2.ajce(this.outputRead);
                            this.outputRead = IntPtr.Zero;
                            NativeMethods2.ajce(this.childOutputWrite);
                            this.childOutputWrite = IntPtr.Zero;
                            return;
                        }
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(lockObject);
                }
            }
            // Outside the lock, the id is turned into a Process. GetProcessById throws when no
            // process with that id is running, for example if the child already exited, and that
            // case is reported as a fault.
            this.process = null;
            try
            {
                this.process = Process.GetProcessById(processId);
            }
            catch
            {
            }
            if (this.process == null)
            {
                this.errorText = string.Format(StringResolver.Decode(-75733535), new object[0]);
                this.faulted = true;
                NativeMethods2.ajce(this.inputWrite);
                NativeMethods2.ajce(this.outputRead);
            }
            else
            {
                int length = 0;
                // Returns unmanaged memory holding the settings structure and its byte length; a
                // zero pointer means it could not be built and faults the run.
                this.buffer = this.settings.MarshalInfoStructure(out length);

                if (this.buffer == IntPtr.Zero)
                {
                    this.errorText = string.Format(StringResolver.Decode(-75751787), new object[0]);
                    this.faulted = true;
                    NativeMethods2.ajce(this.inputWrite);
                    NativeMethods2.ajce(this.outputRead);
                }
                else
                {
                    try
                    {
                        try
                        {
                            int headerLength;
                            IntPtr headerBuffer;
                            // The write order is fixed and must match the order the child reads
                            // in. First comes the settings structure. Then title, author, subject,
                            // keywords, creator, engine option and document id follow, each as a
                            // header built by MarshalHeader from the field's length, followed by
                            // the field's bytes.
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());

                            headerLength = 0;
                            headerBuffer = IntPtr.Zero;
                            // Each field's buffer replaces the previous one only after that one is
                            // freed, so at most one field buffer and one header buffer are live at
                            // a time.
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            this.buffer = this.settings.MarshalUtf8String(this.settings.GetTitle(), out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            this.buffer = this.settings.MarshalUtf8String(this.settings.GetAuthor(), out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            // Sends the form Refresh chose, or the settings' subject when
                            // currentSubject is null. Unlike the fields around it, the subject
                            // uses the Latin-1 marshaller, which fits the byte strings built by
                            // ToByteString.
                            string subject = this.currentSubject ?? this.settings.GetSubject();

                            this.buffer = this.settings.MarshalLatin1String(subject, out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            // Keywords alone use the null-terminated UTF-8 marshaller.
                            this.buffer = this.settings.MarshalNullTerminatedUtf8(this.settings.GetKeywords(), out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            this.buffer = this.settings.MarshalUtf8String(this.settings.GetCreator(), out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            this.buffer = this.settings.MarshalUtf8String(this.engineOption, out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());

                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(this.buffer);
                            length = 0;
                            this.buffer = this.settings.MarshalUtf8String(this.settings.GetDocumentId(), out length);
                            headerLength = 0;
                            headerBuffer = this.settings.MarshalHeader(length, out headerLength);
                            this.WriteToPipe(this.inputWrite, headerBuffer, (uint)headerLength, this.settings.GetTimeout());
                            Marshal.FreeHGlobal(headerBuffer);
                            this.WriteToPipe(this.inputWrite, this.buffer, (uint)length, this.settings.GetTimeout());
                        }
                        catch (Exception ex)
                        {
                            // A write error or timeout faults the run, closes outputRead and kills
                            // the child if it is still running. The finally block below still
                            // frees the buffer and closes inputWrite.
                            this.errorText = string.Format(string.Format(StringResolver.Decode(-75751864), ex.Message), new object[0]);
                            this.faulted = true;
                            NativeMethods2.ajce(this.outputRead);
                            this.outputRead = IntPtr.Zero;
                            if (this.process != null && !this.process.HasExited)
                            {
                                try
                                {
                                    this.process.Kill();
                                }
                                catch
                                {
                                }
                                try
                                {
                                    this.process.Close();
                                }
                                catch
                                {
                                }
                                this.process = null;
                            }
                            return;
                        }
                    }
                    finally
                    {
                        // Runs after both success and failure, so inputWrite is always closed once
                        // input ends, and no later path closes it again.
                        Marshal.FreeHGlobal(this.buffer);
                        this.buffer = IntPtr.Zero;
                        NativeMethods2.ajce(this.inputWrite);
                        this.inputWrite = IntPtr.Zero;
                    }

                    // The reply begins with a fixed-size HeaderInfo read in one piece. Its size
                    // comes from Marshal.SizeOf, so the struct layout must match the bytes the
                    // child sends.
                    HeaderInfo header = default(HeaderInfo);
                    uint headerSize = (uint)Marshal.SizeOf(header);
                    this.buffer = IntPtr.Zero;
                    try
                    {
                        try
                        {
                            this.buffer = Marshal.AllocHGlobal((int)headerSize);
                            this.ReadFromPipe(this.outputRead, this.buffer, headerSize, this.settings.GetTimeout());
                            header = DocumentInfo.UnmarshalStructure(this.buffer);
                        }
                        catch (Exception ex2)
                        {
                            this.errorText = string.Format(StringResolver.Decode(-75751832), ex2.Message);
                            this.faulted = true;
                            // A failed header read kills a running child and closes outputRead,
                            // leaving no open handle behind.
                            if (this.process != null && !this.process.HasExited)
                            {
                                try
                                {
                                    this.process.Kill();
                                }
                                catch
                                {
                                }
                                try
                                {
                                    this.process.Close();
                                }
                                catch
                                {
                                }
                                this.process = null;
                            }
                            NativeMethods2.ajce(this.outputRead);
                            this.outputRead = IntPtr.Zero;
                            return;
                        }
                    }
                    finally
                    {
                        if (this.buffer != IntPtr.Zero)
                        {
                            Marshal.FreeHGlobal(this.buffer);
                            this.buffer = IntPtr.Zero;
                        }
                    }
                    // A positive aado is the engine's error code. It faults the run, looks up its
                    // message, and is stored for Refresh's retry check and for GetErrorDetails.
                    if (header.aado > 0)
                    {
                        // Codes outside the table give null here and fall back to a generic
                        // decoded message.
                        string message = ProcessInjector.errorMessages[header.aado] as string;
                        this.errorText = string.Format(string.Format(StringResolver.Decode(-75751933), (message != null) ? message : StringResolver.Decode(-75734353)), new object[0]);
                        this.errorCode = header.aado;
                        this.faulted = true;
                        if (this.process != null && !this.process.HasExited)
                        {
                            try
                            {
                                this.process.Kill();
                            }
                            catch
                            {
                            }
                            try
                            {
                                this.process.Close();
                            }
                            catch
                            {
                            }
                            this.process = null;
                        }
                        NativeMethods2.ajce(this.outputRead);
                        this.outputRead = IntPtr.Zero;
                    }
                    else
                    {
                        // On success aadp becomes the base offset, aadq counts the primary blocks,
                        // aadr counts the section records, and aads equal to 1 announces nine more
                        // blocks.
                        this.baseOffset = header.aadp;
                        for (int blockIndex = 0; blockIndex < header.aadq; blockIndex++)
                        {
                            // Each block is length-prefixed: a RemoteBlockHeader whose irq field
                            // gives the byte count, then that many bytes read into a new
                            // MemoryStream that a MemoryStreamHolder then owns.
                            uint blockHeaderSize = (uint)Marshal.SizeOf(default(RemoteBlockHeader));
                            this.buffer = Marshal.AllocHGlobal((int)blockHeaderSize);
                            this.ReadFromPipe(this.outputRead, this.buffer, blockHeaderSize, this.settings.GetTimeout());
                            uint blockSize = (uint)((RemoteBlockHeader)Marshal.PtrToStructure(this.buffer, typeof(RemoteBlockHeader))).irq;
                            Marshal.FreeHGlobal(this.buffer);
                            this.buffer = IntPtr.Zero;
                            MemoryStream blockStream = new MemoryStream();
                            this.ReadFromPipe(this.outputRead, blockStream, blockSize, this.settings.GetTimeout());

                            this.primaryBlocks.Add(new MemoryStreamHolder(blockStream));
                        }
                        // Section records follow all primary blocks as raw fixed-size structs, so
                        // this reading order must match the child's writing order.
                        for (int sectionIndex = 0; sectionIndex < header.aadr; sectionIndex++)
                        {
                            SectionRecord record = this.ReadSectionRecord();
                            this.sectionRecords.Add(record);
                        }
                        if (header.aads == 1)
                        {
                            // When the flag is set, exactly nine secondary blocks are read, each
                            // framed like a primary block.
                            for (int blockIndex = 0; blockIndex < 9; blockIndex++)
                            {
                                uint blockHeaderSize = (uint)Marshal.SizeOf(default(RemoteBlockHeader));
                                this.buffer = Marshal.AllocHGlobal((int)blockHeaderSize);
                                this.ReadFromPipe(this.outputRead, this.buffer, blockHeaderSize, this.settings.GetTimeout());
                                uint blockSize = (uint)((RemoteBlockHeader)Marshal.PtrToStructure(this.buffer, typeof(RemoteBlockHeader))).irq;
                                Marshal.FreeHGlobal(this.buffer);
                                this.buffer = IntPtr.Zero;
                                MemoryStream blockStream = new MemoryStream();
                                this.ReadFromPipe(this.outputRead, blockStream, blockSize, this.settings.GetTimeout());

                                this.secondaryBlocks.Add(new MemoryStreamHolder(blockStream));
                            }
                        }
                        // On success the child is closed but not killed.
                        NativeMethods2.ajce(this.outputRead);
                        this.outputRead = IntPtr.Zero;
                        try
                        {
                            this.process.Close();
                        }
                        catch
                        {
                        }
                        this.process = null;
                    }
                }
            }
        }
        catch (Exception ex3)
        {
            // Any exception not caught by an earlier stage lands here, such as a timeout while
            // reading blocks. It is logged with its stack trace. Collected blocks are disposed and
            // their entries set to null, section entries are set to null, and the list lengths
            // stay unchanged.
            DiagnosticLog.Write(StringResolver.Decode(-75751915) + ex3.Message + StringResolver.Decode(-75751888) + ex3.StackTrace);
            this.errorText = string.Format(StringResolver.Decode(-75734410), ex3.Message);
            this.faulted = true;
            int index = 0;
            while (index < this.primaryBlocks.Count)
            {
                if (this.primaryBlocks[index] != null)
                {
                    if (this.primaryBlocks[index] is MemoryStreamHolder)
                    {
                        (this.primaryBlocks[index] as MemoryStreamHolder).Dispose();
                    }
                    this.primaryBlocks[index] = null;
                }
                index++;
            }
            index = 0;
            while (index < this.secondaryBlocks.Count)
            {
                if (this.secondaryBlocks[index] != null)
                {
                    if (this.secondaryBlocks[index] is MemoryStreamHolder)
                    {
                        (this.secondaryBlocks[index] as MemoryStreamHolder).Dispose();
                    }
                    this.secondaryBlocks[index] = null;
                }
                index++;
            }
            index = 0;
            while (index < this.sectionRecords.Count)
            {
                this.sectionRecords[index] = null;
                index++;
            }
            try
            {
                // ReleaseHandles then frees the buffer, closes the handles and ends the child; its
                // own errors are ignored so the fault already recorded stands.
                this.ReleaseHandles();
            }
            catch
            {
            }
        }
    }

    /// <summary>
    /// Reads one four-byte integer through the shared buffer, in the machine's byte order as
    /// Marshal.ReadInt32 gives it, and frees the buffer before returning.
    /// </summary>
    private int ReadInt()
    {
        uint size = (uint)Marshal.SizeOf(typeof(int));
        this.buffer = Marshal.AllocHGlobal((int)size);
        this.ReadFromPipe(this.outputRead, this.buffer, size, this.settings.GetTimeout());
        int result = Marshal.ReadInt32(this.buffer);
        Marshal.FreeHGlobal(this.buffer);
        this.buffer = IntPtr.Zero;
        return result;
    }

    /// <summary>
    /// Reads exactly Marshal.SizeOf(SectionRecord) bytes and copies them into a managed
    /// SectionRecord before freeing the unmanaged buffer.
    /// </summary>
    private SectionRecord ReadSectionRecord()
    {
        uint size = (uint)Marshal.SizeOf(default(SectionRecord));
        this.buffer = IntPtr.Zero;
        this.buffer = Marshal.AllocHGlobal((int)size);
        this.ReadFromPipe(this.outputRead, this.buffer, size, this.settings.GetTimeout());
        SectionRecord record = (SectionRecord)Marshal.PtrToStructure(this.buffer, typeof(SectionRecord));
        Marshal.FreeHGlobal(this.buffer);
        this.buffer = IntPtr.Zero;
        return record;
    }


    /// <summary>
    /// Reads an integer length prefix and then that many bytes. The bytes are decoded with
    /// StreamReader's default encoding, which is UTF-8 unless a byte order mark says otherwise.
    /// </summary>
    private string ReadString()
    {
        uint size = (uint)this.ReadInt();
        MemoryStream memoryStream = new MemoryStream();
        this.ReadFromPipe(this.outputRead, memoryStream, size, this.settings.GetTimeout());
        return new StreamReader(memoryStream).ReadToEnd();
    }

    public byte[] GetPayload()
    {
        return this.payload;
    }

    public Process GetProcess()
    {
        return this.process;
    }

    /// <summary>
    /// Replaces the tracked child; ReleaseHandles and the fault paths kill whatever process is
    /// stored here.
    /// </summary>
    public void SetProcess(Process process)
    {
        this.process = process;
    }

    /// <summary>
    /// Runs the MemoryTransfer on a worker thread and waits up to timeout milliseconds. On timeout
    /// the thread is aborted and an exception is thrown, and an error reported by altr after
    /// completion throws with the text from alts. A GetTimeout value of uint.MaxValue casts to -1,
    /// which Join treats as an endless wait.
    /// </summary>
    private void ReadFromPipe(IntPtr handle, IntPtr target, uint length, uint timeout)
    {
        ProcessInjector.MemoryTransfer transfer = new ProcessInjector.MemoryTransfer(handle, target, length);
        Thread thread = new Thread(new ThreadStart(transfer.altq));
        thread.Start();
        if (!thread.Join((int)timeout))
        {
            try
            {
                thread.Abort();
            }
            catch
            {
            }
            throw new Exception(StringResolver.Decode(-75734512));
        }
        if (transfer.altr())
        {
            throw new Exception(string.Format(StringResolver.Decode(-75734468), transfer.alts()));
        }
    }

    /// <summary>
    /// Same timeout and error handling as the overload above, but the transfer fills a
    /// MemoryStream, so no buffer of the block's size has to be allocated first.
    /// </summary>
    private void ReadFromPipe(IntPtr handle, MemoryStream target, uint length, uint timeout)
    {
        ProcessInjector.MemoryTransfer transfer = new ProcessInjector.MemoryTransfer(handle, target, length);
        Thread thread = new Thread(new ThreadStart(transfer.altq));
        thread.Start();
        if (!thread.Join((int)timeout))
        {
            try
            {
                thread.Abort();
            }
            catch
            {
            }
            throw new Exception(StringResolver.Decode(-75734512));
        }
        if (transfer.altr())
        {
            throw new Exception(string.Format(StringResolver.Decode(-75734468), transfer.alts()));
        }
    }

    /// <summary>
    /// Counterpart of ReadFromPipe for writes: a MemoryWriter runs on its own thread, with its own
    /// timeout message, and altz and alua report a failed write.
    /// </summary>
    private void WriteToPipe(IntPtr handle, IntPtr source, uint length, uint timeout)
    {
        ProcessInjector.MemoryWriter writer = new ProcessInjector.MemoryWriter(handle, source, length);
        Thread thread = new Thread(new ThreadStart(writer.alty));
        thread.Start();
        if (!thread.Join((int)timeout))
        {
            try
            {
                thread.Abort();
            }
            catch
            {
            }
            throw new Exception(StringResolver.Decode(-75734049));
        }
        if (writer.altz())
        {
            throw new Exception(string.Format(StringResolver.Decode(-75732497), writer.alua()));
        }
    }

    public DocumentInfo GetSettings()
    {
        return this.settings;
    }

    public bool IsFaulted()
    {
        return this.faulted;
    }

    public string GetErrorText()
    {
        return this.errorText;
    }

    public int GetErrorCode()
    {
        return this.errorCode;
    }

    /// <summary>
    /// Appends one of two decoded hints only for engine error code 1 with a non-ASCII document id,
    /// choosing the hint by whether the subject is null or empty.
    /// </summary>
    public string GetErrorDetails()
    {
        string text = this.errorText;
        if (this.errorCode == 1 && this.settings != null && ContainsNonAscii(this.settings.GetDocumentId()))
        {
            string subject = this.settings.GetSubject();
            if (subject == null || subject.Length == 0)
            {
                text += StringResolver.Decode(-75751479);
            }
            else
            {
                text += StringResolver.Decode(-75751526);
            }
        }
        return text;
    }

    public int GetBaseOffset()
    {
        return this.baseOffset;
    }

    public ArrayList GetPrimaryBlocks()
    {
        return this.primaryBlocks;
    }

    public ArrayList GetSecondaryBlocks()
    {
        return this.secondaryBlocks;
    }

    public ArrayList GetSectionRecords()
    {
        return this.sectionRecords;
    }

    /// <summary>
    /// Decodes the first primary block as 40-byte entries. Each entry holds two Int32 values at
    /// offsets 0 and 4 and four doubles at 8, 16, 24 and 32, read in machine byte order by
    /// BitConverter. Bytes that do not fill a whole entry are ignored: 100 bytes give 100 / 40 = 2
    /// entries, and bytes 80 to 99 are skipped.
    /// </summary>
    public LayoutEntry[] ReadLayoutEntries()
    {
        MemoryStreamHolder holder;

        // Layout entries are decoded only when the settings title equals one specific decoded
        // value and at least one primary block exists; otherwise the result is an empty array.
        if (this.settings == null
            || (this.settings.GetTitle() != StringResolver.Decode(-75751571))
            || (this.primaryBlocks.Count == 0))
        {
            return (new LayoutEntry[0]);
        }

        // An entry that is not a MemoryStreamHolder yields no bytes and therefore zero entries.
        holder = (this.primaryBlocks[0] as MemoryStreamHolder);

        byte[] mapData = (holder == null ? (new byte[0]) : holder.ToBytes());
        LayoutEntry[] items = new LayoutEntry[mapData.Length / 40];

        for (int i = 0; i < items.Length; i++)
        {
            int offset = i * 40;

            items[i].nmn = BitConverter.ToInt32(mapData, offset + 0);
            items[i].nmo = BitConverter.ToInt32(mapData, offset + 4);
            items[i].nmp = BitConverter.ToDouble(mapData, offset + 8);

            items[i].nmq = BitConverter.ToDouble(mapData, offset + 16);
            items[i].nmr = BitConverter.ToDouble(mapData, offset + 24);
            items[i].nms = BitConverter.ToDouble(mapData, offset + 32);
        }
        return items;
    }

    /// <summary>
    /// Reset at the start of each RunConversion and set by any failing step; callers read it
    /// through IsFaulted.
    /// </summary>
    private bool faulted;

    private byte[] payload;

    private DocumentInfo settings;

    private static Hashtable errorMessages;

    /// <summary>
    /// Set only from a positive reply code; Refresh clears it before its retry.
    /// </summary>
    private int errorCode;

    /// <summary>
    /// The aadp value from the last successful reply header.
    /// </summary>
    private int baseOffset;

    /// <summary>
    /// Shared by all instances; held while pipes are created and the child is started.
    /// </summary>
    private static object syncRoot;

    private Process process;

    /// <summary>
    /// The subject form Refresh chose for the next run; when null, the settings' subject is sent.
    /// </summary>
    private string currentSubject;

    /// <summary>
    /// Results of the last run: primaryBlocks and secondaryBlocks hold MemoryStreamHolder objects,
    /// and sectionRecords holds boxed SectionRecord values.
    /// </summary>
    ArrayList primaryBlocks = new ArrayList();
    ArrayList secondaryBlocks = new ArrayList();
    ArrayList sectionRecords = new ArrayList();
    /// <summary>
    /// childInputRead and childOutputWrite are handed to the child, while inputWrite and outputRead
    /// stay with this process; IntPtr.Zero means not open.
    /// </summary>
    IntPtr childInputRead = IntPtr.Zero;
    IntPtr inputWrite = IntPtr.Zero;
    IntPtr outputRead = IntPtr.Zero;
    IntPtr childOutputWrite = IntPtr.Zero;
    /// <summary>
    /// Unmanaged scratch memory reused by every marshalling and reading step; readers free it and
    /// set it back to IntPtr.Zero.
    /// </summary>
    IntPtr buffer = IntPtr.Zero;
    string errorText = string.Empty;
    string executablePath = string.Empty;
    /// <summary>
    /// Sent as the sixth string field; non-empty only when the discovered executable is used.
    /// </summary>
    string engineOption = string.Empty;

    private sealed partial class MemoryTransfer
    {
        /// <summary>
        /// Holds the pipe handle, the destination and the byte count for one read. The pointer
        /// constructor sets altm and leaves altn null.
        /// </summary>
        public MemoryTransfer(IntPtr handle, IntPtr target, uint length)
        {
            this.altl = IntPtr.Zero;
            this.altm = IntPtr.Zero;
            this.altl = handle;
            this.altm = target;
            this.altp = length;
        }

        /// <summary>
        /// The stream constructor sets altn and leaves altm at IntPtr.Zero, so exactly one
        /// destination is set.
        /// </summary>
        public MemoryTransfer(IntPtr handle, MemoryStream target, uint length)
        {
            this.altl = IntPtr.Zero;
            this.altm = IntPtr.Zero;
            this.altl = handle;
            this.altn = target;
            this.altp = length;
        }

        private bool altk;

        private IntPtr altl;

        private IntPtr altm;

        private MemoryStream altn;

        private string alto;

        private uint altp;
    }

    private sealed partial class MemoryWriter
    {
        /// <summary>
        /// Holds the pipe handle, the source memory and the byte count for one write that
        /// WriteToPipe runs on a worker thread.
        /// </summary>
        public MemoryWriter(IntPtr handle, IntPtr source, uint length)
        {
            this.altu = IntPtr.Zero;
            this.altv = IntPtr.Zero;
            this.altu = handle;
            this.altv = source;
            this.altx = length;
        }

        private bool altt;

        private IntPtr altu;

        private IntPtr altv;

        private string altw;

        private uint altx;
    }
}
