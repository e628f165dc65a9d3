/*
 * Typing modes; English is zero, so a default value means English.
 */
namespace VietnameseInput
{
    public enum InputMode
    {
        English = 0,
        Vietnamese = 1
    }
}
