/*
 * Keeps one running instance of a WPF application per user by means of a named mutex and a named
 * pipe. Acquire takes the mutex. If another process already owns it, the caller's command-line
 * arguments are written to that process's pipe and Acquire returns false. The owner runs a
 * background thread that accepts pipe connections one after another and passes each batch of lines
 * to the application's Activate on its dispatcher. Release gives the mutex up.
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Pipes;
    using System.Linq;
    using System.Threading;
    using System.Windows;

    /// <summary>
    /// One running instance per user: the first start holds a named mutex and listens on a pipe of
    /// the same name; a later start sends its arguments there, and the first instance's Activate
    /// receives them.
    /// </summary>
    public static class SingleInstance<T> where T : Application, IActivationHandler
    {
        private static Mutex _mutex;
        private static Thread _listener;

        public static bool Acquire(string name)
        {
            // Adding the user name keeps different users' instances apart, e.g. name "App" for
            // user "user1" gives "App_user1".
            string uniqueName = name + "_" + Environment.UserName;
            bool created;
            // With initiallyOwned true the creating process owns the mutex at once; created tells
            // whether the name was new.
            var mutex = new Mutex(true, uniqueName, out created);
            if (!created)
            {
                mutex.Dispose();
                SendArguments(uniqueName);
                return false;
            }

            _mutex = mutex;
            // After a Release and a new Acquire the listener from the first Acquire still runs.
            if (_listener == null)
            {
                _listener = new Thread(() => Listen(uniqueName)) { IsBackground = true };
                _listener.Start();
            }
            return true;
        }

        public static void Release()
        {
            if (_mutex != null)
            {
                _mutex.ReleaseMutex();
                _mutex.Dispose();
                _mutex = null;
            }
        }

        private static void SendArguments(string name)
        {
            try
            {
                using (var client = new NamedPipeClientStream(".", name, PipeDirection.Out))
                {
                    // Waits up to 3000 ms for the first instance's listener; a timeout or pipe
                    // error is swallowed and the arguments are dropped.
                    client.Connect(3000);
                    using (var writer = new StreamWriter(client))
                    {
                        foreach (string arg in Environment.GetCommandLineArgs().Skip(1))
                        {
                            writer.WriteLine(arg);
                        }
                    }
                }
            }
            catch (TimeoutException)
            {
            }
            catch (IOException)
            {
            }
        }

        private static void Listen(string name)
        {
            while (true)
            {
                var args = new List<string>();
                // A new server is made for each round; ReadLine returns null once the client
                // closes its end, and the next connection is then awaited.
                using (var server = new NamedPipeServerStream(name, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances))
                {
                    server.WaitForConnection();
                    using (var reader = new StreamReader(server))
                    {
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            args.Add(line);
                        }
                    }
                }

                var application = Application.Current as T;
                if (application != null)
                {
                    application.Dispatcher.BeginInvoke((Action)(() => application.Activate(args)));
                }
            }
        }
    }
}
