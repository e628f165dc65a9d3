/*
 * Lists the actions a key can be bound to, numbered 0 to 33 without gaps. Each action carries a
 * Description text that EnumDescriptions reads.
 */
namespace GoTiengViet.Core
{
using System.ComponentModel;

public enum BasicKeyFunction
{
    /// <summary>
    /// Values 0 to 6 cover the escape entry, clearing the tone, and the five tones. Values 2 to 6
    /// follow the same order as Tone 0 to 4.
    /// </summary>
    [Description("Phím thoát : Bỏ qua phím chức năng kế tiếp")]
    Thoat = 0,
    [Description("Xóa dấu thanh đang có")]
    XoaDauThanh = 1,
    [Description("Dấu sắc")]
    DauSac = 2,
    [Description("Dấu huyền")]
    DauHuyen = 3,
    [Description("Dấu hỏi")]
    DauHoi = 4,
    [Description("Dấu ngã")]
    DauNga = 5,
    [Description("Dấu nặng")]
    DauNang = 6,
    /// <summary>
    /// Values 7 to 17 turn typed letters into their modified forms, either one letter or a set of
    /// letters per function.
    /// </summary>
    [Description("Dấu gạch : D thành Đ")]
    D_Đ = 7,
    [Description("Dấu mũ : AEO thành ÂÊÔ")]
    AEO_ÂÊÔ = 8,
    [Description("Dấu mũ : A thành Â")]
    A_Â = 9,
    [Description("Dấu mũ : E thành Ê")]
    E_Ê = 10,
    [Description("Dấu mũ : O thành Ô")]
    O_Ô = 11,
    [Description("Dấu móc : UOA thành ƯƠĂ")]
    UOA_ƯƠĂ = 12,
    [Description("Dấu móc : UO thành ƯƠ")]
    UO_ƯƠ = 13,
    [Description("Dấu móc : U thành Ư")]
    U_Ư = 14,
    [Description("Dấu móc : O thành Ơ")]
    O_Ơ = 15,
    [Description("Dấu móc : A thành Ă")]
    A_Ă = 16,
    [Description("Dấu móc : UOA thành ƯƠĂ , hoặc tạo chữ Ư")]
    UOA_ƯƠĂ__Ư = 17,

    /// <summary>
    /// Values 18 to 25 produce a lower-case modified letter directly, and 26 to 33 produce the
    /// upper-case forms in the same order. KeyFunctionValue.ToString indexes descriptions by these
    /// numbers, so inserting a member shifts every later description.
    /// </summary>
    [Description("Chữ đ")]
    __đ = 18,
    [Description("Chữ â")]
    __â = 19,
    [Description("Chữ ă")]
    __ă = 20,
    [Description("Chữ ê")]
    __ê = 21,
    [Description("Chữ ô")]
    __ô = 22,
    [Description("Chữ ơ")]
    __ơ = 23,
    [Description("Chữ ư")]
    __ư = 24,
    [Description("Chữ ươ")]
    __ươ = 25,

    [Description("Chữ Đ")]
    _Đ = 26,
    [Description("Chữ Â")]
    _Â = 27,
    [Description("Chữ Ă")]
    _Ă = 28,
    [Description("Chữ Ê")]
    _Ê = 29,
    [Description("Chữ Ô")]
    _Ô = 30,
    [Description("Chữ Ơ")]
    _Ơ = 31,
    [Description("Chữ Ư")]
    _Ư = 32,
    [Description("Chữ ƯƠ")]
    _ƯƠ = 33,
}
}
