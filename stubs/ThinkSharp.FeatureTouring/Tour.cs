// Stand-in for ThinkSharp.FeatureTouring's Tour and Step (the ThinkSharp.FeatureTouring package, not served here);
// not part of this project.
using ThinkSharp.FeatureTouring.Navigation;

namespace ThinkSharp.FeatureTouring.Models;

public class Tour
{
    public string Name { get; set; } = "";
    public bool ShowNextButtonDefault { get; set; }
    public Step[] Steps { get; set; } = [];

    public void Start() => FeatureTour.Navigator.Start(this);
}

public class Step
{
    /// <param name="elementID">The element the step is about; the stand-in's popup is not placed beside it.</param>
    public Step(string elementID, object header, object content, string id)
    {
        Header = header;
        Content = content;
        ID = id;
    }

    public object Header { get; }
    public object Content { get; }
    public string ID { get; }
    /// <summary>null: the tour's ShowNextButtonDefault.</summary>
    public bool? ShowNextButton { get; set; }
    /// <summary>Key of the application resource (a DataTemplate) that shows Content.</summary>
    public string? ContentDataTemplateKey { get; set; }
}
