/*
 * Compile-time defaults for viewer settings, followed by string keys that identify several of
 * them. Being const, these values are copied into calling assemblies at compile time, so changing
 * one needs those callers rebuilt.
 */
using IxvaNor.Library.Models.Enums;


namespace IxvaNor.Library;

public static class ValueViewerDefaults
{
    public const bool HideFeatureTourOnStartup = false;
    public const bool DataListIsLeft = true;
    public const bool ShowInfoNotifications = true;
    public const AppLanguage Language = AppLanguage.English;
    public const string FormulaTemplatesJson = "";
    public const int MaximumValuesPerFetch = 3500;
    public const bool InterpolateMeterCalculationData = true;
    public const bool IsAdminUser = false;

    /// <summary>
    /// Keys paired with the defaults above; MaximumValuesPerFetch and IsAdminUser have no key here.
    /// </summary>
    public const string ShowInfoNotificationsID = "show_info_notifications_id";

    public const string DataListIsLeftID = "data_list_is_left_id";

    public const string FeatureTourOnStartupDialogID = "feature_tour_on_startup";

    public const string LanguageID = "language_id";
    public const string FormulaTemplatesJsonID = "formula_templates_id";
    public const string InterpolateMeterCalculationDataID = "interpolate_meter_calculation_data_id";
}
