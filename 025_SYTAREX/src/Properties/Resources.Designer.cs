namespace SYTAREX.Properties
{
    /// <summary>
    /// The library's text resources (Resources.resx).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("SYTAREX.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// One conversion a line: a pattern, a space, and its ASCII replacement.
        /// </summary>
        internal static string SpecialChars => ResourceManager.GetString("SpecialChars");
    }
}
