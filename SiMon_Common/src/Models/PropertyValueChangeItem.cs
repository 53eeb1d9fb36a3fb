/*
 * Records one property change, either with before and after values or, when the values are hidden,
 * with only a message to show instead.
 */
namespace SiMon_Common.Models;

public class PropertyValueChangeItem
{
    public string PropertyName { get; }
    public string BeforeValue { get; }
    public string AfterValue { get; }

    public bool ValuesAreHidden { get; }
    public string HiddenMessage { get; } = string.Empty;

    /// <summary>
    /// In the hidden form, BeforeValue and AfterValue stay null, so readers should check
    /// ValuesAreHidden first.
    /// </summary>
    public PropertyValueChangeItem(string propertyName, string hiddenMessage)
    {
        PropertyName = propertyName;
        ValuesAreHidden = true;
        HiddenMessage = hiddenMessage;
    }

    /// <summary>
    /// In the visible form, HiddenMessage keeps its empty-string default.
    /// </summary>
    public PropertyValueChangeItem(string propertyName, string beforeValue, string afterValue)
    {
        PropertyName = propertyName;
        BeforeValue = beforeValue;
        AfterValue = afterValue;
        ValuesAreHidden = false;
    }

}
