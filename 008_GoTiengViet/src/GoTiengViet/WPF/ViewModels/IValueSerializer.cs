namespace GoTiengViet.WPF.ViewModels
{
    /// <summary>
    /// Writes an option value that is not plain text, and reads it back into the same object.
    /// </summary>
    public interface IValueSerializer
    {
        bool Handles(object model);

        string ToStringValue(object model);

        void FromStringToModel(object model, string value);
    }
}
