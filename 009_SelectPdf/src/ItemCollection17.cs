/*
 * Presents a ShapeContainer as a list of PdfPage4 objects, checking for nulls and index ranges
 * before each call is passed on to the container, which holds all state. Count asks the container
 * every time, so the range checks also follow additions and removals made directly on the
 * container. Enumeration is non-generic and hands back whatever the container's enumerator yields.
 */
using System;
using System.Collections;

	///<summary>
	/// A list of <see cref="PdfPage4"/>s backed by a
	/// <see cref="ShapeContainer"/> that provides
	/// methods to add, insert or remove pages.
	///</summary>
	public sealed class ItemCollection17 : IEnumerable
    {
        /// <summary>
        /// This is the only field and is hidden from debugger variable windows; it is set in the
        /// constructor and read by every member.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ShapeContainer m_Tcontainer;

        internal ItemCollection17(ShapeContainer container) 
        {
            // A null container is refused at construction, so each member can reach the container
            // directly.
            if (container == null)
                throw new ArgumentNullException("metaimage cannot be null");

            m_Tcontainer = container;
        }

        /// <summary>
        /// Get the page at the given index in this
        /// <see cref="ItemCollection17"/>.
        /// </summary>
        /// <param name="phys">
        /// The index of the <see cref="PdfPage4"/>.
        /// counting starts at index 0.
        /// </param>
        ///
        /// <returns>
        /// The <see cref="PdfPage4"/>
        /// at the position index in this list
        /// </returns>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public PdfPage4 this[int phys]
        {
            get
            {
                // Valid indices run from 0 to Count() - 1; with an empty container every index,
                // including 0, throws ArgumentOutOfRangeException.
                if (phys < 0 || phys >= Count()) throw new ArgumentOutOfRangeException("phys");

                return m_Tcontainer[phys];
            }
        }

        ///<summary>
        ///The number of elements in this list.
        ///</summary>
        public int Count()
        { return m_Tcontainer.CountItems(); }

        ///<summary>
        /// Retrieves a <see cref="PdfPage4"/> from the underlying container.
        ///</summary>
        ///
        ///<returns>
        /// The <see cref="PdfPage4"/> provided by the underlying container.
        ///</returns>
        public PdfPage4 Last()
        { return m_Tcontainer.CreateChild(); }

        ///<summary>
        /// Inserts a page at the end of this list.
        ///</summary>
        ///
        ///<param name="value">
        /// The thing to be inserted into
        /// this list. Cannot be null.
        ///</param>
        ///
        ///<exception cref="ArgumentNullException">
        /// when the given object is null
        ///</exception>
        public void Add(PdfPage4 value)
        {
            // Null is rejected before the container is called, so AddChild never receives null
            // from this method.
            if (value == null)
                throw new ArgumentNullException("cannot add null pictures");

            this.m_Tcontainer.AddChild(value);
        }

        ///<summary>
        /// Insert a <see cref="PdfPage4"/>.
        ///</summary>
        ///
        ///<param name="offset">
        /// The subscript number to insert at.
        /// The valid range of this value is
        /// 0 ≤ index ≤ count.
        ///</param>
        ///<param name="value">
        /// The <see cref="PdfPage4"/> object to be inserted.
        ///</param>
        ///<exception cref="ArgumentOutOfRangeException">
        /// if the index is out of range
        ///</exception>
        ///<exception cref="ArgumentNullException">
        /// when the given object is null
        ///</exception>
        public void Insert(int offset, PdfPage4 value)
        {
            if (value == null)
                throw new ArgumentNullException("cannot add null pictures");
            // The null check comes first, so a null page at a bad offset reports the null. Unlike
            // the indexer, offset may equal Count(): with three pages, offset 3 passes the check
            // and is handed to InsertChild.
            if (offset < 0 || offset > Count())
                throw new ArgumentOutOfRangeException("phys");

            m_Tcontainer.InsertChild(offset, value);
        }

        /// <summary>
        /// Searches for the specified <see cref="PdfPage4"/>
        /// and returns its zero-based index within the list.
        /// </summary>
        ///<param name="p">
        /// <see cref="PdfPage4"/> to locate in this list
        ///</param>
        ///
        ///<returns>
        /// Index of the <see cref="PdfPage4"/> in this list
        ///</returns>
        ///<exception cref="ArgumentNullException">
        /// when the given object is null
        ///</exception>
        public int IndexOf(PdfPage4 p)
        {
            if (p == null)
                throw new ArgumentNullException("p");

            // The result is whatever IndexOfChild returns, with no translation for a page that is
            // absent.
            return m_Tcontainer.IndexOfChild(p);
        }

        ///<summary>
        /// Determines whether the specified <see cref="PdfPage4"/> is in this list.
        ///</summary>
        ///
        ///<param name="p">
        /// <see cref="PdfPage4"/> to locate in this list
        ///</param>
        ///
        ///<returns>
        /// <code>true</code> if <see cref="PdfPage4"/> found, or
        /// <code>false</code> otherwise
        ///</returns>
        ///
        ///<exception cref="ArgumentNullException">
        /// when the given object is null
        ///</exception>
        public bool Contains(PdfPage4 p)
        {
            if (p == null)
                throw new ArgumentNullException("p");

            // Membership is decided by the container's ContainsChild, not by scanning through the
            // indexer.
            return m_Tcontainer.ContainsChild(p);
        }

        ///<summary>
        /// Removes a specific <see cref="PdfPage4"/> from the list.
        ///</summary>
        ///
        ///<param name="p">
        /// <see cref="PdfPage4"/> to remove from this list
        ///</param>
        ///
        ///<exception cref="ArgumentNullException">
        /// when the given object is null
        ///</exception>
        public void Remove(PdfPage4 p)
        {
            if (p == null)
                throw new ArgumentNullException("p");

            // Removes by the page reference itself and does no range check, unlike RemoveAt below,
            // which removes by position.
            m_Tcontainer.RemoveChild(p);
        }
        ///<summary>
        /// Remove the element at the given <paramref name="position"/>.
        ///</summary>
        ///
        ///<param name="position">
        /// The subscript of the element to be removed.
        /// Valid provided range is
        /// 0 ≤ index ≤ count - 1
        ///</param>
        ///
        ///<exception cref="ArgumentOutOfRangeException">
        ///when the index is out of range
        ///</exception>
        public void RemoveAt(int position)
        {
            // The range is the same as the indexer's, 0 to Count() - 1, so an empty list rejects
            // every position.
            if (position < 0 || position >= Count())
                throw new ArgumentOutOfRangeException("position");

            m_Tcontainer.RemoveChildAt(position);
        }

        ///<summary>
        /// Removes all pages from the underlying container.
        ///</summary>
        public void Clear()
        {
            for (int i = Count() - 1; i >= 0; i--)
                m_Tcontainer.RemoveChildAt(i);
        }

        /// <summary>
        /// Generate an enumerator over the underlying container.
        /// </summary>
        ///
        /// <returns>
        /// The enumerator of the underlying container.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            // The ShapeContainer must implement IEnumerable, or the explicit cast throws
            // InvalidCastException. Only the non-generic interface is offered, so a foreach with a
            // typed loop variable casts each item.
            return ((IEnumerable)this.m_Tcontainer).GetEnumerator();
        }
    }
