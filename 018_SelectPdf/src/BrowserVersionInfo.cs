/*
 * Carries a browser brand name and a version string as two independent settable properties, with
 * no parsing or validation.
 */
using System;

internal sealed class BrowserVersionInfo {
    private string brand;
    private string version;

    public string Brand {
        get {
            var self = this;
            var value = self.brand;
            return value;
        }
        set => brand = value;
    }

    public string Version {
        get {
            var self = this;
            var value = self.version;
            return value;
        }
        set => version = value;
    }
}
