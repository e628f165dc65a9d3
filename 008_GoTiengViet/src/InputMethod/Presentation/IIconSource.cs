/*
 * Supplies an image to use as an icon, which ApplicationIcon implements.
 */
namespace InputMethod.Presentation
{
    using System.Windows.Media;

    public interface IIconSource
    {
        ImageSource Icon { get; }
    }
}
