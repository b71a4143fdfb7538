/*
 * Event data naming which kind of Sibu update occurred; the kind is set once at construction and
 * cannot be changed afterwards.
 */
using System;

namespace Gartevo
{
    namespace Events
    {
        public class SibuUpdateEventArgs : EventArgs
        {
            public SibuUpdateDataType UpdateType { get; private set; }

            public SibuUpdateEventArgs(SibuUpdateDataType iUpdateType)
            {
                UpdateType = iUpdateType;
            }
        }
    }
}
