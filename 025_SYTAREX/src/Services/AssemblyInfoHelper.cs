/*
 * Reads the descriptive attributes and identity of one assembly, by default the entry assembly
 * chosen in the static constructor. Configure swaps in another assembly, and every property then
 * reads whichever assembly was set last.
 */
using System;
using System.Reflection;

namespace SYTAREX.Services
{
  public static class AssemblyInfoHelper
  {
    private static Assembly m_assembly;

    static AssemblyInfoHelper()
    {
      m_assembly = Assembly.GetEntryAssembly();
    }

    public static void Configure(Assembly ass)
    {
      m_assembly = ass;
    }

    /// <summary>
    /// Returns the first attribute of type T on the assembly, ignoring inherited ones, or null when
    /// there is none.
    /// </summary>
    public static T GetCustomAttribute<T>() where T: Attribute
    {
      var customAttributes = m_assembly.GetCustomAttributes(typeof(T), false);
      return customAttributes.Length > 0 ? (T)customAttributes[0] : default(T);
    }

    /// <summary>
    /// Applies getProperty to the attribute if it is present; an absent attribute gives null here
    /// and 0 in the int overload.
    /// </summary>
    public static string GetCustomAttribute<T>(Func<T, string> getProperty) where T : Attribute
    {
      var attribute = GetCustomAttribute<T>();
      return attribute != null ? getProperty(attribute) : null;
    }

    public static int GetCustomAttribute<T>(Func<T, int> getProperty) where T : Attribute
		{
			var attribute = GetCustomAttribute<T>();
			return attribute != null ? getProperty(attribute) : 0;
		}
		public static string Company { get { return GetCustomAttribute<AssemblyCompanyAttribute>(a => a.Company); } }
    public static string Copyright { get { return GetCustomAttribute<AssemblyCopyrightAttribute>(a => a.Copyright); } }
    public static string Description { get { return GetCustomAttribute<AssemblyDescriptionAttribute>(a => a.Description); } }
    public static string InformationalVersion { get { return GetCustomAttribute<AssemblyInformationalVersionAttribute>(a => a.InformationalVersion); } }
    /// <summary>
    /// Location and Version come from the assembly itself, not from custom attributes.
    /// </summary>
    public static string Location { get { return m_assembly.Location; } }
    public static string Product { get { return GetCustomAttribute<AssemblyProductAttribute>(a => a.Product); } }
    public static string Title { get { return GetCustomAttribute<AssemblyTitleAttribute>(a => a.Title); } }
    public static Version Version { get { return m_assembly.GetName().Version; } }

	}
}
