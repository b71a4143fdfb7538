/// <summary>
/// Wraps a single AttributeKey in an object that can't be changed, and offers sixteen ready-made
/// static instances, Option01 through Option16. Each one wraps the matching
/// SettingsBuilder.SettingKey field, and they are all created once, during type initialization.
/// GetKey hands back the wrapped key unchanged, so two instances built from the same key give the
/// same AttributeKey. The constructor is internal, so code in the same assembly can wrap further
/// keys beyond these sixteen.
/// </summary>
internal sealed class FieldKey
{
	private readonly AttributeKey key;
	internal FieldKey(AttributeKey key)
	{
		this.key = key;
	}

	public static readonly FieldKey Option01 = new FieldKey(SettingsBuilder.SettingKey01);
	public static readonly FieldKey Option02 = new FieldKey(SettingsBuilder.SettingKey02);
	public static readonly FieldKey Option03 = new FieldKey(SettingsBuilder.SettingKey03);
	public static readonly FieldKey Option04 = new FieldKey(SettingsBuilder.SettingKey04);
	public static readonly FieldKey Option05 = new FieldKey(SettingsBuilder.SettingKey05);
	public static readonly FieldKey Option06 = new FieldKey(SettingsBuilder.SettingKey06);
	public static readonly FieldKey Option07 = new FieldKey(SettingsBuilder.SettingKey07);
	public static readonly FieldKey Option08 = new FieldKey(SettingsBuilder.SettingKey08);
	public static readonly FieldKey Option09 = new FieldKey(SettingsBuilder.SettingKey09);
	public static readonly FieldKey Option10 = new FieldKey(SettingsBuilder.SettingKey10);
	public static readonly FieldKey Option11 = new FieldKey(SettingsBuilder.SettingKey11);
	public static readonly FieldKey Option12 = new FieldKey(SettingsBuilder.SettingKey12);
	public static readonly FieldKey Option13 = new FieldKey(SettingsBuilder.SettingKey13);
	public static readonly FieldKey Option14 = new FieldKey(SettingsBuilder.SettingKey14);
	public static readonly FieldKey Option15 = new FieldKey(SettingsBuilder.SettingKey15);
	public static readonly FieldKey Option16 = new FieldKey(SettingsBuilder.SettingKey16);
	public AttributeKey GetKey()
	{
		FieldKey self = this;
		AttributeKey result = self.key;
		return result;
	}
}
