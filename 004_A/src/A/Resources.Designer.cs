namespace A {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("A.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 1a 1á 1à 1ả 1ã 1ạ 1ă 1ắ 1ằ 1ẳ 1ẵ 1ặ 1â 1ấ 1ầ 1ẩ 1ẫ 1ậ 1o 1ó 1ò 1ỏ 1õ 1ọ 1ô 1ố 1ồ 1ổ 1ỗ 1ộ 1ơ 1ớ 1ờ 1ở 1ỡ 1ợ 1e 1é 1è 1ẻ 1ẽ 1ẹ 1ê 1ế 1ề 1ể 1ễ 1ệ 1u 1ú 1ù 1ủ 1ũ 1ụ 1ư 1ứ 1ừ 1ử 1ữ 1ự 1i 1í 1ì 1ỉ 1ĩ 1ị 1y 1ý 1ỳ 1ỷ 1ỹ 1ỵ - Chuyển đổi trái lại syllable id -&gt; string
        ///{0}1ả 1ã 1a 1ạ 1ă 1ẳ 1ẵ 1ặ 1â 1ẩ 1ẫ 1ậ 1o 1ỏ 1õ 1ọ 1ô 1ổ 1ỗ 1ộ 1ơ 1ở 1ỡ 1ợ 1e 1ẻ 1ẽ 1ẹ 1ê 1ể 1ễ 1ệ 1u 1ủ 1ũ 1ụ 1ư 1ử 1ữ 1ự 1i 1ỉ 1ĩ 1ị 1y 1ỷ 1ỹ 1ỵ1é [rest of string was truncated]&quot;.
        /// </summary>
        internal static string TuDien {
            get {
                return ResourceManager.GetString("TuDien", resourceCulture);
            }
        }
    }
}
