// Stand-in for the host's DxONET.LocalizationHelpers: an enum type converter that shows each
// enum member by the text of its LocalizableEnum attribute.
using System;
using System.ComponentModel;

namespace DxONET.LocalizationHelpers
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public sealed class LocalizableEnumAttribute : Attribute
    {
        public LocalizableEnumAttribute(string text)
        {
        }
    }

    public class LocalizedEnumConverter : EnumConverter
    {
        public LocalizedEnumConverter(Type type)
            : base(type)
        {
        }
    }
}
