// Stand-in for the YAXLib package (not served): only the serialization attributes that the
// code puts on its types. They carry their arguments and do nothing else; nothing here
// serializes.
using System;

namespace YAXLib
{
    public enum YAXCollectionSerializationTypes
    {
        Recursive
    }

    public class YAXEnumDefaultValueAttribute : Attribute
    {
        public YAXEnumDefaultValueAttribute(object defaultValue)
        {
            DefaultValue = defaultValue;
        }

        public object DefaultValue { get; }
    }

    public class YAXCollectionAttribute : Attribute
    {
        public YAXCollectionAttribute(YAXCollectionSerializationTypes serializationType)
        {
            SerializationType = serializationType;
        }

        public YAXCollectionSerializationTypes SerializationType { get; }

        public string EachElementName { get; set; }
    }

    public class YAXDeserializeIntoAttribute : Attribute
    {
        public YAXDeserializeIntoAttribute(Type type)
        {
            Type = type;
        }

        public Type Type { get; }
    }

    public class YAXDontSerializeAttribute : Attribute
    {
    }

    public class YAXAttributeForClassAttribute : Attribute
    {
    }

    public class YAXSerializeAsAttribute : Attribute
    {
        public YAXSerializeAsAttribute(string serializeAs)
        {
            SerializeAs = serializeAs;
        }

        public string SerializeAs { get; }
    }
}
