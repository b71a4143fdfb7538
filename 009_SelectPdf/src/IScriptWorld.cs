/// <summary>
/// Exposes a connection client and a main script realm together.
/// </summary>
internal interface IScriptWorld
{
	IConnection Client { get; }
	IScriptRealm MainRealm { get; }
}
