/*
 * Captures a content descriptor and reads the timestamp from its header once at construction, then
 * serves that timestamp, an identifier and a label from the descriptor.
 */
using Microsoft.Extensions.Logging;
using System;

namespace Select.Pdf {
		internal sealed class SessionInfo {
		private ContentDescriptor descriptor ;
		private System.DateTime timestamp ;
		internal   SessionInfo ( ContentDescriptor source ) {
			descriptor = source ;
			try {
				timestamp = source . GetHeader ( ) . mmb ( ) ;
			}
			catch  ( System.Exception ) {
				// Any failure while reading the header timestamp aborts construction, so no
				// instance exists without one.
				throw new System.Exception ( StringResolver.Decode(-75586439) ) ;
			}
		}
	 	internal   System.DateTime GetTimestamp (  ) {
			return timestamp ;
		}
	 	internal   string GetIdentifier (  ) {
			return descriptor . GetSecondaryReference ( ) . iif ( ) ;
		}
	 	internal   string GetLabel (  ) {
			return descriptor . GetThirdEntry ( ) . rxc ( ) ;
		}
	 	internal   ContentDescriptor GetContext (  ) {
			return descriptor ;
		}
	}
}
