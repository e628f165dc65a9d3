/*
 * Switches typing between English and Vietnamese through one InputMode setter.
 */
namespace VietnameseInput
{
    public interface IInputModeSetter
    {
        void SetInputMode(InputMode mode);
    }
}
