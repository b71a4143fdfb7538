/// <summary>
/// Lazily sorted sequence over a source collection: nothing is read or sorted until the first
/// MoveNext, and each GetEnumerator call buffers the source again. The enumerator copies the items
/// into a buffer and asks Transform for an index sorter. It then yields the items in the order of
/// the returned indices and leaves the buffer itself unsorted. CreateOrderedEnumerable adds further
/// orderings by building a new stage over the same source.
/// </summary>
abstract class SourceSequence<T0> : IOrderableSequence<T0>, System.Collections.Generic.IEnumerable<T0>, System.Collections.IEnumerable
{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		internal System.Collections.Generic.IEnumerable<T0> source;

		/// <summary>
		/// The argument is the sorter of a following stage; the enumerator passes null, so the
		/// sorter it receives has no successor.
		/// </summary>
		internal abstract IndexSorter<T0> Transform(IndexSorter<T0> next);

		public System.Collections.Generic.IEnumerator<T0> GetEnumerator()
		{

				var enumerator = new Enumerator2(0);
				enumerator.owner = this;

				return enumerator;
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}

		IOrderableSequence<T0> IOrderableSequence<T0>.CreateOrderedEnumerable<TKey>(System.Func<T0, TKey> keySelector, System.Collections.Generic.IComparer<TKey> comparer, bool descending)
		{
				// The new stage is built over the original source, not over this sequence's sorted
				// output, and it records this sequence as its inner stage.
				var stage = new OrderByStage<T0, TKey>(this.source, keySelector, comparer, descending);
				stage.inner = this;

				return stage;
		}

		private sealed class Enumerator2 : System.Collections.Generic.IEnumerator<T0>, System.IDisposable, System.Collections.IEnumerator
		{

				/// <summary>
				/// Value 0 means MoveNext has not run yet, 1 means an item was just yielded, -1
				/// means running or finished, and -2 means disposed.
				/// </summary>
				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				private int state;

				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				private T0 current;

				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				public SourceSequence<T0> owner;

				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				private ArrayBuffer<T0> buffer;

				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				private int[] indices;

				[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
				private int position;

				[System.Diagnostics.DebuggerHidden]
				public Enumerator2(int state)
				{
						this.state = state;
				}

				[System.Diagnostics.DebuggerHidden]
				void System.IDisposable.Dispose()
				{
						this.buffer = default(ArrayBuffer<T0>);
						this.indices = null;
						this.state = -2;
				}

				bool System.Collections.IEnumerator.MoveNext()
				{
						int currentState = this.state;
						SourceSequence<T0> sequence = this.owner;

						switch (currentState)
						{
								case 0:
										this.state = -1;
										this.buffer = new ArrayBuffer<T0>(sequence.source);

										// An empty source returns false before any sorter is
										// built, and state stays -1, so every later call also
										// returns false.
										if (this.buffer.Count <= 0)
										{
												return false;
										}

										IndexSorter<T0> sorter = sequence.Transform(null);
										// Items are yielded through the index array. If
										// SortIndices returns 1, 2, 0 for the items 30, 10, 20,
										// the enumerator yields 10, 20, 30.
										this.indices = sorter.SortIndices(this.buffer.Items, this.buffer.Count);
										this.position = 0;
										break;
								case 1:
										this.state = -1;
										++this.position;
										break;
								default:
										return false;
						}

						if (this.position < this.buffer.Count)
						{
								this.current = this.buffer.Items[this.indices[this.position]];

								this.state = 1;
								return true;
						}

						// Reaching the end drops the indices and leaves state at -1, so further
						// calls return false and Current still holds the last item.
						this.indices = null;
						return false;
				}

				T0 System.Collections.Generic.IEnumerator<T0>.Current
				{

						[System.Diagnostics.DebuggerHidden]
						get
						{
							return this.current;
						}
				}

				[System.Diagnostics.DebuggerHidden]
				void System.Collections.IEnumerator.Reset()
				{
						throw new System.NotSupportedException();
				}

				object System.Collections.IEnumerator.Current
				{

						[System.Diagnostics.DebuggerHidden]
						get
						{
							return this.current;
						}
				}
		}
}
