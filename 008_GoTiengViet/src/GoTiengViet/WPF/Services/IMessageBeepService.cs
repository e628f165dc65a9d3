namespace GoTiengViet.WPF.Services
{
    public interface IMessageBeepService
    {
        void Play(GoTiengViet.WPF.ViewModels.BeepSound beepSound);
    }
}
