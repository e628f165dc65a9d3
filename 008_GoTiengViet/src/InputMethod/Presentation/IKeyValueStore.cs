/*
 * Stores and looks up string values by object keys.
 */
namespace InputMethod.Presentation
{
    public interface IKeyValueStore
    {
        bool Contains(object key);

        string GetValue(object key);

        void SetValue(object key, string value);
    }
}
