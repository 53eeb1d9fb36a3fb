/*
 * Supplies a factory delegate that builds a new configuration container with empty JSON, a
 * placeholder title and an empty, non-null element list.
 */
using IxvaNor.Library.Interfaces;
using System;
using System.ComponentModel;
using System.Text.Json;

namespace IxvaNor.Library.Models;

public static class ConfigNewItem
{
    public static Func<ConfigurationContainer> Factory => () => new ConfigurationContainer("", "Template_Unnamed")
    {
        AnalysationElements = new BindingList<IAnalysationViewModel>()
    };
}
