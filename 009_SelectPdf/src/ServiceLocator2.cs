/// <summary>
/// Holds shared service instances.
/// </summary>
internal static class ServiceLocator2
{
	/// <summary>
	/// The shared ValueConverter.
	/// </summary>
	private static ValueConverter readyToken;

	/// <summary>
	/// The shared InstanceCreator.
	/// </summary>
	private static InstanceCreator tokenReplacedToken;

	/// <summary>
	/// The runtime runs this static constructor once, before the first call to either getter, so
	/// both getters return the same instances for the life of the application domain.
	/// </summary>
	static ServiceLocator2()
	{
		SetConfigService(new ValueConverter());
		SetLogService(new InstanceCreator());
	}

	/// <summary>
	/// Returns the shared ValueConverter.
	/// </summary>
	/// <returns>The ValueConverter</returns>
	public static ValueConverter ConfigService()
	{
		return readyToken;
	}

	/// <summary>
	/// Sets the shared ValueConverter.
	/// </summary>
	/// <param name="value">The new ValueConverter.</param>
	private static void SetConfigService(ValueConverter value)
	{
		// The setters are private, so this static constructor is the only place that assigns
		// either field.
		readyToken = value;
	}

	/// <summary>
	/// Returns the shared InstanceCreator.
	/// </summary>
	/// <returns>The InstanceCreator</returns>
	public static InstanceCreator LogService()
	{
		return tokenReplacedToken;
	}

	/// <summary>
	/// Sets the shared InstanceCreator.
	/// </summary>
	/// <param name="value">The new InstanceCreator.</param>
	private static void SetLogService(InstanceCreator value)
	{
		tokenReplacedToken = value;
	}
}
