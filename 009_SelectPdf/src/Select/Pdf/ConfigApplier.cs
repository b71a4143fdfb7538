/*
 * Restores parser state, adds a path segment using a count read from the operand stack, then calls
 * arrx on that stack.
 */
namespace Select.Pdf {
		internal sealed class ConfigApplier : PathBuilder3 {
		  public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser) {
			PathBuilder3 . RestoreState ( parser , 1 ) ;
			int count = parser . GetOperandStack ( ) . arsc ( ) ;
			PathBuilder3 . AddPathSegment ( parser , count , 0 ) ;
			parser . GetOperandStack ( ) . arrx ( ) ;
		}
	}
}
