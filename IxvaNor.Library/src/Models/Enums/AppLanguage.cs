/*
 * Languages the application can be set to: English and Deutsch.
 */
namespace IxvaNor.Library.Models.Enums
{
    public enum AppLanguage
    {
        English,
        Deutsch,
    }
}
