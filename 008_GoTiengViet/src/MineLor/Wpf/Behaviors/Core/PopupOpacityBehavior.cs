namespace MineLor.Wpf.Behaviors.Core
{
    using System.Windows;
    using System.Windows.Controls.Primitives;
    using System.Windows.Data;

    /// <summary>
    /// Makes a popup fully opaque while the pointer is over it, and gives its content back its
    /// bound opacity when the pointer leaves.
    /// </summary>
    public sealed class PopupOpacityBehavior
    {
        public void Attach(Popup popup)
        {
            popup.MouseEnter += (sender, e) => popup.Child.SetCurrentValue(UIElement.OpacityProperty, 1d);
            popup.MouseLeave += (sender, e) =>
            {
                var binding = BindingOperations.GetBindingExpression(popup.Child, UIElement.OpacityProperty);
                if (binding != null)
                {
                    binding.UpdateTarget();
                }
            };
        }
    }
}
