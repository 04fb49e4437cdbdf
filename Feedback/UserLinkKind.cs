/*
 * Enumerates three kinds of user link, with implicit values zero to two.
 */
namespace Feedback
{
    public enum UserLinkKind
    {
        /// <summary>
        /// Being first, QQ is the enum's default value.
        /// </summary>
        QQ,
        Email,
        Phone
    }
}
