// Stand-in for the host's DxONET.LocalizationHelpers: an enum type converter that shows each
// enum member by the text of its LocalizableEnum attribute.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;

namespace DxONET.LocalizationHelpers
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public sealed class LocalizableEnumAttribute : Attribute
    {
        public LocalizableEnumAttribute(string text)
        {
            Text = text;
        }

        public string Text { get; private set; }
    }

    public class LocalizedEnumConverter : EnumConverter
    {
        public LocalizedEnumConverter(Type type)
            : base(type)
        {
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value != null && value.GetType().IsEnum)
            {
                var text = GetText(value.GetType(), value.ToString());
                if (text != null)
                {
                    return text;
                }
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var text = value as string;
            if (text != null)
            {
                foreach (var field in EnumType.GetFields(BindingFlags.Public | BindingFlags.Static))
                {
                    var attribute = field.GetCustomAttribute<LocalizableEnumAttribute>();
                    if (attribute != null && attribute.Text == text)
                    {
                        return field.GetValue(null);
                    }
                }
            }

            return base.ConvertFrom(context, culture, value);
        }

        private static string GetText(Type enumType, string memberName)
        {
            var field = enumType.GetField(memberName, BindingFlags.Public | BindingFlags.Static);
            if (field == null)
            {
                return null;
            }

            var attribute = field.GetCustomAttribute<LocalizableEnumAttribute>();
            return attribute == null ? null : attribute.Text;
        }
    }
}
