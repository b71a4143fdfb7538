/// <summary>
/// Exposes a read-only CdpClient and a main RealmHandle.
/// </summary>
internal interface ISessionContext
{
	CdpClient Client { get; }

    RealmHandle MainRealm { get; }

}
