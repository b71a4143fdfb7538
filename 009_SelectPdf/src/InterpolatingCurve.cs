/*
 * Maps one input value to several outputs by moving each output from its start value toward its
 * end value along an exponential curve. The constructor passes a two-entry and an eight-entry
 * array to the base, sets the exponent to 1 and starts with four zero start values.
 */
#pragma warning disable

using System;

	internal sealed class InterpolatingCurve : PropertyHolderBase
	{
		protected float[] StartValues;

		protected float[] EndValues;

		private float exponent;

		public InterpolatingCurve(bool P_0) : base(new PropertyBag3())
		{
			this.exponent = 1f;
			base.Target(new ObjectArray2(new float[]
			{
				0f,
				1f
			}));
			base.Resource(new ObjectArray2(new float[]
			{
				0f,
				1f,
				0f,
				1f,
				0f,
				1f,
				0f,
				1f
			}));
			this.exponent = 1f;
			this.SetStart(new float[4]);
		}

		public float[] Start()
		{
			return this.StartValues;
		}

		public void SetStart(float[] P_0)
		{
			this.StartValues = P_0;
		}

		public float[] End()
		{
			return this.EndValues;
		}

		public void SetEnd(float[] P_0)
		{
			this.EndValues = P_0;
		}

		public float Exponent()
		{
			return this.exponent;
		}

		public void SetExponent(float P_0)
		{
			this.exponent = P_0;
		}

		internal float[] Interpolate(float[] P_0)
		{
			// The output count is half the Resource entries, which is four by default. Only P_0[0]
			// is used, so with start 0, end 1, exponent 2 and input 0.5 the output is 0.25.
			int num = base.Resource().GetCount() / 2;
			float[] array = new float[num];
			for (int i = 0; i < num; i++)
			{
				array[i] = this.Start()[i] + (float)Math.Pow((double)P_0[0], (double)this.exponent) * (this.End()[i] - this.Start()[i]);
			}
			return array;
		}
	}
