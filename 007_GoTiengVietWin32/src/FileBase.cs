namespace GoTiengViet.Platform
{
    /// <summary>
    /// Base of the platform's file helpers.
    /// </summary>
    public abstract class FileBase
    {
    }
}
