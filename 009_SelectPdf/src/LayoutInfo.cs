/*
 * Plain holder for layout numbers, an offset list and a label, each read and written through its
 * own accessor pair with no checks. The numbers default to zero and the list and label to null.
 * SetOffsets keeps the caller's list, so later changes to that list show through Offsets().
 */
#pragma warning disable

using System.Collections.Generic;


	internal sealed class LayoutInfo
	{
		private int minimum;

		private int maximum;

		private int padding;

		private int spacing;

		private List<int[]> offsets;

		private string label;

		internal int Minimum()
		{
			return this.minimum;
		}

		internal void SetMinimum(int P_0)
		{
			this.minimum = P_0;
		}

		internal int Maximum()
		{
			return this.maximum;
		}

		internal void SetMaximum(int P_0)
		{
			this.maximum = P_0;
		}

		internal int Padding()
		{
			return this.padding;
		}

		internal void SetPadding(int P_0)
		{
			this.padding = P_0;
		}

		internal int Spacing()
		{
			return this.spacing;
		}

		internal void SetSpacing(int P_0)
		{
			this.spacing = P_0;
		}

		internal List<int[]> Offsets()
		{
			return this.offsets;
		}

		internal void SetOffsets(List<int[]> P_0)
		{
			this.offsets = P_0;
		}

		internal string Label()
		{
			return this.label;
		}

		internal void SetLabel(string P_0)
		{
			this.label = P_0;
		}
	}
