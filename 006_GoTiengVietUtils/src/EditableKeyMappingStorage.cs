using System;
using System.Collections.Generic;
using System.Linq;
using MineLor;
using GoTiengViet.Core;
using A;

namespace GoTiengViet.Utils
{
    /// <summary>
    /// Lớp chịu trách nhiệm quản lý các bộ kiểu gõ, bao gồm kiểu gõ mặc định của GoTiengViet
    /// và kiểu gõ người dùng tự định nghĩa
    /// </summary>
    public sealed class EditableKeyMappingStorage
    {
        public EditableKeyMappingStorage()
        {
            DefaultSettingTree = null;
            CustomSettingTree = null;
        }

        /// <summary>
        /// Phân cây kiểu gõ mặc định, tức là những kiểu gõ
        /// kèm theo GoTiengViet
        /// </summary>
        public Node DefaultSettingTree { get; set; }

        /// <summary>
        /// Phân cây kiểu gõ do người sử dụng tự định nghĩa
        /// </summary>
        public Node CustomSettingTree { get; set; }

        public string[] GetInputMethodList()
        {
            var result = new List<string>();
            result.AddRange(GetDefaultInputMethodList());
            result.AddRange(GetCustomInputMethodList());
            result.Sort();
            return result.ToArray();
        }

        public string[] GetDefaultInputMethodList()
        {
            if (this.DefaultSettingTree != null)
                return this.DefaultSettingTree.NodeNames();
            return new string[0];
        }

        public string[] GetCustomInputMethodList()
        {
            if (this.CustomSettingTree != null)
                return this.CustomSettingTree.NodeNames();
            return new string[0];
        }

        public Dictionary<char, KeyFunctionValue> GetKeyFunction(string inputMethodName)
        {
            // Default input methods take precedence; the custom tree is only consulted when the
            // name is not a default one.
            return GetKeyFunctionImpl(DefaultSettingTree, inputMethodName) ?? GetKeyFunctionImpl(CustomSettingTree, inputMethodName);
        }

        /// <summary>
        /// Lấy bộ kiểu gõ đã biết
        /// </summary>
        /// <param name="source">Nguồn cung cấp kiểu gõ, có thể là phần cây kiểu gõ mặc định,
        /// cũng như người sử dụng tự định nghĩa</param>
        /// <param name="inputMethodName">Tên kiểu gõ</param>
        /// <returns>Bộ kiểu gõ đã biết</returns>
        private static Dictionary<char, KeyFunctionValue> GetKeyFunctionImpl(Node source, string inputMethodName)
        {
            if (source != null)
            {
                var tree = source.GetNode(inputMethodName);
                if (tree != null)
                    return GetKeyFunctionImpl(tree.Settings);
            }
            return null;
        }

        /// <summary>
        /// Chuyển đổi bộ kiểu gõ từ dạng phần cây sang dạng ánh xạ, để dễ sử dụng
        /// </summary>
        /// <param name="source">Bộ kiểu gõ dạng phần cây</param>
        /// <returns>Bộ kiểu gõ dạng ánh xạ</returns>
        private static Dictionary<char, KeyFunctionValue> GetKeyFunctionImpl(SettingCollection source)
        {
            // Turns each setting line into a key mapping whose key is the first character of the
            // line name.
            Dictionary<char, KeyFunctionValue> result = new Dictionary<char, KeyFunctionValue>(source.Count);

            foreach (var line in source)
            {
                string functionText = (string)line.Value;
                object basicFunction = null;
                try
                {
                    // A value naming a BasicKeyFunction becomes that basic function; any other
                    // string is kept as a literal KeyFunctionValue.
                    basicFunction = Enum.Parse(typeof(BasicKeyFunction), functionText, false);
                }
                catch (ArgumentException) { }

                if (basicFunction == null)
                    result.Add(line.Name[0], new KeyFunctionValue(functionText));
                else
                    result.Add(line.Name[0], new KeyFunctionValue((BasicKeyFunction)basicFunction));
            }
            return result;
        }

        /// <summary>
        /// Replaces all custom input methods; existing custom entries are cleared before the new
        /// ones are added.
        /// </summary>
        public void SetInputMethodList(Dictionary<string, Dictionary<char, KeyFunctionValue>> inputMethods)
        {
            if (this.CustomSettingTree == null)
                this.CustomSettingTree = new Node();
            this.CustomSettingTree.Nodes.Clear();
            foreach (var inputMethod in inputMethods)
            {
                Node node = this.CustomSettingTree.Nodes.AddNew(inputMethod.Key);
                foreach (var kvp in inputMethod.Value)
                    node.SetValue(kvp.Key.ToString(), kvp.Value.GetValue().ToString());
            }
        }
    }
}
