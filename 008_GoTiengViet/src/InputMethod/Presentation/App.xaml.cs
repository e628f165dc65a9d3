/*
 * Runs the program as a single instance, registers its services as singletons in one Unity
 * container, and gives the shared MainViewModel to both the main window controller and the
 * notification icon window. Main takes the named mutex before it creates the application and
 * releases it once Run returns. OnStartup builds the container and starts a ten-minute timer. The
 * timer and OnExit both call SaveState, which saves used keywords through MainViewModel and,
 * except after an exit with code 1, writes settings through OptionsStorage under the key
 * "MainWindowViewModel".
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows;
    using System.Windows.Markup;
    using System.Windows.Threading;
    using A;
    using GoTiengViet;
    using GoTiengViet.Core;
    using GoTiengViet.Utils;
    using GoTiengViet.ViewModels;
    using GoTiengViet.Win32;
    using GoTiengViet.WPF;
    using GoTiengViet.WPF.Services;
    using GoTiengViet.WPF.ViewModels;
    using GoTiengViet.WPF.Views;
    using Unity;
    using Unity.Lifetime;
    using VietnameseInput;

    public sealed partial class App : Application, IActivationHandler
    {
        /// <summary>
        /// MainViewModel uses this same name when it takes the mutex back after a failed elevated
        /// restart.
        /// </summary>
        internal const string SingleInstanceMutexName = "GoTiengVietFx";

        /// <summary>
        /// Set in OnStartup and read by every later method, so SaveState, OnExit and Activate
        /// depend on OnStartup having run first.
        /// </summary>
        private IUnityContainer _container;

        public App()
        {
        }

        [STAThread]
        public static void Main(string[] args)
        {
            // If another process already holds the mutex, Acquire returns false and this process
            // returns without creating the application or any window.
            if (SingleInstance<App>.Acquire(SingleInstanceMutexName))
            {
                var application = new App();
                application.InitializeComponent();
                application.Run();

                // Cho phép chạy 1 instance khác nếu trước đó đã thoát...
                SingleInstance<App>.Release();
            }
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // Đặt lại ngôn ngữ mặc định
            FrameworkElement.LanguageProperty.OverrideMetadata(
                typeof(FrameworkElement),
                new FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)));

            this._container = new UnityContainer();
            // Everything is registered as a container-wide singleton. SaveState and OnExit rely on
            // this to resolve the same view model and store that the windows use. In Unity 5 a
            // lifetime belongs to one registration, so a class serving several interfaces is
            // registered once and each interface resolves that registration.
            this._container.RegisterType<NotifyIconWindow>(new ContainerControlledLifetimeManager());
            this._container.RegisterFactory<IMessageNotifier>(c => c.Resolve<NotifyIconWindow>());
            this._container.RegisterFactory<IInputModeSetter>(c => c.Resolve<NotifyIconWindow>());
            this._container.RegisterType<MainWindowController>(new ContainerControlledLifetimeManager());
            // MainViewModel takes an IMainWindowController, so through this factory it gets the
            // same controller that OnStartup resolves further down.
            this._container.RegisterFactory<IMainWindowController>(c => c.Resolve<MainWindowController>());
            this._container.RegisterType<IMacroEditorLauncher, GoTatWindowService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IKeyMapManagerLauncher, KeyMapManagerLauncher>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<ICodeMapConverterLauncher, CodeMapConverterLauncher>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IAboutWindowLauncher, InfoWindowService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IExitService, ExitService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IFileDialog, FileDialogService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IFolderProvider, UserFolderProvider>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<DictionaryLoader, DictionaryUtils>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<ITextProvider, ClipboardTextProvider>(new ContainerControlledLifetimeManager());
            // With the lifetime manager the factory runs once, so DictionaryFile.Read is called on
            // the first resolve and that result is kept for the whole run.
            this._container.RegisterFactory<WordProcessor>(
                c => new WordProcessor(c.Resolve<DictionaryLoader>(), DictionaryFile.Read(), c.Resolve<ITextProvider>()),
                new ContainerControlledLifetimeManager());
            this._container.RegisterType<ISystemInputService, KeyboardHook>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<ISuggestionView, PopupWindowViewModel>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IUsedKeywordsStore, UsedKeywordsFileStore>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<ISuggestionService, SuggestionService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<TypingController>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IKeyMapStore, KeyMapRepository>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IMacroStore, MacroFileStore>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<MainViewModel>(new ContainerControlledLifetimeManager());
            // Unlike the type registrations, which build their objects on first resolve, the icon
            // is loaded right here, before any window is resolved.
            this._container.RegisterInstance(typeof(IIconSource), ApplicationIcon.Load(), new ContainerControlledLifetimeManager());
            this._container.RegisterType<IShutdownService, ShutdownService>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IHotKeyFactory, HotKeyFactory>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<IProcessWatcher, ProcessWatcher>(new ContainerControlledLifetimeManager());
            this._container.RegisterType<OptionsStorage>(new ContainerControlledLifetimeManager());

            // Resolving MainViewModel builds its whole dependency graph, including
            // NotifyIconWindow through IMessageNotifier, so the NotifyIconWindow resolved below is
            // an instance that already exists.
            var mainWindowController = this._container.Resolve<MainWindowController>();
            var mainWindowViewModel = this._container.Resolve<MainViewModel>();
            // Both windows bind to one view model, so a setting changed in either window shows up
            // in the other.
            mainWindowController.DataContext = mainWindowViewModel;
            var notificationIcon = this._container.Resolve<NotifyIconWindow>();
            notificationIcon.DataContext = mainWindowViewModel;

            // ResetPreferencesCommand restarts the process with this argument, so after a reset
            // the main window opens straight away.
            if (ArgumentsHelper.Contains(e.Args, "/ShowMainWindow"))
            {
                mainWindowController.ShowMainWindow();
            }

            // This constructor starts the timer. Every 10 minutes at idle priority it saves
            // settings and the used suggestion keywords.
            var timer = new DispatcherTimer(new TimeSpan(0, 10, 0), DispatcherPriority.SystemIdle, this.DispatcherTimerTick, this.Dispatcher);
        }

        /// <summary>
        /// The timer always passes true, so a timed save writes settings as well as used keywords.
        /// </summary>
        private void DispatcherTimerTick(object sender, EventArgs e)
        {
            this.SaveState(true);
        }

        protected override void OnExit(ExitEventArgs e)
        {
            // Exit code 1 comes from the reset command. It still saves used keywords but skips
            // writing settings.
            this.SaveState(e.ApplicationExitCode != 1);
            // Saving happens first, before the shutdown service is resolved and run.
            var shutdownService = this._container.Resolve<IShutdownService>();
            shutdownService.Shutdown();
            base.OnExit(e);
        }

        /// <summary>
        /// Used keywords are saved on every call, and settings only when saveSettings is true. Both
        /// resolves return the same MainViewModel singleton.
        /// </summary>
        private void SaveState(bool saveSettings)
        {
            var mainWindowViewModel = this._container.Resolve<MainViewModel>();
            mainWindowViewModel.SaveState();
            if (saveSettings)
            {
                var optionsStorage = this._container.Resolve<OptionsStorage>();
                // The key must match the one MainViewModel passes to RestoreOptions.
                optionsStorage.SaveOptions(this._container.Resolve<MainViewModel>(), "MainWindowViewModel");
            }
        }

        /// <summary>
        /// Shows an information balloon on the notification icon and always returns true. The args
        /// list is not read.
        /// </summary>
        public bool Activate(IList<string> args)
        {
            var notificationIcon = this._container.Resolve<IMessageNotifier>();
            notificationIcon.ShowBalloon("Gõ Tiếng Việt đang chạy", "Click đôi vào biểu tượng này để hiện cửa sổ chính", BalloonIcon.Info);
            return true;
        }
    }
}
