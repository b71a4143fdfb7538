	/// <summary>
	/// Gives callers a member-for-member copy sharing referenced objects with the original.
	/// </summary>
	internal sealed class CloneableNode2 : ElementProxy
	{
        /**
		 * <summary>
		 * Creates a shallow copy of this object.
		 * </summary>
		 */
		internal CloneableNode2 CloneShallow()
		{
			return (CloneableNode2)this.MemberwiseClone();
		}
	}
