/*
 * Reads the Description attribute text of every member of an enum by reflection and returns the
 * texts in the order Enum.GetNames gives, which is ascending by value. The BasicKeyFunction table
 * is built once, when the type is first used. KeyFunctionValue.ToString indexes that table by enum
 * value, which works only while the values run from zero without gaps.
 */
namespace A
{
using System.CodeDom.Compiler;
using System.ComponentModel;
using System;
using System.Runtime.CompilerServices;

public sealed class EnumDescriptions
{
    public static readonly string[] BasicKeyFunctionDescriptions = EnumDescriptions.GetDescriptions(typeof(GoTiengViet.Core.BasicKeyFunction));

    public static string[] GetDescriptions(Type enumType)
    {
        string[] names = Enum.GetNames(enumType);
        for (int i = 0; i < names.Length; i++) {
            names[i] = EnumDescriptions.GetDescription(enumType, names[i]);
        }
        return names;
    }

    public static string GetDescription(Type enumType, string name)
    {
        object[] attributes = enumType.GetField(name).GetCustomAttributes(typeof(DescriptionAttribute), false);
        // A member without a Description attribute yields an empty string, not null, so the array
        // never holds null entries.
        if (attributes.Length == 0) {
            return string.Empty;
        }
        return ((DescriptionAttribute)attributes[0]).Description;
    }
}
}
