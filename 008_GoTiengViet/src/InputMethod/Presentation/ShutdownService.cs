namespace InputMethod.Presentation
{
    using VietnameseInput;

    /// <summary>
    /// At exit, takes the keyboard and mouse hooks off.
    /// </summary>
    public sealed class ShutdownService : IShutdownService
    {
        private readonly ISystemInputService _systemInputService;

        public ShutdownService(ISystemInputService systemInputService)
        {
            _systemInputService = systemInputService;
        }

        public void Shutdown()
        {
            _systemInputService.Stop();
        }
    }
}
