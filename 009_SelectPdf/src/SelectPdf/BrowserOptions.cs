/*
 * Holds the settings for connecting to and driving a browser, along with small mutable holders for
 * a context id, a tool list, a metrics report, proxy settings, an execution context and a name.
 * ArgumentBuilders builds two shared annotation holders on first request. ItemCollection13 keeps
 * the column cells of a DocumentTable. Columns added in bulk also append an empty Cell to every
 * body row, so rows keep pace with columns. ComputeWeight caches the summed cell thresholds, and
 * Distribute turns the thresholds into per-column widths by splitting the leftover space evenly
 * among cells without a set positive threshold.
 */
#nullable enable

#pragma warning disable SA1600

using System;
using System.Collections.Generic;

namespace SelectPdf {

	internal sealed class BrowserOptions : BrowserBase, IBrowserOptions {

		private bool acceptInsecureCerts;

		private string? browserWSEndpoint;

		private string? browserURL;

		private int slowMo;

		private ConnectWebSocketHandler? webSocketFactory;

		private ConnectAsyncHandler? transportFactory;

		private bool enqueueAsyncMessages;

		private Func<Target, bool>? targetFilter;

		private Action<IBrowser>? initAction;

		private bool handleDevToolsAsPage;

		private ProtocolVersion? protocol;

		private string[]? blockList;
		private string[]? allowlist;
		private Func<Target, bool>? isPageTarget;

		public bool AcceptInsecureCerts {
			get => acceptInsecureCerts;
			set => acceptInsecureCerts = value;
		}

		public string? BrowserWSEndpoint {
			get => browserWSEndpoint;
			set => browserWSEndpoint = value;
		}

		public string? BrowserURL {
			get => browserURL;
			set => browserURL = value;
		}

		public int SlowMo {
			get => slowMo;
			set => slowMo = value;
		}

		public ConnectWebSocketHandler? WebSocketFactory {
			get => webSocketFactory;
			set => webSocketFactory = value;
		}
		/// <summary>
		/// Network and issue reporting start enabled, while every other flag in this class starts
		/// false.
		/// </summary>
		private bool networkEnabled = true;

		public bool NetworkEnabled {
			get => networkEnabled;
			set => networkEnabled = value;
		}
		private bool issuesEnabled = true;

		public bool IssuesEnabled {
			get => issuesEnabled;
			set => issuesEnabled = value;
		}
		/// <summary>
		/// The viewport starts as DeviceMetrics.Default rather than null, so readers of
		/// DefaultViewport get a value even when it was never set.
		/// </summary>
		private DeviceMetrics defaultViewport = DeviceMetrics.Default;

		public DeviceMetrics DefaultViewport {
			get => defaultViewport;
			set => defaultViewport = value;
		}

		public ConnectAsyncHandler? TransportFactory {
			get => transportFactory;
			set => transportFactory = value;
		}
		/// <summary>
		/// Transport message queueing is on by default, while EnqueueAsyncMessages is off until
		/// set.
		/// </summary>
		private bool enqueueTransportMessages = true;

		public bool EnqueueTransportMessages {
			get => enqueueTransportMessages;
			set => enqueueTransportMessages = value;
		}

		public bool EnqueueAsyncMessages {
			get => enqueueAsyncMessages;
			set => enqueueAsyncMessages = value;
		}

		public Func<Target, bool>? TargetFilter {
			get => targetFilter;
			set => targetFilter = value;
		}
		private int protocolTimeout = 180000;

		public int ProtocolTimeout {
			get => protocolTimeout;
			set => protocolTimeout = value;
		}

		public Action<IBrowser>? InitAction {
			get => initAction;
			set => initAction = value;
		}

		public bool HandleDevToolsAsPage {
			get => handleDevToolsAsPage;
			set => handleDevToolsAsPage = value;
		}

		public ProtocolVersion? Protocol {
			get => protocol;
			set => protocol = value;
		}

		public string[]? BlockList {
			get => blockList;
			set => blockList = value;
		}

		public string[]? Allowlist {
			get => allowlist;
			set => allowlist = value;
		}

		/// <summary>
		/// Internal, unlike the other filters, so only code in this assembly can change how targets
		/// are classed as pages.
		/// </summary>
		internal Func<Target, bool>? IsPageTarget {
			get => isPageTarget;
			set => isPageTarget = value;
		}

		public BrowserOptions() {
		}
	}

	internal sealed class BrowserContextInfo2 {

		private string? browserContextId;

		public string? BrowserContextId {
			get => browserContextId;
			set => browserContextId = value;
		}
	}

	internal sealed class ToolsEventArgs : EventArgs {

		private readonly ToolDefinition[] tools;


		public ToolDefinition[] Tools {
			get => tools;
			init => tools = value;
		}
	}
	internal sealed class MetricsReport {

		private string? title;
		private List<Measurement>? metrics;

		public string? Title {
			get => title;
			set => title = value;
		}

		public List<Measurement>? Metrics {
			get => metrics;
			set => metrics = value;
		}
	}
	internal sealed class ProxySettings {

		private string? proxyServer;
		private string? proxyBypassList;


		public string? ProxyServer {
			get => proxyServer;
			set => proxyServer = value;
		}

		public string? ProxyBypassList {
			get => proxyBypassList;
			set => proxyBypassList = value;
		}
	}

	internal sealed class ContextHolder3 {

		private ExecutionContextInfo? context;

		public ExecutionContextInfo? Context {
			get => context;
			set => context = value;
		}
	}

	internal sealed class NamedItem3 {
		private string? name;

		public string? Name {
			get => name;
			set => name = value;
		}
	}

	internal sealed class ArgumentBuilders {

		private static string labelA = StringResolver.Decode(-75752350);
		private static string labelB = StringResolver.Decode(-75753336);

		private static AnnotationHolder? privateArgsA;


		private static AnnotationHolder? privateArgsB;

		/// <summary>
		/// The holder is built on the first call with the PRIVATE target and labelA, and every
		/// later call returns that same instance, so a change made through one caller is seen by
		/// all.
		/// </summary>
		public static AnnotationHolder GetPrivateArgsA() {
			if (privateArgsA == null) {
				privateArgsA = new AnnotationHolder();
				privateArgsA.SetTarget(KeyLabel.PRIVATE);
				privateArgsA.SetLabel(labelA);
			}
			return privateArgsA;
		}

		public static AnnotationHolder GetPrivateArgsB() {
			if (privateArgsB == null) {
				privateArgsB = new AnnotationHolder();
				privateArgsB.SetTarget(KeyLabel.PRIVATE);
				privateArgsB.SetLabel(labelB);
			}
			return privateArgsB;
		}
	}

	internal sealed partial class ItemCollection13 : System.Collections.IEnumerable {
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private DocumentTable table;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private float size;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private System.Collections.Generic.List<MouseInputState> cells = new();
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private float weight = float.MinValue;

		public ItemCollection13(DocumentTable column) {
			table = column;
			cells = new System.Collections.Generic.List<MouseInputState>();
		}

		[System.Runtime.CompilerServices.IndexerName("Item")]
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public MouseInputState this[int index] {
			// An out-of-range index throws IndexOutOfRangeException here, before the list is
			// touched.
			get {
				if (index < 0 || index >= this.Count()) {
					throw new System.IndexOutOfRangeException();
				}

				return cells[index];
			}
		}

		public int Count() => cells.Count;

		/// <summary>
		/// On first call the weight is the sum of the cell thresholds. If the table has a non-zero
		/// minimum column width that differs from that weight and nja() is false, the minimum wins
		/// and the table is marked layout-pending, which Distribute then reads. For example,
		/// thresholds summing to 120 with a minimum of 150 return 150.
		/// </summary>
		internal float ComputeWeight() {
			if (weight == float.MinValue) weight = SumWeights();

			if (table.GetMinimumColumnWidth() != 0 && weight != table.GetMinimumColumnWidth() && !table.GetTableProperties().nja()) {
				weight = table.GetMinimumColumnWidth();
				table.SetLayoutPending(true);
			}
			return weight;
		}

		internal void Clear() {
			cells.Clear();
		}

		public MouseInputState Add() {
			var c = new MouseInputState(table);
			cells.Add(c);
			return c;
		}

		/// <summary>
		/// Each new column also gets one empty Cell in every body row. For example, a = 2 with 3
		/// body rows adds 2 columns and 6 cells.
		/// </summary>
		public void FillWithNewItems(int a) {
			for (int i = 0; i < a; i++) {
				this.cells.Add(new(this.table));
				foreach (LayoutBox point in this.table.GetBodyRows()) {
					Cell paint = new();
					paint.aflo(string.Empty);
					point.GetChildren().ambz(paint);
				}
			}
		}

		public void AddExisting(MouseInputState cell) {
			if (cell == null) {
				throw new ArgumentNullException(StringResolver.Decode(-75612518));
			}
			this.cells.Add(cell);
		}
		/// <summary>
		/// Returns at once when the recorded size already equals targetCount. Otherwise it
		/// appends cells until there are targetCount, and then records targetCount.
		/// </summary>
		internal void SetSize(int targetCount) {
			if (size == targetCount)
				return;

			for (int c = cells.Count; c < targetCount; c++) {
				var cell = new MouseInputState(table);
				this.cells.Add(cell);
			}
			size = targetCount;
		}

		/// <summary>
		/// Column widths are computed on the table first, so each cell's threshold is current
		/// before it is summed.
		/// </summary>
		internal float SumWeights() {
			var sum = 0f;

			table.ComputeColumnWidths();

			for (int i = 0, count = cells.Count; i < count; ++i) {
				sum += cells[i].GetThreshold();
			}

			return sum;
		}

		/// <summary>
		/// In the first pass, cells with a set positive threshold keep it and take their share out
		/// of freeSpace. The rest count as auto-size. When layout is pending, freeSpace is
		/// non-negative and a cell has no set threshold, that cell's threshold is reset and its
		/// slot stays 0, so it is auto-sized too. Example: three cells, freeSpace 300, only the
		/// first set to 100. This gives [100, MinValue, MinValue], leaves 200 free and counts 2
		/// auto cells.
		/// </summary>
		internal float[] Distribute(float freeSpace) {
			var percents = new float[Count()];
			var autoSizeCellsCount = Count();

			for (var i = 0; i < Count(); ++i) {
				if (table.GetIsLayoutPending() && freeSpace >= 0 && !cells[i].isThresholdSet) {
					cells[i].SetThreshold(float.MinValue);
				} else {
					percents[i] = cells[i].GetThreshold();
					if (cells[i].GetThreshold() > 0 && cells[i].isThresholdSet) {
						freeSpace -= cells[i].GetThreshold();
						autoSizeCellsCount--;
					} else {
						percents[i] = float.MinValue;
					}
				}
			}

			// Every slot still at zero or below gets an equal share of what remains. In the
			// example each gets 200 / 2 = 100, giving [100, 100, 100].
			for (var i = 0; i < Count(); ++i) {
				var autoSize = freeSpace / autoSizeCellsCount;
				if (percents[i] <= 0) {
					percents[i] = autoSize;
				}
			}
			return percents;
		}

		/// <summary>
		/// Returns the struct enumerator boxed, so MoveNext and Current act on one shared copy
		/// during a foreach.
		/// </summary>
		public System.Collections.IEnumerator GetEnumerator() => new ItemEnumerator(this);

		private partial struct ItemEnumerator : System.Collections.IEnumerator {
			[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
			private ItemCollection13 collection;
			[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
			private int position;

			internal ItemEnumerator(ItemCollection13 target) {
				if (target == null) {
					throw new ArgumentNullException(StringResolver.Decode(-75612529));
				}

				collection = target;
				// Starting at -1 means the first MoveNext moves to index 0.
				position = -1;
			}

			public object Current {
				get {
					// The read goes through the collection's indexer, so a position outside the
					// cells throws IndexOutOfRangeException.
					this.apiq();
					return this.collection[this.position];
				}
			}

			public bool MoveNext() {
				position++;
				// Count is read on every step, so cells added during enumeration are visited.
				return this.position < this.collection.Count();
			}

			public void Reset() {
				position = -1;
			}
		}
	}
}
