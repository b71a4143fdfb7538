/*
 * Delegates every IVector member to a wrapped inner instance, so a subclass only has to override
 * the calls it wants to change and supply Locate(int, int). Each forwarding member is virtual and
 * returns the inner result unchanged. Apply(int, int) and Reset are the exceptions: they also
 * refresh CachedValue afterwards, and they are the only members here that change the wrapper's own
 * state.
 */
#pragma warning disable

using System;

	internal abstract class ForwardingWrapper : IVector
	{
		/// <summary>
		/// Holds the result of Normalize() taken right after the last Apply(int, int) or Reset. It
		/// keeps its default of zero until one of those runs.
		/// </summary>
		internal int CachedValue;

		internal IVector Inner;

		/// <summary>
		/// The one member with no forwarding body, so each subclass must produce the QuadNode
		/// itself.
		/// </summary>
		public abstract QuadNode Locate(int A_0, int A_1);

		internal ForwardingWrapper(IVector P_0)
		{
			this.Inner = P_0;
		}

		public virtual int Length()
		{
			return this.Inner.Length();
		}

		public virtual int Transform()
		{
			return this.Inner.Transform();
		}

		public virtual int Scale()
		{
			return this.Inner.Scale();
		}

		public virtual int Normalize()
		{
			return this.Inner.Normalize();
		}

		public virtual int Apply()
		{
			return this.Inner.Apply();
		}

		public virtual int Locate()
		{
			return this.Inner.Locate();
		}

		public virtual int Compute(int P_0)
		{
			return this.Inner.Compute(P_0);
		}

		public virtual int Transform(int P_0)
		{
			return this.Inner.Transform(P_0);
		}

		public virtual int Scale(int P_0)
		{
			return this.Inner.Scale(P_0);
		}

		public virtual int Normalize(int P_0)
		{
			return this.Inner.Normalize(P_0);
		}

		public virtual int Apply(int P_0)
		{
			return this.Inner.Apply(P_0);
		}

		public virtual int Locate(int P_0)
		{
			return this.Inner.Locate(P_0);
		}

		public virtual int Compute(int P_0, int P_1, int P_2)
		{
			return this.Inner.Compute(P_0, P_1, P_2);
		}

		public virtual int Transform(int P_0, int P_1, int P_2)
		{
			return this.Inner.Transform(P_0, P_1, P_2);
		}

		public virtual int Compute(int P_0, int P_1)
		{
			return this.Inner.Compute(P_0, P_1);
		}

		public virtual int Transform(int P_0, int P_1)
		{
			return this.Inner.Transform(P_0, P_1);
		}

		public virtual void Apply(int P_0, int P_1)
		{
			this.Inner.Apply(P_0, P_1);
			// Read after the inner call so the cached value reflects the changed state. Normalize
			// is virtual, so a subclass override is what gets cached.
			this.CachedValue = this.Normalize();
		}

		public virtual void Reset()
		{
			this.Inner.Reset();
			this.CachedValue = this.Normalize();
		}

		public virtual IntPoint Compute(IntPoint P_0)
		{
			return this.Inner.Compute(P_0);
		}

		public virtual int Scale(int P_0, int P_1)
		{
			return this.Inner.Scale(P_0, P_1);
		}

		public virtual int Normalize(int P_0, int P_1)
		{
			return this.Inner.Normalize(P_0, P_1);
		}

		public virtual int Measure(int P_0)
		{
			return this.Inner.Measure(P_0);
		}

		public virtual int Flush(int P_0)
		{
			return this.Inner.Flush(P_0);
		}

		public virtual IntPoint Transform(IntPoint P_0)
		{
			return this.Inner.Transform(P_0);
		}

		public virtual int Measure()
		{
			return this.Inner.Measure();
		}
	}
