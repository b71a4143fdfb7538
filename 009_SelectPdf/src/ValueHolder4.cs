/// <summary>
/// Holds an object array by reference; the constructor and SetValues store the given array without
/// copying it.
/// </summary>
internal sealed class ValueHolder4
	{
		private object[] values;

		internal ValueHolder4(object[] values)
		{
			this.values = values;
		}

		public object[] GetValues()
		{
			return values;
		}

		public void SetValues(object[] values)
		{
			this.values = values;
		}
	}
