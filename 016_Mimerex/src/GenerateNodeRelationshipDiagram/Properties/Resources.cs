using System.Resources;

namespace Mimerex.GenerateNodeRelationshipDiagram.Properties
{
	/// <summary>
	/// The labels and prompts of a node shape's data (Resources.resx), in the current UI culture.
	/// </summary>
	internal class Resources
	{
		private static readonly ResourceManager ResourceManager = new ResourceManager(typeof(Resources));

		internal static string Name => ResourceManager.GetString("Name");

		internal static string Class => ResourceManager.GetString("Class");

		internal static string Path => ResourceManager.GetString("Path");

		internal static string NameToolTip => ResourceManager.GetString("NameToolTip");

		internal static string ClassToolTip => ResourceManager.GetString("ClassToolTip");

		internal static string PathToolTip => ResourceManager.GetString("PathToolTip");
	}
}
