/*
 * Sets up the filter provider used for PDF/A output. It rejects any configured glyph provider
 * other than the one named in the constructor, and it adds a fixed filter key to style and script
 * filter lists.
 */
using System;
using System.Collections.Generic;

internal sealed class ProviderBinding : FilterProviderBase
{
    private static readonly FilterKey scriptKey;
    private static readonly FilterKey styleKey;
    static ProviderBinding()
    {
        scriptKey = new FilterKey("3.0f 1");
        styleKey = new FilterKey("1.0f 3");
    }

    public ProviderBinding(ResourceHolder holder)
        : base(holder)
    {
        ServiceDescriptor descriptor = lwg().GetTarget();
        // With no target descriptor the provider check is skipped and construction succeeds.
        if (descriptor != null) {
            string providerName = NameFormatter.ykl(descriptor.aahj().tiy());
            if (!"RBGGlyphProvider".Equals(providerName)) {
                throw new ConfigurationException(MessageFormatter.abzr("Illegal glyph provider plugin for the conversion to PDF/A: {0} instead of {1}", new object[] { "RBGGlyphProvider", providerName }));
            }
        }
    }

    internal override IList<Value> BuildFilterList(ObjectFactory source, ObjectFactory target, string name, IList<Value> values, ErrorLog log)
    {
        if ("style".Equals(name) || "script".Equals(name)) {
            // The list from iig gets the key for the matching name appended; every other name goes
            // to the base rules unchanged.
            IList<Value> filters = iig(values);
            filters.Add(("style".Equals(name) ? styleKey : scriptKey));
            return filters;
        }
        return base.BuildFilterList(source, target, name, values, log);
    }

    protected internal override IMatrixRows CreateSettings()
    {
        return DefaultRules.syi();
    }

    protected internal override Type GetTargetType()
    {
        return typeof(FalseFlagBase.ConditionalStyle);
    }
}
