/*
 * Wraps a node reference together with the frame it belongs to.
 */
#nullable disable
using System.Text.Json;

internal sealed class NodeWrapper
{
	public NodeInfo Node { get; set; }

	internal sealed class NodeInfo
	{
		public string FrameId { get; set; }

		/// <summary>
		/// Kept as a raw JsonElement, so the id's number or string form is left unconverted here.
		/// </summary>
		public JsonElement BackendNodeId { get; set; }
	}
}
