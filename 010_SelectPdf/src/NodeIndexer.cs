/*
 * Indexes a value graph into an int-keyed map, starting from the root. Collect expands lists item
 * by item and attribute sets key by key, and passes each child to Register.
 */
using System.Collections.Generic;

internal sealed partial class NodeIndexer {
	private System.Collections.Generic.IDictionary<int, Value> nodes;
	public NodeIndexer(Value root) {
		nodes = new System.Collections.Generic.Dictionary<int, Value>();
		Register(root);
	}
	/// <summary>
	/// Type code 1 is cast to a list, and codes 3 or 9 to an attribute set. Sets whose type entry
	/// equals AttributeKey.IgnoredType, and all other codes, add nothing.
	/// </summary>
	protected internal void Collect(Value value) { byte kind = value.GetTypeCode(); if (kind == 1) { NodeList list = (NodeList) value; for (int i = 0; i < list.GetCount(); i++) {
			Register(list.GetItem(i));
		} return; } if (kind == 3 || kind == 9) { AttributeSet set = (AttributeSet) value; if (!AttributeKey.IgnoredType.Equals(set.Get(AttributeKey.TypeKey))) { foreach (AttributeKey key in set.GetKeys()) {
				Register(set.Get(key));
			}
		} } }
	public System.Collections.Generic.IDictionary<int, Value> GetNodes() { return nodes; }
}
