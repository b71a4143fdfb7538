/// <summary>
/// Recognises two operator names by string comparison and, when applied, writes the parser's most
/// recent array back through the parser.
/// </summary>
internal sealed class ContentOperatorInspector : HandlerRegistry {

	#region Methods

	public static bool IsOperatorName( string name ) {
		if (name == StringResolver.Decode( -75574222 ) || name == StringResolver.Decode( -75684627 ))
			return true;

		return false;
	}

	public override void Apply( ObjectParser parser ) {
		parser.WriteArray( parser.GetLastArray() );
	}

	#endregion // Methods
}
