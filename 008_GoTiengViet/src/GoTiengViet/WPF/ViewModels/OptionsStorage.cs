/*
 * Saves and restores view-model settings in one INI file in the provider's folder by walking
 * public properties through reflection. A property tagged as a setting group becomes a child node
 * named after the property. A property tagged as a setting member becomes a key, converted by a
 * serializer, by an ITextConvertible object or as a plain value. SaveOptions writes one named
 * section; RestoreOptions reads that section back into the same kind of object. Deleting the file
 * returns everything to its defaults.
 */
using System;
using System.Reflection;
using System.Security;
using GoTiengViet.Core;
using GoTiengViet.Platform;
using GoTiengViet.WPF.Services;
using MineLor;
using VietnameseInput;

namespace GoTiengViet.WPF.ViewModels
{
    public sealed class OptionsStorage
    {
        readonly IFolderProvider folderProvider;
        /// <summary>
        /// Serializers are tried in order before the ITextConvertible and plain-value fallbacks.
        /// </summary>
        IValueSerializer[] serializers = new IValueSerializer[] { new IntCollectionSerializer() };

        public OptionsStorage(IFolderProvider folderProvider)
        {
            this.folderProvider = folderProvider;
        }

        public void SaveOptions(object dataContext, string section)
        {
            // The section name becomes the root node, and nested groups hang below it as child
            // nodes.
            Node ini = new Node
            {
                Name = section
            };
            SaveOptions(ini, dataContext);
            IniFile writer = new IniFile();
            string filePath = GetOptionsFilePath();
			string directoryName = System.IO.Path.GetDirectoryName(filePath);
            try
            {
				if (System.IO.Directory.Exists(directoryName) == false)
				{
					System.IO.Directory.CreateDirectory(directoryName);
				}
                // Folder creation and the write share one try block, so denied access or a
                // security error drops the save silently.
                writer.Save(ini, filePath, true);
            }
            catch (UnauthorizedAccessException)
            { }
			catch (SecurityException)
			{ }
        }

        string GetOptionsFilePath()
        {
            return System.IO.Path.Combine(folderProvider.Folder, "LuaChon.ini");
        }

        /// <summary>
        /// Walks public instance properties: groups recurse into a child node, readable options
        /// become key/value pairs when they are writable or hold an ITextConvertible, which
        /// restore fills in place.
        /// </summary>
        void SaveOptions(Node parentNode, object model)
        {
            // A null group value is skipped, so no keys are written for it.
            if (model == null) return;

            var type = model.GetType();

            foreach (var property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (property.IsDefined(typeof(SettingPropertyAttribute), false) && property.CanRead)
                {
                    var obj = property.GetValue(model, null);

                    // For example, the Converter group of ConverterViewModel becomes a node named
                    // "Converter" that holds that object's own settings.
                    var node = parentNode.Nodes.AddNew(property.Name);

                    SaveOptions(node, obj);
                }
                else if (property.IsDefined(typeof(SettingMemberAttribute), false) && property.CanRead && (property.CanWrite || property.GetValue(model, null) is ITextConvertible))
                {
                    var obj = property.GetValue(model, null);
                    bool isSuccess = false;
                    foreach (IValueSerializer serializer in serializers)
                    {
                        if (serializer.Handles(obj))
                        {
                            parentNode.SetValue(property.Name, serializer.ToStringValue(obj));
                            isSuccess = true;
                            break;
                        }
                    }
                    if (isSuccess == false)
                    {
                        if (obj is ITextConvertible)
                        {
                            parentNode.SetValue(property.Name, ((ITextConvertible)obj).ToText());
                        }
                        else
                        {
                            // Plain values such as a bool or int are handed to the node as they
                            // are.
                            parentNode.SetValue(property.Name, obj);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns false when no options file or no section of that name exists, leaving the model
        /// at its defaults.
        /// </summary>
        public bool RestoreOptions(object dataContext, string section)
        {
            IniFile iniFile = new IniFile(IniFile.LoadOptions.SectionDot);
            string iniDatabasePath = GetOptionsFilePath();
            if (System.IO.File.Exists(iniDatabasePath))
            {
                var node = iniFile.Load(iniDatabasePath).GetNode(section);
                RestoreOptions(node, dataContext);

                // A missing section passes null down, which the recursive overload ignores, so the
                // model is unchanged and false is returned.
                return node != null;
            }
            return false;
        }

        /// <summary>
        /// Restore mutates the current object for serializer and ITextConvertible cases, so those
        /// properties must already hold an instance; other types are replaced through the setter.
        /// </summary>
        void RestoreOptions(Node parentNode, object model)
        {
            // A null node covers an absent section or group; a null model covers a group property
            // that currently holds null.
            if (parentNode == null || model == null) return;

            var type = model.GetType();

            foreach (var property in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (property.IsDefined(typeof(SettingPropertyAttribute), false))
                {
                    if (property.CanRead)
                    {
                        var obj = property.GetValue(model, null);
                        var node = parentNode.GetNode(property.Name);
                        // The group object is filled in place and never replaced, so the group
                        // property needs no setter.
                        RestoreOptions(node, obj);

                    }
                }
                else if (property.IsDefined(typeof(SettingMemberAttribute), false) && property.CanRead && (property.CanWrite || property.GetValue(model, null) is ITextConvertible))
                {
                    var obj = property.GetValue(model, null);
                    // Values come back as strings; a key that is absent from the file leaves the
                    // property at its current value.
                    var valueText = (string)parentNode.GetValue(property.Name);
                    if (valueText != null)
                    {
                        bool isSuccess = false;
                        foreach (IValueSerializer serializer in serializers)
                        {
                            if (serializer.Handles(obj))
                            {
                                serializer.FromStringToModel(obj, valueText);
                                isSuccess = true;
                                break;
                            }
                        }
                        if (isSuccess == false)
                        {
                            if (obj is ITextConvertible)
                            {
                                ((ITextConvertible)obj).FromText(valueText);
                            }
                            else
                            {
                                // ChangeType parses with the current culture, so "True" sets a
                                // bool and "12" sets an int. Text that cannot be converted throws
                                // out of the whole restore, and the properties after it are left
                                // as they were.
                                property.SetValue(model, Convert.ChangeType(valueText, property.PropertyType), null);
                            }
                        }
                    }
                }
            }
        }

        public void RestoreDefaultOptions()
        {
            // After the delete, the next restore finds no file and returns false for every
            // section.
            System.IO.File.Delete(GetOptionsFilePath());
        }
    }
}
