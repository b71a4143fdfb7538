/*
 * Event data carrying a value before and after a change, with both values of type T set in the
 * constructor.
 */
using System;

namespace SYTAREX.UI.Lists
{
    public class OldNewEventArgs<T> : EventArgs
    {
        private T m_newValue;
        private T m_oldValue;

        public OldNewEventArgs(T oldValue, T newValue)
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public T NewValue
        {
            get
            {
                return this.m_newValue;
            }
            // The setter is protected, so after construction only derived classes can change
            // either value.
            protected set
            {
                this.m_newValue = value;
            }
        }

        public T OldValue
        {
            get
            {
                return this.m_oldValue;
            }
            protected set
            {
                this.m_oldValue = value;
            }
        }
    }
}
