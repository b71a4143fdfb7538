/*
 * Serialises page drawing commands as text into one PdfStream2. Each call appends its operands,
 * each followed by a common separator string, then an operator token closed by a common terminator
 * string via AppendOperator. Output goes straight to the stream in call order and is never
 * buffered or reordered, so callers must issue operators in the order the content should read.
 * Coordinate pairs go through WritePoint, which converts y with PageCanvas.NegateY. PdfObject2,
 * ObjectArray2 and NumericValue values are written by passing this writer, as an IValueAccessor,
 * to their WriteTo methods.
 */
using System;
using System.Text;
using System.Collections;
using System.Drawing;

/// <summary>
/// Holds no state besides the target stream, so GetPosition and GetSize always reflect every write
/// made so far.
/// </summary>
internal sealed class PdfContentWriter : IValueAccessor {

	#region Methods

	/// <summary>
	/// The only state: set once in the constructor, never null afterwards, and handed out unchanged
	/// by GetContentStream.
	/// </summary>
	private PdfStream2 stream;
	/// <summary>
	/// A null stream is rejected here, so the write methods never need to check it themselves.
	/// </summary>
	public PdfContentWriter( PdfStream2 stream ) {
		if (stream == null)
			throw new ArgumentNullException( StringResolver.Decode( -75571912 ) );

		this.stream = stream;
	}

	/// <summary>
	/// colorSpaceName is not null-checked here, so a null argument throws when ToString is called,
	/// before anything is appended.
	/// </summary>
	public void WriteOperand( MatrixTransform3 colorSpaceName ) {
		this.stream.AppendString( colorSpaceName.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525735 ) );
	}

	/// <summary>
	/// Wraps the string in a PdfName and delegates, so the written text is whatever
	/// PdfName.ToString produces.
	/// </summary>
	public void DrawPageText( MeasuredText colorSpacePattern, string name, float value ) {
		this.DrawPageName( colorSpacePattern, new PdfName( name ), value );
	}

	/// <summary>
	/// colorSpacePattern must be non-null but is never written; the output is the name, then value
	/// formatted by NumericValue.FormatFloat, then the operator.
	/// </summary>
	public void DrawPageName( MeasuredText colorSpacePattern, PdfName name, float value ) {
		if (colorSpacePattern == null)
			throw new ArgumentNullException( StringResolver.Decode( -75571913 ) );

		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );

		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525749 ) );
	}

	/// <summary>
	/// Emits two operator lines for the same name, first with one operator and then with a second;
	/// WriteNameFlag chooses between these same two operators. source must be non-null but is not
	/// written.
	/// </summary>
	public void DrawText( DevToolsSessionBase source, PdfName dict ) {
		if (source == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572542 ) );

		this.stream.AppendString( dict.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75526015 ) );

		this.stream.AppendString( dict.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525986 ) );
	}

	/// <summary>
	/// Builds the line by hand, without AppendOperator: value, separator, a fixed token,
	/// terminator, which gives the same shape as an operator line.
	/// </summary>
	public void WriteNumber( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.stream.AppendString( StringResolver.Decode( -75525659 ) );
		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	public void Fill( float w ) {
		this.stream.AppendString( NumericValue.FormatFloat( w ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525724 ) );
	}

	public void Stroke( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525699 ) );
	}

	public void Clip( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525760 ) );
	}

	/// <summary>
	/// The enum is written as its underlying integer; for example, a member whose value is 2
	/// becomes the operand text 2.
	/// </summary>
	public void WriteRenderingIntent( DrawOperation operation ) {
		this.stream.AppendString( ( ( int )operation ).ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525738 ) );
	}

	public void WriteCoordinate( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525713 ) );
	}

	internal void LineTo( float m ) {
		this.stream.AppendString( NumericValue.FormatFloat( m ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525699 ) );
	}

	/// <summary>
	/// Writes an operator with no operands, so its output never depends on arguments.
	/// </summary>
	public void BeginPath() {
		this.AppendOperator( StringResolver.Decode( -75525800 ) );
	}

	/// <summary>
	/// MoveToPoint and MoveTo give identical output; the point goes through WritePoint, so y is
	/// converted by PageCanvas.NegateY first.
	/// </summary>
	public void MoveToPoint( PointF point ) {
		this.WritePoint( point );
		this.AppendOperator( StringResolver.Decode( -75525646 ) );
	}

	public void MoveTo( float x, float y ) {
		this.WritePoint( x, y );
		this.AppendOperator( StringResolver.Decode( -75525646 ) );
	}

	/// <summary>
	/// Same single-point shape as MoveTo, ending with a different operator.
	/// </summary>
	public void CurveToPoint( PointF point ) {
		this.WritePoint( point );
		this.AppendOperator( StringResolver.Decode( -75759538 ) );
	}

	public void CurveTo( float x, float y ) {
		this.WritePoint( x, y );
		this.AppendOperator( StringResolver.Decode( -75759538 ) );
	}

	/// <summary>
	/// This and the next two methods share one operator and differ only in where the operand comes
	/// from. A byte array is checked only for null, so an empty array writes just the two
	/// delimiters. A string rejects both null and empty. A TextValue is appended as its raw bytes.
	/// </summary>
	public void WriteInlineImageData( byte[] bytes, bool hex ) {
		this.CheckBytes( bytes );
		this.WriteStringBytes( bytes, hex );
		this.AppendOperator( StringResolver.Decode( -75525342 ) );
	}

	public void WriteStringOperand( string text, bool hex ) {
		this.CheckString( text );
		this.WriteStringText( text, hex );
		this.AppendOperator( StringResolver.Decode( -75525342 ) );
	}

	public void WriteStreamData( TextValue text ) {
		this.CheckText( text );
		this.WriteTextBytes( text );
		this.AppendOperator( StringResolver.Decode( -75525342 ) );
	}

	/// <summary>
	/// The array writes itself by receiving this writer in WriteTo; no separator is added before
	/// the operator.
	/// </summary>
	public void WriteArray( ObjectArray2 arr ) {
		if (arr == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572528 ) );

		arr.WriteTo( this );
		this.AppendOperator( StringResolver.Decode( -75525317 ) );
	}

	/// <summary>
	/// Appends caller text verbatim with no separator, then the operator that WriteArray also uses.
	/// </summary>
	internal void WriteRawOperator( string text ) {
		this.stream.AppendString( text );
		this.AppendOperator( StringResolver.Decode( -75525317 ) );
	}

	/// <summary>
	/// Same three operand forms as the group above, ending with a second shared operator.
	/// </summary>
	public void WriteHexData( byte[] bytes, bool hex ) {
		this.CheckBytes( bytes );
		this.WriteStringBytes( bytes, hex );
		this.AppendOperator( StringResolver.Decode( -75668445 ) );
	}

	public void WriteHexString( string text, bool hex ) {
		this.CheckString( text );
		this.WriteStringText( text, hex );
		this.AppendOperator( StringResolver.Decode( -75668445 ) );
	}

	public void WriteHexStream( TextValue text ) {
		this.CheckText( text );
		this.WriteTextBytes( text );
		this.AppendOperator( StringResolver.Decode( -75668445 ) );
	}

	/// <summary>
	/// The two numbers are written as a pair through WritePoint, so charSpacing passes through
	/// PageCanvas.NegateY like a y coordinate. The string operand and a third shared operator
	/// follow.
	/// </summary>
	public void WriteImageBytes( float wordSpacing, float charSpacing, byte[] message, bool hex ) {
		this.CheckBytes( message );

		this.WritePoint( wordSpacing, charSpacing );
		this.WriteStringBytes( message, hex );
		this.AppendOperator( StringResolver.Decode( -75673161 ) );
	}

	public void WriteImageString( float wordSpacing, float charSpacing, string text, bool hex ) {
		this.CheckString( text );

		this.WritePoint( wordSpacing, charSpacing );
		this.WriteStringText( text, hex );
		this.AppendOperator( StringResolver.Decode( -75673161 ) );
	}

	public void WriteImageStream( float wordSpacing, float charSpacing, TextValue text ) {
		this.CheckText( text );

		this.WritePoint( wordSpacing, charSpacing );
		this.WriteTextBytes( text );
		this.AppendOperator( StringResolver.Decode( -75673161 ) );
	}

	/// <summary>
	/// Writes an opening string, then each item, then a closing string and the operator shared with
	/// WriteArray. A null item throws ArgumentException mid-list, and the items already written
	/// stay in the stream.
	/// </summary>
	public void WriteOperandList( IList parameters ) {
		if (parameters == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572497 ) );

		this.stream.AppendString( StringResolver.Decode( -75684667 ) );

		foreach (object item in parameters) {
			if (item == null)
				throw new ArgumentException(
					StringResolver.Decode( -75572486 ), StringResolver.Decode( -75572605 )
				);

			// A NumericValue is written through IntValue() rather than FormatFloat, so it always
			// appears in integer form; a boxed int uses ToString.
			if (item is NumericValue) {
				this.stream.AppendString( ( item as NumericValue ).IntValue().ToString() );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			}
			else if (item is int) {
				this.stream.AppendString( item.ToString() );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			}
			else {
				// Other items go to WriteListItem, which appends a TextValue's raw bytes and
				// throws ArgumentException for types it does not handle.
				this.WriteListItem( item );
			}
		}

		this.stream.AppendString( StringResolver.Decode( -75684651 ) );

		this.AppendOperator( StringResolver.Decode( -75525317 ) );
	}

	public void EndText() {
		this.AppendOperator( StringResolver.Decode( -75525901 ) );
	}

	/// <summary>
	/// Appends the text and terminator with no separator or operator of its own, so the caller must
	/// supply a complete line.
	/// </summary>
	internal void WriteRawText( string text ) {
		this.stream.AppendString( text );
		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	public void BeginText() {
		this.AppendOperator( StringResolver.Decode( -75526050 ) );
	}

	/// <summary>
	/// Both null and empty throw ArgumentNullException. The raw string is written after a fixed
	/// prefix rather than through PdfName, and the line ends with the same operator as WriteName.
	/// </summary>
	public void WriteNamedOperator( string color ) {
		if (color == null || color == string.Empty)
			throw new ArgumentNullException( StringResolver.Decode( -75572578 ) );

		this.stream.AppendString( StringResolver.Decode( -75671065 ) );
		this.stream.AppendString( color );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525915 ) );
	}

	public void WriteName( PdfName name ) {
		if (name == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572587 ) );

		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525915 ) );
	}

	public void EndMarkedContent() {
		this.AppendOperator( StringResolver.Decode( -75526080 ) );
	}

	/// <summary>
	/// Prefixes a percent sign and a space and writes the result as one terminated line; null or
	/// empty text writes nothing. For text "a", the line is "% a" followed by the terminator.
	/// </summary>
	public void WriteComment( string text ) {
		if (text != null && text.Length > 0) {
			StringBuilder builder = new StringBuilder();

			builder.Append( '\x0025' );
			builder.Append( '\x0020' );
			builder.Append( text );

			this.AppendOperator( builder.ToString() );
		}
	}

	public void WriteOffset( PointF point ) {
		this.WriteOffsetXY( point.X, point.Y );
	}

	/// <summary>
	/// A single point through WritePoint, followed by its own operator.
	/// </summary>
	public void WriteOffsetXY( float x, float y ) {
		this.WritePoint( x, y );
		this.AppendOperator( StringResolver.Decode( -75685688 ) );
	}

	public void CurveToPoints( PointF point1, PointF point2, PointF point3 ) {
		this.CurveToCoords( point1.X, point1.Y, point2.X, point2.Y, point3.X, point3.Y );
	}

	/// <summary>
	/// Writes six numbers, each y converted by PageCanvas.NegateY, before a single operator.
	/// </summary>
	public void CurveToCoords( float x1, float y1, float x2, float y2, float x3, float y3 ) {
		this.WritePoint( x1, y1 );
		this.WritePoint( x2, y2 );
		this.WritePoint( x3, y3 );

		this.AppendOperator( StringResolver.Decode( -75684914 ) );
	}

	public void CurveToPointsClose( PointF p0, PointF p1, bool close ) {
		this.CurveToRect( p0.X, p0.Y, p1.X, p1.Y, close );
	}

	/// <summary>
	/// Two points, then one of two operators chosen by close; both choices take the same operands.
	/// </summary>
	public void CurveToRect( float x0, float y0, float x1, float y1, bool close ) {
		this.WritePoint( x0, y0 );
		this.WritePoint( x1, y1 );

		if (close)
			this.AppendOperator( StringResolver.Decode( -75685388 ) );
		else
			this.AppendOperator( StringResolver.Decode( -75685849 ) );
	}

	public void LineToPoint( PointF p0 ) {
		this.LineToXY( p0.X, p0.Y );
	}

	public void LineToXY( float x, float y ) {
		this.WritePoint( x, y );
		this.AppendOperator( StringResolver.Decode( -75685075 ) );
	}

	public void Rectangle( RectangleF rect ) {
		this.RectangleCoords( rect.X, rect.Y, rect.Width, rect.Height );
	}

	/// <summary>
	/// Width and height also go through WritePoint, so height is converted by PageCanvas.NegateY
	/// just as y is. For example, (10, 20, 30, 40) writes 10, NegateY(20), 30, NegateY(40) before
	/// the operator.
	/// </summary>
	public void RectangleCoords( float x, float y, float width, float height ) {
		this.WritePoint( x, y );
		this.WritePoint( width, height );

		this.AppendOperator( StringResolver.Decode( -75526144 ) );
	}

	/// <summary>
	/// The same operator string is also emitted first by WriteFlagGroup.
	/// </summary>
	public void ClosePath() {
		this.AppendOperator( StringResolver.Decode( -75685055 ) );
	}

	public void ClosePathStroke() {
		this.AppendOperator( StringResolver.Decode( -75685055 ) );
	}

	/// <summary>
	/// Appends a base token, adds a suffix only when stroke is true, and terminates the line by
	/// hand, so one operator is written whose text depends on the flag.
	/// </summary>
	public void WriteBoolOperator( bool stroke ) {
		this.stream.AppendString( StringResolver.Decode( -75684961 ) );

		if (stroke)
			this.stream.AppendString( StringResolver.Decode( -75662560 ) );

		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	public void EndPathOperator() {
		this.AppendOperator( StringResolver.Decode( -75685778 ) );
	}

	/// <summary>
	/// Same construction as WriteBoolOperator with a different base token.
	/// </summary>
	public void WriteBoolOperatorAlt( bool stroke ) {
		this.stream.AppendString( StringResolver.Decode( -75685317 ) );

		if (stroke)
			this.stream.AppendString( StringResolver.Decode( -75662560 ) );

		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	public void NewLine() {
		this.AppendOperator( StringResolver.Decode( -75685802 ) );
	}

	/// <summary>
	/// Same construction again with a third base token.
	/// </summary>
	public void WriteFlagOperator( bool stroke ) {
		this.stream.AppendString( StringResolver.Decode( -75685341 ) );

		if (stroke)
			this.stream.AppendString( StringResolver.Decode( -75662560 ) );

		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	/// <summary>
	/// Emits two lines: the operator ClosePath writes, then WriteBoolOperator's base token with the
	/// optional suffix. WriteFlagGroup(b) therefore writes exactly what ClosePath() followed by
	/// WriteBoolOperator(b) would.
	/// </summary>
	public void WriteFlagGroup( bool isCharacter ) {
		this.AppendOperator( StringResolver.Decode( -75685055 ) );
		this.stream.AppendString( StringResolver.Decode( -75684961 ) );

		if (isCharacter)
			this.stream.AppendString( StringResolver.Decode( -75662560 ) );

		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	/// <summary>
	/// Writes a base token with the optional suffix, then a separator and the token Restore emits,
	/// all on one terminated line, so a single call yields two operators.
	/// </summary>
	public void WriteFlagBlock( bool stroke ) {
		this.stream.AppendString( StringResolver.Decode( -75685414 ) );

		if (stroke)
			this.stream.AppendString( StringResolver.Decode( -75662560 ) );

		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.stream.AppendString( StringResolver.Decode( -75682949 ) );
		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	public void Restore() {
		this.AppendOperator( StringResolver.Decode( -75682949 ) );
	}

	public void Save() {
		this.AppendOperator( StringResolver.Decode( -75685716 ) );
	}

	public void Concat() {
		this.AppendOperator( StringResolver.Decode( -75685724 ) );
	}

	/// <summary>
	/// Same shape as WriteOperand with a different operator, but a null transform is rejected
	/// before anything is appended.
	/// </summary>
	public void WriteOperandEnd( MatrixTransform3 c ) {
		if (c == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572576 ) );

		this.stream.AppendString( c.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75668017 ) );
	}

	public void WriteScalar( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75685438 ) );
	}

	/// <summary>
	/// Line cap and line join are both written as the enum's underlying integer.
	/// </summary>
	public void WriteLineCap( LineCapKind cap ) {
		this.stream.AppendString( ( ( int )cap ).ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75661744 ) );
	}

	public void WriteLineJoin( LineJoinKind join ) {
		this.stream.AppendString( ( ( int )join ).ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75661736 ) );
	}

	public void WriteLineWidth( float value ) {
		this.stream.AppendString( NumericValue.FormatFloat( value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75685696 ) );
	}

	/// <summary>
	/// Wraps the floats in ObjectArray2 and the offset in NumericValue so that both write
	/// themselves through WriteTo with this writer.
	/// </summary>
	public void WriteDashPattern( float[] arr, float offset ) {
		ObjectArray2 array = new ObjectArray2( arr );
		NumericValue value = new NumericValue( offset );

		this.WriteDashArray( array, value );
	}

	/// <summary>
	/// A separator follows the array and another follows the offset, then the operator. For {3, 2}
	/// with offset 0, the result is the array's own text, separator, the offset's text, separator,
	/// operator.
	/// </summary>
	private void WriteDashArray( ObjectArray2 arr, NumericValue offset ) {
		arr.WriteTo( this );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		offset.WriteTo( this );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75684907 ) );
	}

	/// <summary>
	/// name is not null-checked. The line is a fixed prefix, the reference's ToString text, a
	/// separator and the operator.
	/// </summary>
	public void WriteReference( PdfReference name ) {
		this.stream.AppendString( StringResolver.Decode( -75671065 ) );
		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75526097 ) );
	}

	/// <summary>
	/// The int is converted to float before FormatFloat, so values above 2^24 lose precision:
	/// 16777217 becomes 16777216 as a float.
	/// </summary>
	public void WriteInteger( int value ) {
		this.stream.AppendString( NumericValue.FormatFloat( ( float )value ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75685012 ) );
	}

	public void WriteNameOperator( PdfName name ) {
		if (name == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572545 ) );

		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75526043 ) );
	}

	/// <summary>
	/// Ends with the same operator as WriteNameOperator but writes a fixed prefix and the raw
	/// string; null or empty throws ArgumentNullException.
	/// </summary>
	public void WriteStringValue( string name ) {
		if (name == null || name == string.Empty)
			throw new ArgumentNullException( StringResolver.Decode( -75572662 ) );

		this.stream.AppendString( StringResolver.Decode( -75671065 ) );
		this.stream.AppendString( name );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75526043 ) );
	}

	public void WriteStringFlag( string name, bool flag ) {
		this.WriteNameFlag( new PdfName( name ), flag );
	}

	/// <summary>
	/// Writes the name, a separator and one of the two operators DrawText emits; true picks the one
	/// DrawText writes first.
	/// </summary>
	public void WriteNameFlag( PdfName name, bool flag ) {
		if (name == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572671 ) );

		string str;

		if (flag)
			str = StringResolver.Decode( -75526015 );
		else
			str = StringResolver.Decode( -75525986 );

		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.stream.AppendString( str );
		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	/// <summary>
	/// This method and the three below write nothing for an empty colour; otherwise each appends
	/// one string formatted by DeviceColor, plus the terminator.
	/// </summary>
	public void DrawImage( DeviceColor color, ColorSpace3 type, bool stroke ) {
		if (!color.IsEmpty()) {
			this.stream.AppendString( color.ToFormattedString( type, stroke ) );
			this.stream.AppendString( StringResolver.Decode( -75751888 ) );
		}
	}

	/// <summary>
	/// Formats with ToCompactString instead of ToFormattedString.
	/// </summary>
	public void DrawImageFlags( DeviceColor color, ColorSpace3 type, bool stroke, bool check ) {
		if (!color.IsEmpty()) {
			this.stream.AppendString( color.ToCompactString( type, stroke ) );
			this.stream.AppendString( StringResolver.Decode( -75751888 ) );
		}
	}

	/// <summary>
	/// Formats with ToOperatorString.
	/// </summary>
	public void DrawImageMask( DeviceColor color, ColorSpace3 type, bool stroke, bool check, bool mask ) {
		if (!color.IsEmpty()) {
			this.stream.AppendString( color.ToOperatorString( type, stroke ) );
			this.stream.AppendString( StringResolver.Decode( -75751888 ) );
		}
	}

	/// <summary>
	/// Formats with FormatGreenPercent, which receives only stroke.
	/// </summary>
	public void DrawImageFull( DeviceColor color, ColorSpace3 type, bool stroke, bool check, bool mask, bool full ) {
		if (!color.IsEmpty()) {
			this.stream.AppendString( color.FormatGreenPercent( stroke ) );
			this.stream.AppendString( StringResolver.Decode( -75751888 ) );
		}
	}

	/// <summary>
	/// The operator is chosen by stroke before any writing. A type other than CMYK, GrayScale or
	/// RGB throws ArgumentException before anything is appended.
	/// </summary>
	public void WriteImageColorSpace( DeviceColor color, ColorSpace3 type, bool stroke ) {
		string t = stroke ? StringResolver.Decode( -75526108 ) : StringResolver.Decode( -75526083 );

		switch (type) {
			// Four component values are written, each followed by a separator.
			case ColorSpace3.CMYK:
				this.stream.AppendString( NumericValue.FormatFloat( color.GetRedValue() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
				this.stream.AppendString( NumericValue.FormatFloat( color.FormatRgbNormalized() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
				this.stream.AppendString( NumericValue.FormatFloat( color.GetBlueValue() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
				this.stream.AppendString( NumericValue.FormatFloat( color.GetBlackValue() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			break;

			case ColorSpace3.GrayScale:
				this.stream.AppendString( NumericValue.FormatFloat( color.GetGrayValue() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			break;

			// Three normalized component values are written, each followed by a separator.
			case ColorSpace3.RGB:
				this.stream.AppendString( NumericValue.FormatFloat( color.GetRedNormalized() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
				this.stream.AppendString( NumericValue.FormatFloat( color.GetGreenNormalized() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
				this.stream.AppendString( NumericValue.FormatFloat( color.GetBlueNormalized() ) );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			break;

			default:
				throw new ArgumentException( StringResolver.Decode( -75572644 ) );
		}

		this.AppendOperator( t );
	}

	/// <summary>
	/// A null list or null name is skipped, so both are optional. Each element is written with
	/// ToString plus a separator, then the name, then one of two operators chosen by stroke.
	/// </summary>
	public void WriteArrayWithName( IList colorParams, PdfName name, bool stroke ) {
		if (colorParams != null) {
			int count = colorParams.Count;

			for (int i = 0; i < count; i++) {
				this.stream.AppendString( colorParams[ i ].ToString() );
				this.stream.AppendString( StringResolver.Decode( -75665965 ) );
			}
		}

		if (name != null) {
			this.stream.AppendString( name.ToString() );
			this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		}

		if (stroke)
			this.AppendOperator( StringResolver.Decode( -75525686 ) );
		else
			this.AppendOperator( StringResolver.Decode( -75525696 ) );
	}

	public void WriteOperatorText( string name ) {
		this.WriteNameObject( new PdfName( name ) );
	}

	/// <summary>
	/// name is not null-checked; a null argument throws when ToString is called.
	/// </summary>
	public void WriteNameObject( PdfName name ) {
		this.stream.AppendString( name.ToString() );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
		this.AppendOperator( StringResolver.Decode( -75525979 ) );
	}

	/// <summary>
	/// Returns the same stream instance, so appends made through it interleave with this writer's
	/// output.
	/// </summary>
	internal PdfStream2 GetContentStream() {
		return this.stream;
	}

	/// <summary>
	/// Delegates to ClearContent; this writer keeps appending to the same stream afterwards.
	/// </summary>
	internal void FlushStream() {
		this.stream.ClearContent();
	}

	private void WritePoint( PointF point ) {
		this.WritePoint( point.X, point.Y );
	}

	/// <summary>
	/// x is written as given, while y is replaced by PageCanvas.NegateY(y) before formatting. Each
	/// number gets a separator, so a point contributes two operands.
	/// </summary>
	private void WritePoint( float x, float y ) {
		this.stream.AppendString( NumericValue.FormatFloat( x ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );

		y = PageCanvas.NegateY( y );

		this.stream.AppendString( NumericValue.FormatFloat( y ) );
		this.stream.AppendString( StringResolver.Decode( -75665965 ) );
	}

	private void WriteListItem( object item ) {
		if (item is TextValue)
			this.WriteTextBytes( item as TextValue );
		else if (item is string)
			this.WriteStringText( item as string, false );
		else if (item is byte[])
			this.WriteStringBytes( item as byte[], false );
		else
			throw new ArgumentException(
				StringResolver.Decode( -75572622 ), StringResolver.Decode( -75572712 )
			);
	}

	/// <summary>
	/// The delimiters are the first and second characters of one two-character string chosen by
	/// hex. With hex, the bytes are converted by TextValue.ToHexString; otherwise they are appended
	/// unchanged.
	/// </summary>
	private void WriteStringBytes( byte[] bytes, bool hex ) {
		char start, end;

		if (hex) {
			start = StringResolver.Decode( -75572713 ) [ 0 ];
			end = StringResolver.Decode( -75572713 ) [ 1 ];
		}
		else {
			start = StringResolver.Decode( -75572692 ) [ 0 ];
			end = StringResolver.Decode( -75572692 ) [ 1 ];
		}

		this.stream.AppendChar( start );

		if (hex) {
			this.stream.AppendString( TextValue.ToHexString( bytes ) );
		}
		else {
			this.stream.AppendBytes( bytes );
		}

		this.stream.AppendChar( end );
	}

	/// <summary>
	/// Uses the same delimiter choice, but the text is appended as given in both modes. hex only
	/// changes the delimiters, so callers must pass text already in hex form.
	/// </summary>
	private void WriteStringText( string text, bool hex ) {
		char start, end;

		if (hex) {
			start = StringResolver.Decode( -75572713 ) [ 0 ];
			end = StringResolver.Decode( -75572713 ) [ 1 ];
		}
		else {
			start = StringResolver.Decode( -75572692 ) [ 0 ];
			end = StringResolver.Decode( -75572692 ) [ 1 ];
		}

		this.stream.AppendChar( start );
		this.stream.AppendString( text );
		this.stream.AppendChar( end );
	}

	/// <summary>
	/// The bytes come from TextValue.GetBytes(null) and are appended with no delimiters or
	/// separator added here.
	/// </summary>
	private void WriteTextBytes( TextValue text ) {
		if (text == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572699 ) );

		byte[] bytes = text.GetBytes( null );
		this.stream.AppendBytes( bytes );
	}

	/// <summary>
	/// Every operator line ends with the shared terminator; methods that build a line by hand
	/// append the terminator themselves.
	/// </summary>
	private void AppendOperator( string text ) {
		this.stream.AppendString( text );
		this.stream.AppendString( StringResolver.Decode( -75751888 ) );
	}

	private void CheckBytes( byte[] bytes ) {
		if (bytes == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572688 ) );
	}

	/// <summary>
	/// Null throws ArgumentNullException and empty throws ArgumentException, so string operands
	/// always have at least one character.
	/// </summary>
	private void CheckString( string text ) {
		if (text == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572273 ) );

		if (text == string.Empty)
			throw new ArgumentException(
				StringResolver.Decode( -75572262 ), StringResolver.Decode( -75572238 )
			);
	}

	private void CheckText( TextValue text ) {
		if (text == null)
			throw new ArgumentNullException( StringResolver.Decode( -75572343 ) );
	}

	/// <summary>
	/// Position and length come from the stream returned by GetStream, so they include every append
	/// so far.
	/// </summary>
	public long GetPosition() {
		return this.stream.GetStream().Position;
	}

	/// <summary>
	/// Repositioning is not supported; this always throws.
	/// </summary>
	public void SetPosition( long position ) {
		throw new Exception( StringResolver.Decode( -75758606 ) );
	}

	public long GetSize() {
		return this.stream.GetStream().Length;
	}

	/// <summary>
	/// Always returns null.
	/// </summary>
	public Document3 GetPayload() {
		return null;
	}

	/// <summary>
	/// Always throws, like SetPosition.
	/// </summary>
	public void SetPayload( Document3 payload ) {
		throw new Exception( StringResolver.Decode( -75758606 ) );
	}

	/// <summary>
	/// Writes the descriptor by passing this writer to its WriteTo; a null descriptor throws.
	/// </summary>
	public void SetDescriptor( PdfObject2 descriptor ) {
		descriptor.WriteTo( this );
	}

	/// <summary>
	/// This and the setters below append the bare value with no separator or terminator, so any
	/// spacing between values must come from the caller.
	/// </summary>
	public void SetSize( long size ) {
		this.stream.AppendString( size.ToString() );
	}

	public void SetScale( float scale ) {
		this.stream.AppendString( NumericValue.FormatFloat( scale ) );
	}

	public void SetLabel( string label ) {
		this.stream.AppendString( label );
	}

	public void SetChars( char[] chars ) {
		this.stream.AppendString( new string( chars ) );
	}

	public void SetBytes( byte[] bytes ) {
		this.stream.AppendBytes( bytes );
	}

	#endregion // Methods
}
