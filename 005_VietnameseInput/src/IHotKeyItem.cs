using System;

namespace VietnameseInput
{
    /// <summary>
    /// A hot key that the system input service watches for; hot keys are told apart by equality.
    /// </summary>
    public interface IHotKeyItem : IEquatable<IHotKeyItem>
    {
    }
}
