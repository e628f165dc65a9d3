/*
 * Loads the word dictionary from a text file under the application directory and shares it among
 * registered clients. LoadDictionary reads a first line holding the line count, then that many
 * lines, and passes them to WordDictionary.Load. It returns true whenever the file exists, even
 * when nothing is read. AddUser and RemoveUser keep a list of clients, and removing the last one
 * clears the dictionary.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GoTiengViet.Core;
using MineLor;
using A;
using System.IO;

namespace GoTiengViet.Utils
{
    public sealed class DictionaryUtils : DictionaryLoader
    {
        private WordDictionary _dictionary;
        readonly List<object> _clients = new List<object>();

        public DictionaryUtils()
        {
            Dictionary = new WordDictionary();
        }
        public WordDictionary Dictionary
        {
            get { return _dictionary; }
            private set { _dictionary = value; }
        }

        public bool LoadDictionary()
        {
            string sourceFile = GetFileName();
            if (File.Exists(sourceFile))
            {
                // A dictionary with Words set counts as loaded, so it is read only once.
                if (Dictionary.Words == null)
                {
                    string[] lines;
                    using (StreamReader sr = new StreamReader(sourceFile))
                    {
                        // A first line that is not an integer throws FormatException; a file
                        // shorter than its count leaves the remaining entries null, since ReadLine
                        // returns null at the end of the stream.
                        int lineCount = int.Parse(sr.ReadLine());
                        lines = new string[lineCount];
                        for (int i = 0; i < lines.Length; i++)
                            lines[i] = sr.ReadLine();
                    }
                    Dictionary.Load(lines);
                }
                return true;
            }
            return false;
        }

        public void AddUser(object client)
        {
            if (_clients.Contains(client))
                throw new ArgumentException("user has been registered");

            _clients.Add(client);
        }

        public void RemoveUser(object client)
        {
            if (_clients.Contains(client))
            {
                _clients.Remove(client);
                if (_clients.Count == 0)
                    Dictionary.Clear();
            }
            else
                throw new ArgumentException("user is not registered");
        }

        private string GetFileName()
        {
            return Path.Combine(AppPath.GetDirectory(), "Resources\\TuDienTuGhep.txt");
        }
    }
}
