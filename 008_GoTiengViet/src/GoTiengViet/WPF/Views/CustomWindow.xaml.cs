#region

using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;

#endregion

namespace GoTiengViet.WPF.Views
{
    /// <summary>
    /// Interaction logic for CustomWindow.xaml
    /// </summary>
    public sealed partial class CustomWindow : Window
    {
        private object _content;

        public CustomWindow()
        {
            // Set before InitializeComponent, so the window is movable unless markup or the caller
            // turns it off.
            IsMoveable = true;
            InitializeComponent();
        }

        public static readonly DependencyProperty HasCloseButtonProperty = DependencyProperty.Register("HasCloseButton", typeof(bool), typeof(CustomWindow), new UIPropertyMetadata(true));

        /// <summary>
        /// Hides Window.Content so assigned content goes into the inner contentControl and the
        /// window's own markup stays in place.
        /// </summary>
        public new object Content
        {
            get { return _content; }
            set
            {
                _content = value;
                contentControl.Content = _content;
            }
        }

        public bool HasCloseButton
        {
            get { return (bool)GetValue(HasCloseButtonProperty); }
            set { SetValue(HasCloseButtonProperty, value); }
        }

        private bool _IsMoveable;

        public bool IsMoveable
        {
            get { return _IsMoveable; }
            set { _IsMoveable = value; }
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            // Drags only for presses outside closeButtonBorder, so clicks on elements inside it keep their
            // normal behaviour.
            if(IsMoveable && IsOutsideCloseButton(e.Source as FrameworkElement))
            {
                DragMove();
            }
        }

        protected bool IsOutsideCloseButton(FrameworkElement source)
        {
            // True when the pressed element is not inside closeButtonBorder; a content element, such as
            // inline text, gives null here and is never inside it.
            return source == null || !closeButtonBorder.IsAncestorOf(source);
        }

        private void Ellipse_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // The ellipse acts as the close button.
            Close();
        }
    }
}
