/// <summary>
/// 手机类型
/// </summary>
namespace Feedback
{
    public enum PhoneKind
    {
        /// <summary>
        /// First member, so value zero: an unset or default PhoneKind field reads as Default.
        /// </summary>
        Default,
        iPhone,
        Wm,
    }
}
