/*
 * Runs a list of handlers over an input source and writes the result through a counting writer
 * that wraps the output stream. Every Write overload opens the file or stream it is given and
 * routes to WriteContext. WriteContext builds the context and error log, applies the handlers in
 * list order, submits a report and returns the snapshot flushed from the entry log. Options passed
 * to SetOptions replace the default entry log for later writes.
 */
using System.Collections.Generic;
using System.IO;

internal sealed partial class DocumentWriter {
	private static readonly ILogWriter Logger;
	private readonly System.Collections.Generic.List<BuilderBase> handlers = new System.Collections.Generic.List<BuilderBase>();
	/// <summary>
	/// Stays null until SetOptions is called; each WriteContext call then creates a fresh entry log
	/// with Basic access.
	/// </summary>
	private EntryLog options;
	private OutputLevel level;
	static DocumentWriter() { Logger = LogFactory.GetLogger(typeof(DocumentWriter)); }
	/// <summary>
	/// A null list leaves the writer with no handlers; otherwise the items go into the writer's own
	/// list.
	/// </summary>
	internal DocumentWriter(OutputLevel level, System.Collections.Generic.IList<BuilderBase> handlers) { this.level = level; if (handlers != null) {
			Checks.AddAll<BuilderBase>(this.handlers, handlers); } }
	/// <summary>
	/// Adding any handler switches the level to CUSTOM, and WriteContext uses that level to choose
	/// the compression preset it reports.
	/// </summary>
	public DocumentWriter AddHandler(BuilderBase handler) { level = OutputLevel.CUSTOM; handlers.Add(handler); return this; }
	private static EntryLog CreateDefaultOptions() { return new EntryLog(AccessLevel.Basic); }
	public Snapshot WriteFile(System.IO.FileInfo input, System.IO.FileInfo output) { using (InputSource source = new InputSource(input)) {
			// FileMode.Create truncates an existing output file.
			using (System.IO.FileStream stream = new System.IO.FileStream(output.FullName, System.IO.FileMode.Create)) {
				return WriteContext(source, stream);
			}
		} }
	public Snapshot WriteFileToStream(System.IO.FileInfo input, System.IO.Stream output) { using (InputSource source = new InputSource(input)) {
			return WriteContext(source, output);
		} }
	public Snapshot WriteStreamToFile(System.IO.Stream input, System.IO.FileInfo output) { using (InputSource source = new InputSource(input)) {
			using (System.IO.FileStream stream = new System.IO.FileStream(output.FullName, System.IO.FileMode.Create)) {
				return WriteContext(source, stream);
			}
		} }
	public Snapshot WriteStream(System.IO.Stream input, System.IO.Stream output) { using (InputSource source = new InputSource(input)) {
			return WriteContext(source, output);
		} }
	public Snapshot WriteContextToFile(InputSource source, System.IO.FileInfo output) { using (System.IO.FileStream stream = new System.IO.FileStream(output.FullName, System.IO.FileMode.Create)) {
			return WriteContext(source, stream);
		} }
	public Snapshot WriteContext(InputSource source, System.IO.Stream output) { Bootstrap.EnsureReady();
		ReportContext report = new DocumentWriter.WriteReport(); OutputCounter counter = new OutputCounter(); Snapshot snapshot;
		using (CountingWriter writer = new CountingWriter(output, counter)) {
			using (Context context = new Context(source, writer, (ContextSettings) new ContextSettings().WithReport(report))) {
				// The counter is stored in the log under a looked-up key, and every handler
				// receives that log. An empty handler list only logs a warning, and the write
				// still completes.
				EntryLog entries = options ?? CreateDefaultOptions(); ErrorLog log = new ErrorLog(entries); log.GetScope().Push(GetType().Name); log.SetValue(StringTable.Get(-1703356352), counter); if (Checks.IsEmpty<BuilderBase>(handlers)) { Logger.Warn(StringTable.Get(-1702906054)); }
				foreach (BuilderBase handler in handlers) {
					handler.Apply(context, log);
				}
				// Pops the name pushed above, so the log's scope stack is balanced again before
				// the report is submitted.
				log.GetScope().Pop();
				// The snapshot is flushed inside both using blocks, before the context and the
				// writer are disposed.
				ReportRegistry.GetInstance().Submit((ITitleProvider) CompressionPreset.ForLevel(level), (DocumentWriter.WriteReport) report, this.GetType()); snapshot = entries.Flush();
			}
		} return snapshot; }
	public void SetOptions(EntryLog options) { this.options = options; }
}
