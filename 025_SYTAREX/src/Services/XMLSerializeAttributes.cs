using System;

namespace SYTAREX.Services
{
    /// <summary>
    /// Leaves a property out of XMLExtensions.SerializeObject and DeSerializeObject.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class XMLDoNotSerialize : Attribute { }

    /// <summary>
    /// The XML attribute name SerializeObject and DeSerializeObject use for a property instead of its own name.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class XMLSerializeName : Attribute
    {
        public string Name { get; }

        public XMLSerializeName(string name)
        {
            Name = name;
        }
    }
}
