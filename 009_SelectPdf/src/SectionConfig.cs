/*
 * Holds one configuration section read from XML: a primary and a fallback string, an enabled flag,
 * and three child sections. LoadFromXml branches on the node's element name. For each child kind,
 * it creates a fresh child object and tells that object to load itself from the same node, so a
 * later call replaces any earlier child of that kind. Nodes with any other name leave the object
 * unchanged.
 */
using System.Xml;

internal sealed class SectionConfig {

    #region Member Variables

        private PageLayoutSettings listSection;
        private PageSettings2 mapSection;
        private fne itemSection;
        private bool enabled;
        /// <summary>
        /// Both strings start empty, so their getters return null only if a setter was given null.
        /// </summary>
        private string primaryValue = string.Empty;
        private string fallbackValue = string.Empty;

    #endregion

    internal bool IsEnabled() {
        return this.enabled;
    }

    internal void SetEnabled(bool value) {
        this.enabled = value;
    }

    internal string GetFallbackValue() {
        return this.fallbackValue;
    }

    internal void SetFallbackValue(string value) {
        this.fallbackValue = value;
    }

    internal string GetPrimaryValue() {
        return this.primaryValue;
    }

    internal void SetPrimaryValue(string value) {
        this.primaryValue = value;
    }

    internal fne GetItemSection() {
        return this.itemSection;
    }

    internal void SetItemSection(fne value) {
        this.itemSection = value;
    }

    internal PageLayoutSettings GetListSection() {
        return this.listSection;
    }

    internal void SetListSection(PageLayoutSettings value) {
        this.listSection = value;
    }

    internal PageSettings2 GetMapSection() {
        return this.mapSection;
    }

    internal void SetMapSection(PageSettings2 value) {
        this.mapSection = value;
    }

    /// <summary>
    /// Each call sets at most one of the primary and fallback values, because the fallback
    /// attribute is read only when the primary attribute is absent.
    /// </summary>
    internal void LoadFromXml(XmlNode node) {
        if (node.Name == StringResolver.Decode(-75951305)) {
            if (node.Attributes[StringResolver.Decode(-75951729)] != null)
                this.SetPrimaryValue(node.Attributes[StringResolver.Decode(-75951729)].Value.Replace(StringResolver.Decode(-75684154), string.Empty));
            else if (node.Attributes[StringResolver.Decode(-75951726)] != null)
                this.SetFallbackValue(node.Attributes[StringResolver.Decode(-75951726)].Value.Replace(StringResolver.Decode(-75684154), string.Empty));
            if (node.Attributes[StringResolver.Decode(-75950325)] != null) {
                string text = node.Attributes[StringResolver.Decode(-75950325)].Value;
                // This only ever turns the flag on and never clears it. Any value other than 1
                // leaves the flag as it was, and a non-numeric value makes int.Parse throw
                // FormatException.
                if (text != null && text != string.Empty &&
                        int.Parse(text) == 1)
                    this.SetEnabled(true);
            }
        } else if (node.Name == StringResolver.Decode(-75951906)) {
            this.SetItemSection(new fne());
            this.GetItemSection().LoadFromXml(node);
        } else if (node.Name == StringResolver.Decode(-75951895)) {
            this.SetListSection(new PageLayoutSettings());
            this.GetListSection().LoadFromXml(node);
        } else if (node.Name == StringResolver.Decode(-75951322)) {
            this.SetMapSection(new PageSettings2());
            this.GetMapSection().LoadFromXml(node);
        }
    }
}
