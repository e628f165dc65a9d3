// Stand-in for Prism's CompositeCommand (Microsoft.Practices.Composite.Presentation.Commands), which
// no registry here serves: a command that runs every registered command in order and can run when
// all of them can.
using System;
using System.Collections.Generic;
using System.Windows.Input;

namespace Microsoft.Practices.Composite.Presentation.Commands
{
    public class CompositeCommand : ICommand
    {
        readonly List<ICommand> commands = new List<ICommand>();

        public event EventHandler CanExecuteChanged;

        public void RegisterCommand(ICommand command)
        {
            commands.Add(command);
            command.CanExecuteChanged += (sender, e) => CanExecuteChanged?.Invoke(this, e);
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
