/*
 * Exposes the entry assembly's version number as a bindable string and raises change notification
 * whenever it is set.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Services;
using System.Windows.Data;
using Microsoft.Expression.Interactivity.Core;
using GoTiengViet.Core;
using GoTiengViet.Platform;
using GoTiengViet.WPF.Services;
using GoTiengViet.WPF.Views;

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class VersionViewModel : ViewModelBase
    {
        public VersionViewModel()
        {
            // GetEntryAssembly is null when called from unmanaged code, leaving VersionName null.
            var asm = Assembly.GetEntryAssembly();
            if (asm != null)
            {
                VersionName = asm.GetName().Version.ToString();

            }
        }

        string m_VersionName;
        public string VersionName
        {
            get { return m_VersionName; }
            // Private, so only the constructor sets it, and only once.
            private set {
                m_VersionName = value;
                OnPropertyChanged("VersionName");
            }
        }
    }
}
