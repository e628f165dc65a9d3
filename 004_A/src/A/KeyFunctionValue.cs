/*
 * Holds a key binding that is either a BasicKeyFunction value or custom text. UseStringValue
 * decides which one GetValue returns and ToString shows. The parameterless constructor leaves the
 * enum at its default, Thoat (0), with the flag false. In enum mode ToString shows the member's
 * Description text from EnumDescriptions, not its name.
 */
namespace A
{
using System;

public sealed class KeyFunctionValue
{
    public KeyFunctionValue()
    {
    }

    public KeyFunctionValue(GoTiengViet.Core.BasicKeyFunction keyFunc)
    {
        BasicKeyFunction = keyFunc;
    }

    public KeyFunctionValue(string stringValue)
    {
        // Only this constructor rejects null or empty text; the StringValue setter accepts
        // anything.
        if (string.IsNullOrEmpty(stringValue))
            throw new ArgumentException("stringValue is null or empty");
        StringValue = stringValue;
        UseStringValue = true;
    }

    GoTiengViet.Core.BasicKeyFunction basicKeyFunction;
    public GoTiengViet.Core.BasicKeyFunction BasicKeyFunction
    {
        get { return basicKeyFunction; }
        set { basicKeyFunction = value; }
    }

    string stringValue;
    public string StringValue
    {
        get { return stringValue; }
        set { stringValue = value; }
    }

    bool useStringValue;
    public bool UseStringValue
    {
        get { return useStringValue; }
        set { useStringValue = value; }
    }

    public object GetValue()
    {
        if (!this.UseStringValue) {
            return this.BasicKeyFunction;
        }
        return this.StringValue;
    }

    public override string ToString()
    {
        if (this.UseStringValue) {
            return this.StringValue;
        }
        else {
            // The cast to int is used as an array index, so every enum value must fall inside the
            // description table.
            return EnumDescriptions.BasicKeyFunctionDescriptions[(int)this.BasicKeyFunction];
        }
    }
}
}
