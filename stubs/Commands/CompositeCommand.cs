// Stand-in for Prism's CompositeCommand (Microsoft.Practices.Composite.Presentation.Commands): a
// command that runs every registered command in order and can run when all of them can.
using System;
using System.Collections.Generic;
using System.Windows.Input;

namespace Microsoft.Practices.Composite.Presentation.Commands
{
    public class CompositeCommand : ICommand
    {
        readonly List<ICommand> commands = new List<ICommand>();
        // Kept in a field: CommandManager.RequerySuggested holds its handlers weakly.
        readonly EventHandler onCanExecuteChanged;

        public event EventHandler CanExecuteChanged;

        public CompositeCommand()
        {
            onCanExecuteChanged = (sender, e) => CanExecuteChanged?.Invoke(this, e);
        }

        public void RegisterCommand(ICommand command)
        {
            commands.Add(command);
            command.CanExecuteChanged += onCanExecuteChanged;
        }

        public bool CanExecute(object parameter)
        {
            return commands.TrueForAll(command => command.CanExecute(parameter));
        }

        public void Execute(object parameter)
        {
            foreach (ICommand command in commands.ToArray())
                command.Execute(parameter);
        }
    }
}
