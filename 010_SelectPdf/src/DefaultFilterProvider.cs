/*
 * A filter provider that, when bound to a target, checks that the target's formatted type name is
 * one fixed expected name and throws ConfigurationException otherwise. For two specific names it
 * returns a copy of the filter list with one extra static key appended, and every other name goes
 * to the base class. Settings come from DefaultSettings, and the target type is
 * FalseFlagBase.ContentTypeInfo.
 */
using System;
using System.Collections.Generic;
internal sealed class DefaultFilterProvider : FilterProviderBase
{
    private static readonly FilterKey PrimaryFilterKey = new FilterKey(StringTable.GetString(-1703361056));
    private static readonly FilterKey SecondaryFilterKey = new FilterKey(StringTable.GetString(-1703016431));
    public DefaultFilterProvider(ResourceHolder holder) : base(holder)
    {
        ServiceDescriptor descriptor = this.GetResourceHolder().GetTarget();
        // With no target there is nothing to check, so construction succeeds.
        if (descriptor != null)
        {
            string name = NameFormatter.Format(descriptor.GetDescriptorType().GetName());
            if (!StringTable.GetString(-1703018350).Equals(name))
            {
                throw new ConfigurationException(MessageFormatter.Format(StringTable.GetString(-1702917996), new object[]
                {
                StringTable.GetString(-1703018350),
                name
                }));
            }
        }
    }

    internal override IList<Value> BuildFilterList(ObjectFactory factory, ObjectFactory parentFactory, string name, IList<Value> filters, ErrorLog log)
    {
        if (StringTable.GetString(-1702976463).Equals(name) || StringTable.GetString(-1703361047).Equals(name))
        {
            IList<Value> result = this.CreateFilterList(filters);
            // The first name checked receives SecondaryFilterKey and the second receives
            // PrimaryFilterKey.
            result.Add(StringTable.GetString(-1702976463).Equals(name) ? DefaultFilterProvider.SecondaryFilterKey : DefaultFilterProvider.PrimaryFilterKey);
            return result;
        }

        return base.BuildFilterList(factory, parentFactory, name, filters, log);
    }

    protected internal override IMatrixRows CreateSettings()
    {
        return DefaultSettings.Create();
    }

    protected internal override Type GetTargetType()
    {
        return typeof (FalseFlagBase.ContentTypeInfo);
    }
}
