namespace GoTiengViet.WPF
{
    public interface IUnicodeChartService
    {
        void Open(object o);
    }
}
