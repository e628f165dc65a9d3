using System.Text;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Runtime.CompilerServices;

namespace GoTiengViet.Utils {
    /// <summary>
    ///   Một lớp tài nguyên được định kiểu mạnh có công dụng tra cứu các chuỗi đã bản địa hóa, v.v.
    /// </summary>
    // Lớp này được chính StronglyTypedResourceBuilder lớp
    // thông qua một công cụ như ResGen hoặc Visual Studio.
    // Để thêm hoặc loại bỏ một thành viên, sửa đổi tập tin .ResX rồi chạy lại ResGen
    // (với tùy chọn /str) hoặc xây dựng lại dự án VS của bạn.
    [GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), DebuggerNonUserCodeAttribute()]
    internal sealed class CP
    {
        
        private static ResourceManager resourceMan;
        
        private static CultureInfo resourceCulture;
        
        internal CP() {
        }
        
        /// <summary>
        ///   Trả về thể hiện ResourceManager được lưu trong bộ đệm của lớp này.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new ResourceManager("GoTiengViet.Utils.CP", typeof(CP).Assembly);
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Ghi đè thuộc tính CurrentUICulture của luồng hiện tại cho tất cả
        ///   các tra cứu tài nguyên bằng cách sử dụng lớp tài nguyên được định kiểu mạnh này.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Tra cứu một chuỗi được bản địa hóa tương tự như BangMa.
        /// </summary>
        internal static string BangMa {
            get {
                return ResourceManager.GetString("BangMa", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Tra cứu một chuỗi được bản địa hóa tương tự như GhepVan.
        /// </summary>
        internal static string GhepVan {
            get {
                return ResourceManager.GetString("GhepVan", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Tra cứu một chuỗi được bản địa hóa tương tự như KieuGo.
        /// </summary>
        internal static string KieuGo {
            get {
                return ResourceManager.GetString("KieuGo", resourceCulture);
            }
        }
    }
}
