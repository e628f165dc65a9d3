namespace GoTiengViet.Win32
{
    /// <summary>
    /// Base of the classes that press keys for the user.
    /// </summary>
    public abstract class KeyboardSimulator
    {
    }
}
