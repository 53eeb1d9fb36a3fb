/*
 * Observable model holding a configuration's title, its JSON text and a list of analysis view
 * models. The generated properties raise change notifications, and Newtonsoft skips the list when
 * serializing.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Newtonsoft.Json;
using IxvaNor.Library.Interfaces;
using System.ComponentModel;

namespace IxvaNor.Library.Models
{
    public partial class ConfigurationContainer : ObservableObject
    {
        [ObservableProperty]
        [property: JsonIgnore]
        private BindingList<IAnalysationViewModel> _AnalysationElements;

        [ObservableProperty]
        private string _Title;

        [ObservableProperty]
        private string _Json;

        public ConfigurationContainer(string json, string title)
        {

            // The list starts null, so whoever creates the container must assign it before use, as
            // the factory does.
            AnalysationElements = null;
            Title = title;
            Json = json;
        }
    }

}
