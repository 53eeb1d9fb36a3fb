namespace SiMon_Languages {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "18.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class Resources
    {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources()
        {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SiMon_Languages.Resources.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        public static string _operator {
            get {
                return ResourceManager.GetString("operator", resourceCulture);
            }
        }
        
        public static string access {
            get {
                return ResourceManager.GetString("access", resourceCulture);
            }
        }
        
        public static string active_mouse_follower {
            get {
                return ResourceManager.GetString("active_mouse_follower", resourceCulture);
            }
        }
        
        public static string @add {
            get {
                return ResourceManager.GetString("add", resourceCulture);
            }
        }
        
        public static string add_api_class {
            get {
                return ResourceManager.GetString("add_api_class", resourceCulture);
            }
        }
        
        public static string add_api_methods {
            get {
                return ResourceManager.GetString("add_api_methods", resourceCulture);
            }
        }
        
        public static string add_content {
            get {
                return ResourceManager.GetString("add_content", resourceCulture);
            }
        }
        
        public static string add_dashboard_item {
            get {
                return ResourceManager.GetString("add_dashboard_item", resourceCulture);
            }
        }
        
        public static string add_dashboard_item_from_all_XAML {
            get {
                return ResourceManager.GetString("add_dashboard_item_from_all_XAML", resourceCulture);
            }
        }
        
        public static string add_dk {
            get {
                return ResourceManager.GetString("add_dk", resourceCulture);
            }
        }
        
        public static string add_formula {
            get {
                return ResourceManager.GetString("add_formula", resourceCulture);
            }
        }
        
        public static string add_json_header_item {
            get {
                return ResourceManager.GetString("add_json_header_item", resourceCulture);
            }
        }
        
        public static string add_new_connection {
            get {
                return ResourceManager.GetString("add_new_connection", resourceCulture);
            }
        }
        
        public static string add_replaces {
            get {
                return ResourceManager.GetString("add_replaces", resourceCulture);
            }
        }
        
        public static string add_replaces_optional {
            get {
                return ResourceManager.GetString("add_replaces_optional", resourceCulture);
            }
        }
        
        public static string add_schema {
            get {
                return ResourceManager.GetString("add_schema", resourceCulture);
            }
        }
        
        public static string added_global_resources_schema {
            get {
                return ResourceManager.GetString("added_global_resources_schema", resourceCulture);
            }
        }
        
        public static string adding_handler {
            get {
                return ResourceManager.GetString("adding_handler", resourceCulture);
            }
        }
        
        public static string advanced_information {
            get {
                return ResourceManager.GetString("advanced_information", resourceCulture);
            }
        }
        
        public static string allowed_networks {
            get {
                return ResourceManager.GetString("allowed_networks", resourceCulture);
            }
        }
        
        public static string alter_text {
            get {
                return ResourceManager.GetString("alter_text", resourceCulture);
            }
        }
        
        public static string angle {
            get {
                return ResourceManager.GetString("angle", resourceCulture);
            }
        }
        
        public static string answer_for_request_of_dk {
            get {
                return ResourceManager.GetString("answer_for_request_of_dk", resourceCulture);
            }
        }
        
        public static string api_classes {
            get {
                return ResourceManager.GetString("api_classes", resourceCulture);
            }
        }
        
        public static string api_key {
            get {
                return ResourceManager.GetString("api_key", resourceCulture);
            }
        }
        
        public static string api_methods {
            get {
                return ResourceManager.GetString("api_methods", resourceCulture);
            }
        }
        
        public static string app_welcome_message {
            get {
                return ResourceManager.GetString("app_welcome_message", resourceCulture);
            }
        }
        
        public static string appearance {
            get {
                return ResourceManager.GetString("appearance", resourceCulture);
            }
        }
        
        public static string apply {
            get {
                return ResourceManager.GetString("apply", resourceCulture);
            }
        }
        
        public static string arcslider {
            get {
                return ResourceManager.GetString("arcslider", resourceCulture);
            }
        }
        
        public static string are_you_sure {
            get {
                return ResourceManager.GetString("are_you_sure", resourceCulture);
            }
        }
        
        public static string attempt_dumplastvalues {
            get {
                return ResourceManager.GetString("attempt_dumplastvalues", resourceCulture);
            }
        }
        
        public static string attempt_open_view {
            get {
                return ResourceManager.GetString("attempt_open_view", resourceCulture);
            }
        }
        
        public static string attempt_reload {
            get {
                return ResourceManager.GetString("attempt_reload", resourceCulture);
            }
        }
        
        public static string attempt_sign_out {
            get {
                return ResourceManager.GetString("attempt_sign_out", resourceCulture);
            }
        }
        
        public static string avalonia_resources {
            get {
                return ResourceManager.GetString("avalonia_resources", resourceCulture);
            }
        }
        
        public static string avalonia_styles {
            get {
                return ResourceManager.GetString("avalonia_styles", resourceCulture);
            }
        }
        
        public static string axes {
            get {
                return ResourceManager.GetString("axes", resourceCulture);
            }
        }
        
        public static string axis_limits {
            get {
                return ResourceManager.GetString("axis_limits", resourceCulture);
            }
        }
        
        public static string back {
            get {
                return ResourceManager.GetString("back", resourceCulture);
            }
        }
        
        public static string bacnet {
            get {
                return ResourceManager.GetString("bacnet", resourceCulture);
            }
        }
        
        public static string bacnet_send_iam_signal {
            get {
                return ResourceManager.GetString("bacnet_send_iam_signal", resourceCulture);
            }
        }
        
        public static string bacnet_server_property {
            get {
                return ResourceManager.GetString("bacnet_server_property", resourceCulture);
            }
        }
        
        public static string bar {
            get {
                return ResourceManager.GetString("bar", resourceCulture);
            }
        }
        
        public static string bar_chart {
            get {
                return ResourceManager.GetString("bar_chart", resourceCulture);
            }
        }
        
        public static string base_macro_on_macro_template {
            get {
                return ResourceManager.GetString("base_macro_on_macro_template", resourceCulture);
            }
        }
        
        public static string based_on {
            get {
                return ResourceManager.GetString("based_on", resourceCulture);
            }
        }
        
        public static string basic_information {
            get {
                return ResourceManager.GetString("basic_information", resourceCulture);
            }
        }
        
        public static string beckhoff {
            get {
                return ResourceManager.GetString("beckhoff", resourceCulture);
            }
        }
        
        public static string before_last_value {
            get {
                return ResourceManager.GetString("before_last_value", resourceCulture);
            }
        }
        
        public static string before_last_value_update {
            get {
                return ResourceManager.GetString("before_last_value_update", resourceCulture);
            }
        }
        
        public static string black {
            get {
                return ResourceManager.GetString("black", resourceCulture);
            }
        }
        
        public static string by_property {
            get {
                return ResourceManager.GetString("by_property", resourceCulture);
            }
        }
        
        public static string by_tag {
            get {
                return ResourceManager.GetString("by_tag", resourceCulture);
            }
        }
        
        public static string by_type {
            get {
                return ResourceManager.GetString("by_type", resourceCulture);
            }
        }
        
        public static string calcelled {
            get {
                return ResourceManager.GetString("calcelled", resourceCulture);
            }
        }
        
        public static string calculate_angle {
            get {
                return ResourceManager.GetString("calculate_angle", resourceCulture);
            }
        }
        
        public static string calculate_value {
            get {
                return ResourceManager.GetString("calculate_value", resourceCulture);
            }
        }
        
        public static string can_cmi_read_active {
            get {
                return ResourceManager.GetString("can_cmi_read_active", resourceCulture);
            }
        }
        
        public static string can_cmi_read_port {
            get {
                return ResourceManager.GetString("can_cmi_read_port", resourceCulture);
            }
        }
        
        public static string can_cmi_write_active {
            get {
                return ResourceManager.GetString("can_cmi_write_active", resourceCulture);
            }
        }
        
        public static string can_cmi_write_port {
            get {
                return ResourceManager.GetString("can_cmi_write_port", resourceCulture);
            }
        }
        
        public static string cancel {
            get {
                return ResourceManager.GetString("cancel", resourceCulture);
            }
        }
        
        public static string cancelled {
            get {
                return ResourceManager.GetString("cancelled", resourceCulture);
            }
        }
        
        public static string cannot_initialize_invalid_websocket_client {
            get {
                return ResourceManager.GetString("cannot_initialize_invalid_websocket_client", resourceCulture);
            }
        }
        
        public static string cannot_load_image_item {
            get {
                return ResourceManager.GetString("cannot_load_image_item", resourceCulture);
            }
        }
        
        public static string case_sensitive {
            get {
                return ResourceManager.GetString("case_sensitive", resourceCulture);
            }
        }
        
        public static string change {
            get {
                return ResourceManager.GetString("change", resourceCulture);
            }
        }
        
        public static string change_identifier {
            get {
                return ResourceManager.GetString("change_identifier", resourceCulture);
            }
        }
        
        public static string change_language_switch_message_restart {
            get {
                return ResourceManager.GetString("change_language_switch_message_restart", resourceCulture);
            }
        }
        
        public static string changed_items {
            get {
                return ResourceManager.GetString("changed_items", resourceCulture);
            }
        }
        
        public static string changeprofilegroupsettings_groupname {
            get {
                return ResourceManager.GetString("changeprofilegroupsettings_groupname", resourceCulture);
            }
        }
        
        public static string changeprofilegroupsettings_groupname_mustbevalid {
            get {
                return ResourceManager.GetString("changeprofilegroupsettings_groupname_mustbevalid", resourceCulture);
            }
        }
        
        public static string changeprofilegroupsettings_groupname_nameexists {
            get {
                return ResourceManager.GetString("changeprofilegroupsettings_groupname_nameexists", resourceCulture);
            }
        }
        
        public static string changeprofilegroupsettings_windowtitle {
            get {
                return ResourceManager.GetString("changeprofilegroupsettings_windowtitle", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_cancelled {
            get {
                return ResourceManager.GetString("changeprofilesettings_cancelled", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_changedpw {
            get {
                return ResourceManager.GetString("changeprofilesettings_changedpw", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_changepw {
            get {
                return ResourceManager.GetString("changeprofilesettings_changepw", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_displayname {
            get {
                return ResourceManager.GetString("changeprofilesettings_displayname", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_enterpw_message {
            get {
                return ResourceManager.GetString("changeprofilesettings_enterpw_message", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_enterpw_title {
            get {
                return ResourceManager.GetString("changeprofilesettings_enterpw_title", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_forcerouter {
            get {
                return ResourceManager.GetString("changeprofilesettings_forcerouter", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_groupname {
            get {
                return ResourceManager.GetString("changeprofilesettings_groupname", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_hostid {
            get {
                return ResourceManager.GetString("changeprofilesettings_hostid", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_hostid_mustbevalid {
            get {
                return ResourceManager.GetString("changeprofilesettings_hostid_mustbevalid", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_ingroup {
            get {
                return ResourceManager.GetString("changeprofilesettings_ingroup", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_invalidinput {
            get {
                return ResourceManager.GetString("changeprofilesettings_invalidinput", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_loginname {
            get {
                return ResourceManager.GetString("changeprofilesettings_loginname", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_loginname_mustbevalid {
            get {
                return ResourceManager.GetString("changeprofilesettings_loginname_mustbevalid", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_peertopeer {
            get {
                return ResourceManager.GetString("changeprofilesettings_peertopeer", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_port {
            get {
                return ResourceManager.GetString("changeprofilesettings_port", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_profileexists {
            get {
                return ResourceManager.GetString("changeprofilesettings_profileexists", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_pwcannotbeempty {
            get {
                return ResourceManager.GetString("changeprofilesettings_pwcannotbeempty", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_removedstoredpw {
            get {
                return ResourceManager.GetString("changeprofilesettings_removedstoredpw", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_removepw {
            get {
                return ResourceManager.GetString("changeprofilesettings_removepw", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_uselocalconnection {
            get {
                return ResourceManager.GetString("changeprofilesettings_uselocalconnection", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_useremoteconnection {
            get {
                return ResourceManager.GetString("changeprofilesettings_useremoteconnection", resourceCulture);
            }
        }
        
        public static string changeprofilesettings_windowtitle {
            get {
                return ResourceManager.GetString("changeprofilesettings_windowtitle", resourceCulture);
            }
        }
        
        public static string chart_currently_loading {
            get {
                return ResourceManager.GetString("chart_currently_loading", resourceCulture);
            }
        }
        
        public static string chart_type {
            get {
                return ResourceManager.GetString("chart_type", resourceCulture);
            }
        }
        
        public static string choose_folder_to_save_data {
            get {
                return ResourceManager.GetString("choose_folder_to_save_data", resourceCulture);
            }
        }
        
        public static string choose_macro_template {
            get {
                return ResourceManager.GetString("choose_macro_template", resourceCulture);
            }
        }
        
        public static string circular_reference {
            get {
                return ResourceManager.GetString("circular_reference", resourceCulture);
            }
        }
        
        public static string cleanup_hash_finished {
            get {
                return ResourceManager.GetString("cleanup_hash_finished", resourceCulture);
            }
        }
        
        public static string cleanup_old_data {
            get {
                return ResourceManager.GetString("cleanup_old_data", resourceCulture);
            }
        }
        
        public static string cleanup_old_data_finished {
            get {
                return ResourceManager.GetString("cleanup_old_data_finished", resourceCulture);
            }
        }
        
        public static string clear {
            get {
                return ResourceManager.GetString("clear", resourceCulture);
            }
        }
        
        public static string cni_cgi_data {
            get {
                return ResourceManager.GetString("cni_cgi_data", resourceCulture);
            }
        }
        
        public static string color {
            get {
                return ResourceManager.GetString("color", resourceCulture);
            }
        }
        
        public static string common_macro_code {
            get {
                return ResourceManager.GetString("common_macro_code", resourceCulture);
            }
        }
        
        public static string common_macro_code_can_be_saved {
            get {
                return ResourceManager.GetString("common_macro_code_can_be_saved", resourceCulture);
            }
        }
        
        public static string common_macro_code_has_been_saved {
            get {
                return ResourceManager.GetString("common_macro_code_has_been_saved", resourceCulture);
            }
        }
        
        public static string compile_error {
            get {
                return ResourceManager.GetString("compile_error", resourceCulture);
            }
        }
        
        public static string compile_error_details {
            get {
                return ResourceManager.GetString("compile_error_details", resourceCulture);
            }
        }
        
        public static string compiled_source_code {
            get {
                return ResourceManager.GetString("compiled_source_code", resourceCulture);
            }
        }
        
        public static string connect {
            get {
                return ResourceManager.GetString("connect", resourceCulture);
            }
        }
        
        public static string connection_information_changed {
            get {
                return ResourceManager.GetString("connection_information_changed", resourceCulture);
            }
        }
        
        public static string content {
            get {
                return ResourceManager.GetString("content", resourceCulture);
            }
        }
        
        public static string context_of_parse_exception {
            get {
                return ResourceManager.GetString("context_of_parse_exception", resourceCulture);
            }
        }
        
        public static string control_datakonfigs_in_chart {
            get {
                return ResourceManager.GetString("control_datakonfigs_in_chart", resourceCulture);
            }
        }
        
        public static string control_not_found {
            get {
                return ResourceManager.GetString("control_not_found", resourceCulture);
            }
        }
        
        public static string converting_error_not_valid_value {
            get {
                return ResourceManager.GetString("converting_error_not_valid_value", resourceCulture);
            }
        }
        
        public static string copy {
            get {
                return ResourceManager.GetString("copy", resourceCulture);
            }
        }
        
        public static string copy_identifier_to_clipboard {
            get {
                return ResourceManager.GetString("copy_identifier_to_clipboard", resourceCulture);
            }
        }
        
        public static string copy_to_clipboard {
            get {
                return ResourceManager.GetString("copy_to_clipboard", resourceCulture);
            }
        }
        
        public static string could_not_add_new_item {
            get {
                return ResourceManager.GetString("could_not_add_new_item", resourceCulture);
            }
        }
        
        public static string could_not_compile_macro_code_see_error_tab {
            get {
                return ResourceManager.GetString("could_not_compile_macro_code_see_error_tab", resourceCulture);
            }
        }
        
        public static string could_not_create_directory {
            get {
                return ResourceManager.GetString("could_not_create_directory", resourceCulture);
            }
        }
        
        public static string could_not_create_directory_try_again {
            get {
                return ResourceManager.GetString("could_not_create_directory_try_again", resourceCulture);
            }
        }
        
        public static string could_not_load_data {
            get {
                return ResourceManager.GetString("could_not_load_data", resourceCulture);
            }
        }
        
        public static string could_not_parse_resources_successfully_see_compile_error_tab {
            get {
                return ResourceManager.GetString("could_not_parse_resources_successfully_see_compile_error_tab", resourceCulture);
            }
        }
        
        public static string could_not_reload {
            get {
                return ResourceManager.GetString("could_not_reload", resourceCulture);
            }
        }
        
        public static string couldn_t_export_data_string_empty {
            get {
                return ResourceManager.GetString("couldn't_export_data_string_empty", resourceCulture);
            }
        }
        
        public static string course {
            get {
                return ResourceManager.GetString("course", resourceCulture);
            }
        }
        
        public static string cpu_usage_interval {
            get {
                return ResourceManager.GetString("cpu_usage_interval", resourceCulture);
            }
        }
        
        public static string create_replace_diagram {
            get {
                return ResourceManager.GetString("create_replace_diagram", resourceCulture);
            }
        }
        
        public static string current {
            get {
                return ResourceManager.GetString("current", resourceCulture);
            }
        }
        
        public static string current_amount {
            get {
                return ResourceManager.GetString("current_amount", resourceCulture);
            }
        }
        
        public static string current_configuration {
            get {
                return ResourceManager.GetString("current_configuration", resourceCulture);
            }
        }
        
        public static string current_connections {
            get {
                return ResourceManager.GetString("current_connections", resourceCulture);
            }
        }
        
        public static string current_value {
            get {
                return ResourceManager.GetString("current_value", resourceCulture);
            }
        }
        
        public static string current_version {
            get {
                return ResourceManager.GetString("current_version", resourceCulture);
            }
        }
        
        public static string current_view {
            get {
                return ResourceManager.GetString("current_view", resourceCulture);
            }
        }
        
        public static string currentculture_decimalseparator_desc {
            get {
                return ResourceManager.GetString("currentculture_decimalseparator_desc", resourceCulture);
            }
        }
        
        public static string currently_not_supported_save_types {
            get {
                return ResourceManager.GetString("currently_not_supported_save_types", resourceCulture);
            }
        }
        
        public static string currently_supported_save_types {
            get {
                return ResourceManager.GetString("currently_supported_save_types", resourceCulture);
            }
        }
        
        public static string custom_macro {
            get {
                return ResourceManager.GetString("custom_macro", resourceCulture);
            }
        }
        
        public static string dashboard_item_background_color {
            get {
                return ResourceManager.GetString("dashboard_item_background_color", resourceCulture);
            }
        }
        
        public static string dashboard_item_title {
            get {
                return ResourceManager.GetString("dashboard_item_title", resourceCulture);
            }
        }
        
        public static string dashboard_settings {
            get {
                return ResourceManager.GetString("dashboard_settings", resourceCulture);
            }
        }
        
        public static string data_type {
            get {
                return ResourceManager.GetString("data_type", resourceCulture);
            }
        }
        
        public static string datakonfig_search_filter {
            get {
                return ResourceManager.GetString("datakonfig_search_filter", resourceCulture);
            }
        }
        
        public static string datakonfigs {
            get {
                return ResourceManager.GetString("datakonfigs", resourceCulture);
            }
        }
        
        public static string date {
            get {
                return ResourceManager.GetString("date", resourceCulture);
            }
        }
        
        public static string date_ {
            get {
                return ResourceManager.GetString("date:", resourceCulture);
            }
        }
        
        public static string date_type {
            get {
                return ResourceManager.GetString("date_type", resourceCulture);
            }
        }
        
        public static string days {
            get {
                return ResourceManager.GetString("days", resourceCulture);
            }
        }
        
        public static string db_cleaner_active {
            get {
                return ResourceManager.GetString("db_cleaner_active", resourceCulture);
            }
        }
        
        public static string debug {
            get {
                return ResourceManager.GetString("debug", resourceCulture);
            }
        }
        
        public static string debug_commands {
            get {
                return ResourceManager.GetString("debug_commands", resourceCulture);
            }
        }
        
        public static string debug_mode {
            get {
                return ResourceManager.GetString("debug_mode", resourceCulture);
            }
        }
        
        public static string debug_xaml_issues {
            get {
                return ResourceManager.GetString("debug_xaml_issues", resourceCulture);
            }
        }
        
        public static string decimals {
            get {
                return ResourceManager.GetString("decimals", resourceCulture);
            }
        }
        
        public static string decrypt_password {
            get {
                return ResourceManager.GetString("decrypt_password", resourceCulture);
            }
        }
        
        public static string description {
            get {
                return ResourceManager.GetString("description", resourceCulture);
            }
        }
        
        public static string deselect_all {
            get {
                return ResourceManager.GetString("deselect_all", resourceCulture);
            }
        }
        
        public static string details_for_xaml_schema {
            get {
                return ResourceManager.GetString("details_for_xaml_schema", resourceCulture);
            }
        }
        
        public static string develop {
            get {
                return ResourceManager.GetString("develop", resourceCulture);
            }
        }
        
        public static string developer_mode {
            get {
                return ResourceManager.GetString("developer_mode", resourceCulture);
            }
        }
        
        public static string developer_mode_activated {
            get {
                return ResourceManager.GetString("developer_mode_activated", resourceCulture);
            }
        }
        
        public static string developer_mode_active {
            get {
                return ResourceManager.GetString("developer_mode_active", resourceCulture);
            }
        }
        
        public static string developer_settings {
            get {
                return ResourceManager.GetString("developer_settings", resourceCulture);
            }
        }
        
        public static string diagram_already_subscribed {
            get {
                return ResourceManager.GetString("diagram_already_subscribed", resourceCulture);
            }
        }
        
        public static string diagram_days {
            get {
                return ResourceManager.GetString("diagram_days", resourceCulture);
            }
        }
        
        public static string diagram_hash {
            get {
                return ResourceManager.GetString("diagram_hash", resourceCulture);
            }
        }
        
        public static string diagram_hours {
            get {
                return ResourceManager.GetString("diagram_hours", resourceCulture);
            }
        }
        
        public static string diagram_manual_selection_active {
            get {
                return ResourceManager.GetString("diagram_manual_selection_active", resourceCulture);
            }
        }
        
        public static string diagram_manual_selection_inactive {
            get {
                return ResourceManager.GetString("diagram_manual_selection_inactive", resourceCulture);
            }
        }
        
        public static string diagram_minutes {
            get {
                return ResourceManager.GetString("diagram_minutes", resourceCulture);
            }
        }
        
        public static string diagram_months {
            get {
                return ResourceManager.GetString("diagram_months", resourceCulture);
            }
        }
        
        public static string diagram_now {
            get {
                return ResourceManager.GetString("diagram_now", resourceCulture);
            }
        }
        
        public static string diagram_refresh {
            get {
                return ResourceManager.GetString("diagram_refresh", resourceCulture);
            }
        }
        
        public static string diagram_seconds {
            get {
                return ResourceManager.GetString("diagram_seconds", resourceCulture);
            }
        }
        
        public static string diagram_select_range {
            get {
                return ResourceManager.GetString("diagram_select_range", resourceCulture);
            }
        }
        
        public static string diagram_settings {
            get {
                return ResourceManager.GetString("diagram_settings", resourceCulture);
            }
        }
        
        public static string diagram_today {
            get {
                return ResourceManager.GetString("diagram_today", resourceCulture);
            }
        }
        
        public static string diagram_years {
            get {
                return ResourceManager.GetString("diagram_years", resourceCulture);
            }
        }
        
        public static string dictionary_not_successfully_parsed {
            get {
                return ResourceManager.GetString("dictionary_not_successfully_parsed", resourceCulture);
            }
        }
        
        public static string dictionary_successfully_parsed {
            get {
                return ResourceManager.GetString("dictionary_successfully_parsed", resourceCulture);
            }
        }
        
        public static string did_not_find_anything_with_search_parameter {
            get {
                return ResourceManager.GetString("did_not_find_anything_with_search_parameter", resourceCulture);
            }
        }
        
        public static string did_not_find_callback_id {
            get {
                return ResourceManager.GetString("did_not_find_callback_id", resourceCulture);
            }
        }
        
        public static string dimensions {
            get {
                return ResourceManager.GetString("dimensions", resourceCulture);
            }
        }
        
        public static string disabled {
            get {
                return ResourceManager.GetString("disabled", resourceCulture);
            }
        }
        
        public static string dk_not_found {
            get {
                return ResourceManager.GetString("dk_not_found", resourceCulture);
            }
        }
        
        public static string do_not_overwrite_existing_file {
            get {
                return ResourceManager.GetString("do_not_overwrite_existing_file", resourceCulture);
            }
        }
        
        public static string dump_current_diagram_storage {
            get {
                return ResourceManager.GetString("dump_current_diagram_storage", resourceCulture);
            }
        }
        
        public static string dump_lastvalues {
            get {
                return ResourceManager.GetString("dump_lastvalues", resourceCulture);
            }
        }
        
        public static string dump_stillRunningCaution {
            get {
                return ResourceManager.GetString("dump_stillRunningCaution", resourceCulture);
            }
        }
        
        public static string dumplastvalue_question {
            get {
                return ResourceManager.GetString("dumplastvalue_question", resourceCulture);
            }
        }
        
        public static string dumplastvalues_dkrefnull {
            get {
                return ResourceManager.GetString("dumplastvalues_dkrefnull", resourceCulture);
            }
        }
        
        public static string dumplastvalues_running_tryagain {
            get {
                return ResourceManager.GetString("dumplastvalues_running_tryagain", resourceCulture);
            }
        }
        
        public static string edit_replaces {
            get {
                return ResourceManager.GetString("edit_replaces", resourceCulture);
            }
        }
        
        public static string edit_slider_value {
            get {
                return ResourceManager.GetString("edit_slider_value", resourceCulture);
            }
        }
        
        public static string element_in_new_view {
            get {
                return ResourceManager.GetString("element_in_new_view", resourceCulture);
            }
        }
        
        public static string element_in_new_view_edit_replaces {
            get {
                return ResourceManager.GetString("element_in_new_view_edit_replaces", resourceCulture);
            }
        }
        
        public static string empty_list {
            get {
                return ResourceManager.GetString("empty_list", resourceCulture);
            }
        }
        
        public static string enabled {
            get {
                return ResourceManager.GetString("enabled", resourceCulture);
            }
        }
        
        public static string enter_dashboard_title {
            get {
                return ResourceManager.GetString("enter_dashboard_title", resourceCulture);
            }
        }
        
        public static string enter_decrypt_password {
            get {
                return ResourceManager.GetString("enter_decrypt_password", resourceCulture);
            }
        }
        
        public static string enter_identifier {
            get {
                return ResourceManager.GetString("enter_identifier", resourceCulture);
            }
        }
        
        public static string enter_new_description_for_item {
            get {
                return ResourceManager.GetString("enter_new_description_for_item", resourceCulture);
            }
        }
        
        public static string enter_new_identifier_for_item {
            get {
                return ResourceManager.GetString("enter_new_identifier_for_item", resourceCulture);
            }
        }
        
        public static string enter_password {
            get {
                return ResourceManager.GetString("enter_password", resourceCulture);
            }
        }
        
        public static string entry_channels {
            get {
                return ResourceManager.GetString("entry_channels", resourceCulture);
            }
        }
        
        public static string error_description {
            get {
                return ResourceManager.GetString("error_description", resourceCulture);
            }
        }
        
        public static string error_determining_entry_channels {
            get {
                return ResourceManager.GetString("error_determining_entry_channels", resourceCulture);
            }
        }
        
        public static string error_id {
            get {
                return ResourceManager.GetString("error_id", resourceCulture);
            }
        }
        
        public static string error_ids {
            get {
                return ResourceManager.GetString("error_ids", resourceCulture);
            }
        }
        
        public static string error_messages {
            get {
                return ResourceManager.GetString("error_messages", resourceCulture);
            }
        }
        
        public static string error_when_trying_to_compile_macro_code {
            get {
                return ResourceManager.GetString("error_when_trying_to_compile_macro_code", resourceCulture);
            }
        }
        
        public static string evaluating_formula {
            get {
                return ResourceManager.GetString("evaluating_formula", resourceCulture);
            }
        }
        
        public static string exception_during_code_compilation {
            get {
                return ResourceManager.GetString("exception_during_code_compilation", resourceCulture);
            }
        }
        
        public static string exit {
            get {
                return ResourceManager.GetString("exit", resourceCulture);
            }
        }
        
        public static string export {
            get {
                return ResourceManager.GetString("export", resourceCulture);
            }
        }
        
        public static string export_diagram_data {
            get {
                return ResourceManager.GetString("export_diagram_data", resourceCulture);
            }
        }
        
        public static string export_directory {
            get {
                return ResourceManager.GetString("export_directory", resourceCulture);
            }
        }
        
        public static string export_directory_part_not_valid {
            get {
                return ResourceManager.GetString("export_directory_part_not_valid", resourceCulture);
            }
        }
        
        public static string export_every_datakonfig_series {
            get {
                return ResourceManager.GetString("export_every_datakonfig_series", resourceCulture);
            }
        }
        
        public static string export_file_name {
            get {
                return ResourceManager.GetString("export_file_name", resourceCulture);
            }
        }
        
        public static string export_only_existing_values {
            get {
                return ResourceManager.GetString("export_only_existing_values", resourceCulture);
            }
        }
        
        public static string export_only_visible_datakonfig_series {
            get {
                return ResourceManager.GetString("export_only_visible_datakonfig_series", resourceCulture);
            }
        }
        
        public static string exporting_items {
            get {
                return ResourceManager.GetString("exporting_items", resourceCulture);
            }
        }
        
        public static string fallback_time {
            get {
                return ResourceManager.GetString("fallback_time", resourceCulture);
            }
        }
        
        public static string fallback_value {
            get {
                return ResourceManager.GetString("fallback_value", resourceCulture);
            }
        }
        
        public static string file_already_exists {
            get {
                return ResourceManager.GetString("file_already_exists", resourceCulture);
            }
        }
        
        public static string file_already_exists_cannot_continue {
            get {
                return ResourceManager.GetString("file_already_exists_cannot_continue", resourceCulture);
            }
        }
        
        public static string file_name {
            get {
                return ResourceManager.GetString("file_name", resourceCulture);
            }
        }
        
        public static string file_name_not_valid {
            get {
                return ResourceManager.GetString("file_name_not_valid", resourceCulture);
            }
        }
        
        public static string file_name_was_empty {
            get {
                return ResourceManager.GetString("file_name_was_empty", resourceCulture);
            }
        }
        
        public static string fill_missing_values {
            get {
                return ResourceManager.GetString("fill_missing_values", resourceCulture);
            }
        }
        
        public static string filter_by_type {
            get {
                return ResourceManager.GetString("filter_by_type", resourceCulture);
            }
        }
        
        public static string filter_out {
            get {
                return ResourceManager.GetString("filter_out", resourceCulture);
            }
        }
        
        public static string findconnections_currentdata {
            get {
                return ResourceManager.GetString("findconnections_currentdata", resourceCulture);
            }
        }
        
        public static string findconnections_lastping {
            get {
                return ResourceManager.GetString("findconnections_lastping", resourceCulture);
            }
        }
        
        public static string findconnections_nodata {
            get {
                return ResourceManager.GetString("findconnections_nodata", resourceCulture);
            }
        }
        
        public static string findconnections_sendping {
            get {
                return ResourceManager.GetString("findconnections_sendping", resourceCulture);
            }
        }
        
        public static string findconnections_startedudplistener {
            get {
                return ResourceManager.GetString("findconnections_startedudplistener", resourceCulture);
            }
        }
        
        public static string findconnections_wantstologin {
            get {
                return ResourceManager.GetString("findconnections_wantstologin", resourceCulture);
            }
        }
        
        public static string format_new_value {
            get {
                return ResourceManager.GetString("format_new_value", resourceCulture);
            }
        }
        
        public static string formula {
            get {
                return ResourceManager.GetString("formula", resourceCulture);
            }
        }
        
        public static string formula_is_currently_active {
            get {
                return ResourceManager.GetString("formula_is_currently_active", resourceCulture);
            }
        }
        
        public static string formula_name_is_not_valid {
            get {
                return ResourceManager.GetString("formula_name_is_not_valid", resourceCulture);
            }
        }
        
        public static string formula_result {
            get {
                return ResourceManager.GetString("formula_result", resourceCulture);
            }
        }
        
        public static string formulas {
            get {
                return ResourceManager.GetString("formulas", resourceCulture);
            }
        }
        
        public static string found_schema_for_global_resources {
            get {
                return ResourceManager.GetString("found_schema_for_global_resources", resourceCulture);
            }
        }
        
        public static string from {
            get {
                return ResourceManager.GetString("from", resourceCulture);
            }
        }
        
        public static string from_2 {
            get {
                return ResourceManager.GetString("from_2", resourceCulture);
            }
        }
        
        public static string full_macro_assembly {
            get {
                return ResourceManager.GetString("full_macro_assembly", resourceCulture);
            }
        }
        
        public static string gauge {
            get {
                return ResourceManager.GetString("gauge", resourceCulture);
            }
        }
        
        public static string gauge__value {
            get {
                return ResourceManager.GetString("gauge__value", resourceCulture);
            }
        }
        
        public static string gauge_value {
            get {
                return ResourceManager.GetString("gauge_value", resourceCulture);
            }
        }
        
        public static string generate {
            get {
                return ResourceManager.GetString("generate", resourceCulture);
            }
        }
        
        public static string generate_xaml_string {
            get {
                return ResourceManager.GetString("generate_xaml_string", resourceCulture);
            }
        }
        
        public static string groupedheader_removegroup {
            get {
                return ResourceManager.GetString("groupedheader_removegroup", resourceCulture);
            }
        }
        
        public static string groupeditemcontrol_connect {
            get {
                return ResourceManager.GetString("groupeditemcontrol_connect", resourceCulture);
            }
        }
        
        public static string groupeditemcontrol_remove {
            get {
                return ResourceManager.GetString("groupeditemcontrol_remove", resourceCulture);
            }
        }
        
        public static string groupeditemcontrol_removefromgroup {
            get {
                return ResourceManager.GetString("groupeditemcontrol_removefromgroup", resourceCulture);
            }
        }
        
        public static string groupeditemcontrol_removestoredpw {
            get {
                return ResourceManager.GetString("groupeditemcontrol_removestoredpw", resourceCulture);
            }
        }
        
        public static string groupeditemcontrol_settings {
            get {
                return ResourceManager.GetString("groupeditemcontrol_settings", resourceCulture);
            }
        }
        
        public static string has_no_refreshing_diagrams {
            get {
                return ResourceManager.GetString("has_no_refreshing_diagrams", resourceCulture);
            }
        }
        
        public static string hide_from_chart {
            get {
                return ResourceManager.GetString("hide_from_chart", resourceCulture);
            }
        }
        
        public static string history {
            get {
                return ResourceManager.GetString("history", resourceCulture);
            }
        }
        
        public static string history_ {
            get {
                return ResourceManager.GetString("history:", resourceCulture);
            }
        }
        
        public static string host_does_not_support_saving_common_macro_code {
            get {
                return ResourceManager.GetString("host_does_not_support_saving_common_macro_code", resourceCulture);
            }
        }
        
        public static string hours {
            get {
                return ResourceManager.GetString("hours", resourceCulture);
            }
        }
        
        public static string html_schemas {
            get {
                return ResourceManager.GetString("html_schemas", resourceCulture);
            }
        }
        
        public static string identifier {
            get {
                return ResourceManager.GetString("identifier", resourceCulture);
            }
        }
        
        public static string identifier_copied_clipboard {
            get {
                return ResourceManager.GetString("identifier_copied_clipboard", resourceCulture);
            }
        }
        
        public static string identifier_id {
            get {
                return ResourceManager.GetString("identifier_id", resourceCulture);
            }
        }
        
        public static string identifier_name {
            get {
                return ResourceManager.GetString("identifier_name", resourceCulture);
            }
        }
        
        public static string ignore_compile_error {
            get {
                return ResourceManager.GetString("ignore_compile_error", resourceCulture);
            }
        }
        
        public static string ignore_values {
            get {
                return ResourceManager.GetString("ignore_values", resourceCulture);
            }
        }
        
        public static string image_name {
            get {
                return ResourceManager.GetString("image_name", resourceCulture);
            }
        }
        
        public static string images {
            get {
                return ResourceManager.GetString("images", resourceCulture);
            }
        }
        
        public static string importing {
            get {
                return ResourceManager.GetString("importing", resourceCulture);
            }
        }
        
        public static string include_bez {
            get {
                return ResourceManager.GetString("include_bez", resourceCulture);
            }
        }
        
        public static string include_sname {
            get {
                return ResourceManager.GetString("include_sname", resourceCulture);
            }
        }
        
        public static string incompatible_version {
            get {
                return ResourceManager.GetString("incompatible_version", resourceCulture);
            }
        }
        
        public static string info_createdby {
            get {
                return ResourceManager.GetString("info_createdby", resourceCulture);
            }
        }
        
        public static string info_currentversion {
            get {
                return ResourceManager.GetString("info_currentversion", resourceCulture);
            }
        }
        
        public static string init_message {
            get {
                return ResourceManager.GetString("init_message", resourceCulture);
            }
        }
        
        public static string Init_request_not_complete {
            get {
                return ResourceManager.GetString("Init_request_not_complete", resourceCulture);
            }
        }
        
        public static string init_value {
            get {
                return ResourceManager.GetString("init_value", resourceCulture);
            }
        }
        
        public static string initialisation {
            get {
                return ResourceManager.GetString("initialisation", resourceCulture);
            }
        }
        
        public static string initializing_webview {
            get {
                return ResourceManager.GetString("initializing_webview", resourceCulture);
            }
        }
        
        public static string insert {
            get {
                return ResourceManager.GetString("insert", resourceCulture);
            }
        }
        
        public static string instance_name {
            get {
                return ResourceManager.GetString("instance_name", resourceCulture);
            }
        }
        
        public static string instance_type {
            get {
                return ResourceManager.GetString("instance_type", resourceCulture);
            }
        }
        
        public static string interval {
            get {
                return ResourceManager.GetString("interval", resourceCulture);
            }
        }
        
        public static string invalid_description {
            get {
                return ResourceManager.GetString("invalid_description", resourceCulture);
            }
        }
        
        public static string invalid_directory_path {
            get {
                return ResourceManager.GetString("invalid_directory_path", resourceCulture);
            }
        }
        
        public static string invalid_identifier {
            get {
                return ResourceManager.GetString("invalid_identifier", resourceCulture);
            }
        }
        
        public static string ipaddress {
            get {
                return ResourceManager.GetString("ipaddress", resourceCulture);
            }
        }
        
        public static string is_active {
            get {
                return ResourceManager.GetString("is_active", resourceCulture);
            }
        }
        
        public static string is_config {
            get {
                return ResourceManager.GetString("is_config", resourceCulture);
            }
        }
        
        public static string is_now {
            get {
                return ResourceManager.GetString("is_now", resourceCulture);
            }
        }
        
        public static string issues_during_import_wrong_password {
            get {
                return ResourceManager.GetString("issues_during_import_wrong_password", resourceCulture);
            }
        }
        
        public static string item_count {
            get {
                return ResourceManager.GetString("item_count", resourceCulture);
            }
        }
        
        public static string item_description {
            get {
                return ResourceManager.GetString("item_description", resourceCulture);
            }
        }
        
        public static string item_with_same_name_already_exists {
            get {
                return ResourceManager.GetString("item_with_same_name_already_exists", resourceCulture);
            }
        }
        
        public static string last_update {
            get {
                return ResourceManager.GetString("last_update", resourceCulture);
            }
        }
        
        public static string last_value {
            get {
                return ResourceManager.GetString("last_value", resourceCulture);
            }
        }
        
        public static string last_value_update {
            get {
                return ResourceManager.GetString("last_value_update", resourceCulture);
            }
        }
        
        public static string last_value_updated {
            get {
                return ResourceManager.GetString("last_value_updated", resourceCulture);
            }
        }
        
        public static string last_values {
            get {
                return ResourceManager.GetString("last_values", resourceCulture);
            }
        }
        
        public static string latitude {
            get {
                return ResourceManager.GetString("latitude", resourceCulture);
            }
        }
        
        public static string left {
            get {
                return ResourceManager.GetString("left", resourceCulture);
            }
        }
        
        public static string legend {
            get {
                return ResourceManager.GetString("legend", resourceCulture);
            }
        }
        
        public static string legend_placement {
            get {
                return ResourceManager.GetString("legend_placement", resourceCulture);
            }
        }
        
        public static string legend_width {
            get {
                return ResourceManager.GetString("legend_width", resourceCulture);
            }
        }
        
        public static string limit_maximum_values {
            get {
                return ResourceManager.GetString("limit_maximum_values", resourceCulture);
            }
        }
        
        public static string line {
            get {
                return ResourceManager.GetString("line", resourceCulture);
            }
        }
        
        public static string line_chart {
            get {
                return ResourceManager.GetString("line_chart", resourceCulture);
            }
        }
        
        public static string line_chart_updated {
            get {
                return ResourceManager.GetString("line_chart_updated", resourceCulture);
            }
        }
        
        public static string load_cache {
            get {
                return ResourceManager.GetString("load_cache", resourceCulture);
            }
        }
        
        public static string load_config_data {
            get {
                return ResourceManager.GetString("load_config_data", resourceCulture);
            }
        }
        
        public static string load_images {
            get {
                return ResourceManager.GetString("load_images", resourceCulture);
            }
        }
        
        public static string load_profile {
            get {
                return ResourceManager.GetString("load_profile", resourceCulture);
            }
        }
        
        public static string loading_diagram {
            get {
                return ResourceManager.GetString("loading_diagram", resourceCulture);
            }
        }
        
        public static string loading_finished {
            get {
                return ResourceManager.GetString("loading_finished", resourceCulture);
            }
        }
        
        public static string loading_please_wait {
            get {
                return ResourceManager.GetString("loading_please_wait", resourceCulture);
            }
        }
        
        public static string loading_ui {
            get {
                return ResourceManager.GetString("loading_ui", resourceCulture);
            }
        }
        
        public static string loading_url {
            get {
                return ResourceManager.GetString("loading_url", resourceCulture);
            }
        }
        
        public static string log_information {
            get {
                return ResourceManager.GetString("log_information", resourceCulture);
            }
        }
        
        public static string logging_some_information {
            get {
                return ResourceManager.GetString("logging_some_information", resourceCulture);
            }
        }
        
        public static string login_advancedsettings {
            get {
                return ResourceManager.GetString("login_advancedsettings", resourceCulture);
            }
        }
        
        public static string login_askforoverwritepassword_message {
            get {
                return ResourceManager.GetString("login_askforoverwritepassword_message", resourceCulture);
            }
        }
        
        public static string login_askforoverwritepassword_title {
            get {
                return ResourceManager.GetString("login_askforoverwritepassword_title", resourceCulture);
            }
        }
        
        public static string login_askforprofilename_message {
            get {
                return ResourceManager.GetString("login_askforprofilename_message", resourceCulture);
            }
        }
        
        public static string login_askforprofilename_title {
            get {
                return ResourceManager.GetString("login_askforprofilename_title", resourceCulture);
            }
        }
        
        public static string login_askforstorage_message {
            get {
                return ResourceManager.GetString("login_askforstorage_message", resourceCulture);
            }
        }
        
        public static string login_askforstorage_title {
            get {
                return ResourceManager.GetString("login_askforstorage_title", resourceCulture);
            }
        }
        
        public static string login_connect {
            get {
                return ResourceManager.GetString("login_connect", resourceCulture);
            }
        }
        
        public static string login_forcerouterconnection {
            get {
                return ResourceManager.GetString("login_forcerouterconnection", resourceCulture);
            }
        }
        
        public static string login_hostid {
            get {
                return ResourceManager.GetString("login_hostid", resourceCulture);
            }
        }
        
        public static string login_localconnection {
            get {
                return ResourceManager.GetString("login_localconnection", resourceCulture);
            }
        }
        
        public static string login_logging_in {
            get {
                return ResourceManager.GetString("login_logging_in", resourceCulture);
            }
        }
        
        public static string login_port {
            get {
                return ResourceManager.GetString("login_port", resourceCulture);
            }
        }
        
        public static string login_pw {
            get {
                return ResourceManager.GetString("login_pw", resourceCulture);
            }
        }
        
        public static string login_rememberpassword {
            get {
                return ResourceManager.GetString("login_rememberpassword", resourceCulture);
            }
        }
        
        public static string login_remoteconnection {
            get {
                return ResourceManager.GetString("login_remoteconnection", resourceCulture);
            }
        }
        
        public static string login_secure {
            get {
                return ResourceManager.GetString("login_secure", resourceCulture);
            }
        }
        
        public static string login_username {
            get {
                return ResourceManager.GetString("login_username", resourceCulture);
            }
        }
        
        public static string logincontrol_addedprofiledict {
            get {
                return ResourceManager.GetString("logincontrol_addedprofiledict", resourceCulture);
            }
        }
        
        public static string logincontrol_cannotloadview {
            get {
                return ResourceManager.GetString("logincontrol_cannotloadview", resourceCulture);
            }
        }
        
        public static string logincontrol_info {
            get {
                return ResourceManager.GetString("logincontrol_info", resourceCulture);
            }
        }
        
        public static string logincontrol_loginsettings {
            get {
                return ResourceManager.GetString("logincontrol_loginsettings", resourceCulture);
            }
        }
        
        public static string logincontrol_mainmenu {
            get {
                return ResourceManager.GetString("logincontrol_mainmenu", resourceCulture);
            }
        }
        
        public static string logincontrol_manuallogin {
            get {
                return ResourceManager.GetString("logincontrol_manuallogin", resourceCulture);
            }
        }
        
        public static string logincontrol_nopingfromhostyet {
            get {
                return ResourceManager.GetString("logincontrol_nopingfromhostyet", resourceCulture);
            }
        }
        
        public static string logincontrol_registerprofile {
            get {
                return ResourceManager.GetString("logincontrol_registerprofile", resourceCulture);
            }
        }
        
        public static string logincontrol_removeprofiledict {
            get {
                return ResourceManager.GetString("logincontrol_removeprofiledict", resourceCulture);
            }
        }
        
        public static string logincontrol_scanforhosts {
            get {
                return ResourceManager.GetString("logincontrol_scanforhosts", resourceCulture);
            }
        }
        
        public static string logincontrol_storedlogins {
            get {
                return ResourceManager.GetString("logincontrol_storedlogins", resourceCulture);
            }
        }
        
        public static string logincontrol_tryfocus {
            get {
                return ResourceManager.GetString("logincontrol_tryfocus", resourceCulture);
            }
        }
        
        public static string logincontrol_unsuccessfullogin_cancelled_message {
            get {
                return ResourceManager.GetString("logincontrol_unsuccessfullogin_cancelled_message", resourceCulture);
            }
        }
        
        public static string logincontrol_unsuccessfullogin_message {
            get {
                return ResourceManager.GetString("logincontrol_unsuccessfullogin_message", resourceCulture);
            }
        }
        
        public static string logincontrol_unsuccessfullogin_timeout_message {
            get {
                return ResourceManager.GetString("logincontrol_unsuccessfullogin_timeout_message", resourceCulture);
            }
        }
        
        public static string logincontrol_unsuccessfullogin_title {
            get {
                return ResourceManager.GetString("logincontrol_unsuccessfullogin_title", resourceCulture);
            }
        }
        
        public static string loginsettings_animateddialogs_now {
            get {
                return ResourceManager.GetString("loginsettings_animateddialogs_now", resourceCulture);
            }
        }
        
        public static string loginsettings_areyousure {
            get {
                return ResourceManager.GetString("loginsettings_areyousure", resourceCulture);
            }
        }
        
        public static string loginsettings_connectionsettings {
            get {
                return ResourceManager.GetString("loginsettings_connectionsettings", resourceCulture);
            }
        }
        
        public static string loginsettings_forcerouterconnection_description {
            get {
                return ResourceManager.GetString("loginsettings_forcerouterconnection_description", resourceCulture);
            }
        }
        
        public static string loginsettings_forcerouterconnection_now {
            get {
                return ResourceManager.GetString("loginsettings_forcerouterconnection_now", resourceCulture);
            }
        }
        
        public static string loginsettings_locale_invalid {
            get {
                return ResourceManager.GetString("loginsettings_locale_invalid", resourceCulture);
            }
        }
        
        public static string loginsettings_locale_now {
            get {
                return ResourceManager.GetString("loginsettings_locale_now", resourceCulture);
            }
        }
        
        public static string loginsettings_localisation {
            get {
                return ResourceManager.GetString("loginsettings_localisation", resourceCulture);
            }
        }
        
        public static string loginsettings_localisation_preferred {
            get {
                return ResourceManager.GetString("loginsettings_localisation_preferred", resourceCulture);
            }
        }
        
        public static string loginsettings_otherprefs_animateoption {
            get {
                return ResourceManager.GetString("loginsettings_otherprefs_animateoption", resourceCulture);
            }
        }
        
        public static string loginsettings_otherprefs_description {
            get {
                return ResourceManager.GetString("loginsettings_otherprefs_description", resourceCulture);
            }
        }
        
        public static string loginsettings_otherprefs_showlastxlogins {
            get {
                return ResourceManager.GetString("loginsettings_otherprefs_showlastxlogins", resourceCulture);
            }
        }
        
        public static string loginsettings_otherprefs_showlastxlogins_invalid_reset {
            get {
                return ResourceManager.GetString("loginsettings_otherprefs_showlastxlogins_invalid_reset", resourceCulture);
            }
        }
        
        public static string loginsettings_otherprefs_showlastxlogins_now {
            get {
                return ResourceManager.GetString("loginsettings_otherprefs_showlastxlogins_now", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles_removeall {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles_removeall", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles_removeall_confirmation {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles_removeall_confirmation", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles_removepasswords {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles_removepasswords", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles_removepasswords_confirmation {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles_removepasswords_confirmation", resourceCulture);
            }
        }
        
        public static string loginsettings_storedprofiles_removingprofiles {
            get {
                return ResourceManager.GetString("loginsettings_storedprofiles_removingprofiles", resourceCulture);
            }
        }
        
        public static string loginsettings_theme_invalid {
            get {
                return ResourceManager.GetString("loginsettings_theme_invalid", resourceCulture);
            }
        }
        
        public static string loginsettings_theme_now {
            get {
                return ResourceManager.GetString("loginsettings_theme_now", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_fetchingdata_description {
            get {
                return ResourceManager.GetString("loginsettings_timeout_fetchingdata_description", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_fetchinginitdata_invalid_reset {
            get {
                return ResourceManager.GetString("loginsettings_timeout_fetchinginitdata_invalid_reset", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_fetchinginitdata_now {
            get {
                return ResourceManager.GetString("loginsettings_timeout_fetchinginitdata_now", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_loginattempt_description {
            get {
                return ResourceManager.GetString("loginsettings_timeout_loginattempt_description", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_loginattempt_invalid_reset {
            get {
                return ResourceManager.GetString("loginsettings_timeout_loginattempt_invalid_reset", resourceCulture);
            }
        }
        
        public static string loginsettings_timeout_loginattempt_now {
            get {
                return ResourceManager.GetString("loginsettings_timeout_loginattempt_now", resourceCulture);
            }
        }
        
        public static string longitude {
            get {
                return ResourceManager.GetString("longitude", resourceCulture);
            }
        }
        
        public static string look_for_unsaved_changes {
            get {
                return ResourceManager.GetString("look_for_unsaved_changes", resourceCulture);
            }
        }
        
        public static string lower_limit {
            get {
                return ResourceManager.GetString("lower_limit", resourceCulture);
            }
        }
        
        public static string macro_code_toolbox {
            get {
                return ResourceManager.GetString("macro_code_toolbox", resourceCulture);
            }
        }
        
        public static string macro_currently_active {
            get {
                return ResourceManager.GetString("macro_currently_active", resourceCulture);
            }
        }
        
        public static string macro_editor {
            get {
                return ResourceManager.GetString("macro_editor", resourceCulture);
            }
        }
        
        public static string macro_is_currently_active {
            get {
                return ResourceManager.GetString("macro_is_currently_active", resourceCulture);
            }
        }
        
        public static string macro_name {
            get {
                return ResourceManager.GetString("macro_name", resourceCulture);
            }
        }
        
        public static string macro_name_already_exists {
            get {
                return ResourceManager.GetString("macro_name_already_exists", resourceCulture);
            }
        }
        
        public static string macro_name_not_valid {
            get {
                return ResourceManager.GetString("macro_name_not_valid", resourceCulture);
            }
        }
        
        public static string macro_template {
            get {
                return ResourceManager.GetString("macro_template", resourceCulture);
            }
        }
        
        public static string macro_template_not_valid {
            get {
                return ResourceManager.GetString("macro_template_not_valid", resourceCulture);
            }
        }
        
        public static string macro_template_with_identifier_already_exists {
            get {
                return ResourceManager.GetString("macro_template_with_identifier_already_exists", resourceCulture);
            }
        }
        
        public static string macro_templates {
            get {
                return ResourceManager.GetString("macro_templates", resourceCulture);
            }
        }
        
        public static string macro_with_identifier_already_exists {
            get {
                return ResourceManager.GetString("macro_with_identifier_already_exists", resourceCulture);
            }
        }
        
        public static string macros_with_compile_errors {
            get {
                return ResourceManager.GetString("macros_with_compile_errors", resourceCulture);
            }
        }
        
        public static string main_menu {
            get {
                return ResourceManager.GetString("main_menu", resourceCulture);
            }
        }
        
        public static string manual_logon {
            get {
                return ResourceManager.GetString("manual_logon", resourceCulture);
            }
        }
        
        public static string max_history_count {
            get {
                return ResourceManager.GetString("max_history_count", resourceCulture);
            }
        }
        
        public static string max_limit_y_axis {
            get {
                return ResourceManager.GetString("max_limit_y_axis", resourceCulture);
            }
        }
        
        public static string max_value {
            get {
                return ResourceManager.GetString("max_value", resourceCulture);
            }
        }
        
        public static string median {
            get {
                return ResourceManager.GetString("median", resourceCulture);
            }
        }
        
        public static string menu_open_close {
            get {
                return ResourceManager.GetString("menu_open_close", resourceCulture);
            }
        }
        
        public static string method_operation_not_implemented {
            get {
                return ResourceManager.GetString("method_operation_not_implemented", resourceCulture);
            }
        }
        
        public static string min_limit_y_axis {
            get {
                return ResourceManager.GetString("min_limit_y_axis", resourceCulture);
            }
        }
        
        public static string min_value {
            get {
                return ResourceManager.GetString("min_value", resourceCulture);
            }
        }
        
        public static string minutes {
            get {
                return ResourceManager.GetString("minutes", resourceCulture);
            }
        }
        
        public static string months {
            get {
                return ResourceManager.GetString("months", resourceCulture);
            }
        }
        
        public static string mouse_follower_active {
            get {
                return ResourceManager.GetString("mouse_follower_active", resourceCulture);
            }
        }
        
        public static string mouse_follower_not_active {
            get {
                return ResourceManager.GetString("mouse_follower_not_active", resourceCulture);
            }
        }
        
        public static string name {
            get {
                return ResourceManager.GetString("name", resourceCulture);
            }
        }
        
        public static string navigated_to_schema {
            get {
                return ResourceManager.GetString("navigated_to_schema", resourceCulture);
            }
        }
        
        public static string new_password {
            get {
                return ResourceManager.GetString("new_password", resourceCulture);
            }
        }
        
        public static string new_password_doesn_t_match {
            get {
                return ResourceManager.GetString("new_password_doesn't_match", resourceCulture);
            }
        }
        
        public static string new_value {
            get {
                return ResourceManager.GetString("new_value", resourceCulture);
            }
        }
        
        public static string new_viewer_version_available {
            get {
                return ResourceManager.GetString("new_viewer_version_available", resourceCulture);
            }
        }
        
        public static string new_viewer_version_title {
            get {
                return ResourceManager.GetString("new_viewer_version_title", resourceCulture);
            }
        }
        
        public static string next_cleanup {
            get {
                return ResourceManager.GetString("next_cleanup", resourceCulture);
            }
        }
        
        public static string next_refresh {
            get {
                return ResourceManager.GetString("next_refresh", resourceCulture);
            }
        }
        
        public static string no_entry_channels {
            get {
                return ResourceManager.GetString("no_entry_channels", resourceCulture);
            }
        }
        
        public static string no_issues_during_testing {
            get {
                return ResourceManager.GetString("no_issues_during_testing", resourceCulture);
            }
        }
        
        public static string no_limit_all_values {
            get {
                return ResourceManager.GetString("no_limit_all_values", resourceCulture);
            }
        }
        
        public static string no_refresh_active {
            get {
                return ResourceManager.GetString("no_refresh_active", resourceCulture);
            }
        }
        
        public static string no_replacements_for_control {
            get {
                return ResourceManager.GetString("no_replacements_for_control", resourceCulture);
            }
        }
        
        public static string no_replaces {
            get {
                return ResourceManager.GetString("no_replaces", resourceCulture);
            }
        }
        
        public static string no_results_yet {
            get {
                return ResourceManager.GetString("no_results_yet", resourceCulture);
            }
        }
        
        public static string no_stored_hashes {
            get {
                return ResourceManager.GetString("no_stored_hashes", resourceCulture);
            }
        }
        
        public static string no_subscribed_diagram_count {
            get {
                return ResourceManager.GetString("no_subscribed_diagram_count", resourceCulture);
            }
        }
        
        public static string no_unsaved_changes {
            get {
                return ResourceManager.GetString("no_unsaved_changes", resourceCulture);
            }
        }
        
        public static string no_unsubscribed_diagrams {
            get {
                return ResourceManager.GetString("no_unsubscribed_diagrams", resourceCulture);
            }
        }
        
        public static string no_valid_export_directory_path {
            get {
                return ResourceManager.GetString("no_valid_export_directory_path", resourceCulture);
            }
        }
        
        public static string no_valid_file_name {
            get {
                return ResourceManager.GetString("no_valid_file_name", resourceCulture);
            }
        }
        
        public static string not_prepending_timestamp_to_file_name {
            get {
                return ResourceManager.GetString("not_prepending_timestamp_to_file_name", resourceCulture);
            }
        }
        
        public static string not_valid_identifier_for_formula {
            get {
                return ResourceManager.GetString("not_valid_identifier_for_formula", resourceCulture);
            }
        }
        
        public static string not_valid_identifier_for_macro {
            get {
                return ResourceManager.GetString("not_valid_identifier_for_macro", resourceCulture);
            }
        }
        
        public static string nothing_to_export {
            get {
                return ResourceManager.GetString("nothing_to_export", resourceCulture);
            }
        }
        
        public static string offset {
            get {
                return ResourceManager.GetString("offset", resourceCulture);
            }
        }
        
        public static string offset_unit {
            get {
                return ResourceManager.GetString("offset_unit", resourceCulture);
            }
        }
        
        public static string old_password {
            get {
                return ResourceManager.GetString("old_password", resourceCulture);
            }
        }
        
        public static string old_version_message {
            get {
                return ResourceManager.GetString("old_version_message", resourceCulture);
            }
        }
        
        public static string only_on_change {
            get {
                return ResourceManager.GetString("only_on_change", resourceCulture);
            }
        }
        
        public static string only_on_change_level {
            get {
                return ResourceManager.GetString("only_on_change_level", resourceCulture);
            }
        }
        
        public static string opc {
            get {
                return ResourceManager.GetString("opc", resourceCulture);
            }
        }
        
        public static string open_element_edit_replaces {
            get {
                return ResourceManager.GetString("open_element_edit_replaces", resourceCulture);
            }
        }
        
        public static string open_element_new_window {
            get {
                return ResourceManager.GetString("open_element_new_window", resourceCulture);
            }
        }
        
        public static string open_folder {
            get {
                return ResourceManager.GetString("open_folder", resourceCulture);
            }
        }
        
        public static string open_help_page_msdn {
            get {
                return ResourceManager.GetString("open_help_page_msdn", resourceCulture);
            }
        }
        
        public static string operation_cancelled {
            get {
                return ResourceManager.GetString("operation_cancelled", resourceCulture);
            }
        }
        
        public static string overwrite_existing_file {
            get {
                return ResourceManager.GetString("overwrite_existing_file", resourceCulture);
            }
        }
        
        public static string password {
            get {
                return ResourceManager.GetString("password", resourceCulture);
            }
        }
        
        public static string password_debug_mode {
            get {
                return ResourceManager.GetString("password_debug_mode", resourceCulture);
            }
        }
        
        public static string password_not_correct {
            get {
                return ResourceManager.GetString("password_not_correct", resourceCulture);
            }
        }
        
        public static string password_successfully_changed {
            get {
                return ResourceManager.GetString("password_successfully_changed", resourceCulture);
            }
        }
        
        public static string path_invalid {
            get {
                return ResourceManager.GetString("path_invalid", resourceCulture);
            }
        }
        
        public static string perm_dk_config {
            get {
                return ResourceManager.GetString("perm_dk_config", resourceCulture);
            }
        }
        
        public static string perm_rule_config {
            get {
                return ResourceManager.GetString("perm_rule_config", resourceCulture);
            }
        }
        
        public static string perm_user_config {
            get {
                return ResourceManager.GetString("perm_user_config", resourceCulture);
            }
        }
        
        public static string perm_xaml_config {
            get {
                return ResourceManager.GetString("perm_xaml_config", resourceCulture);
            }
        }
        
        public static string pick_color {
            get {
                return ResourceManager.GetString("pick_color", resourceCulture);
            }
        }
        
        public static string pick_date_range {
            get {
                return ResourceManager.GetString("pick_date_range", resourceCulture);
            }
        }
        
        public static string pie {
            get {
                return ResourceManager.GetString("pie", resourceCulture);
            }
        }
        
        public static string pie_chart {
            get {
                return ResourceManager.GetString("pie_chart", resourceCulture);
            }
        }
        
        public static string please_enter_decrypt_password {
            get {
                return ResourceManager.GetString("please_enter_decrypt_password", resourceCulture);
            }
        }
        
        public static string please_enter_identifier_for_item {
            get {
                return ResourceManager.GetString("please_enter_identifier_for_item", resourceCulture);
            }
        }
        
        public static string please_pick_color {
            get {
                return ResourceManager.GetString("please_pick_color", resourceCulture);
            }
        }
        
        public static string please_wait {
            get {
                return ResourceManager.GetString("please_wait", resourceCulture);
            }
        }
        
        public static string prepending_timestamp_to_file_name {
            get {
                return ResourceManager.GetString("prepending_timestamp_to_file_name", resourceCulture);
            }
        }
        
        public static string press_generate {
            get {
                return ResourceManager.GetString("press_generate", resourceCulture);
            }
        }
        
        public static string preview {
            get {
                return ResourceManager.GetString("preview", resourceCulture);
            }
        }
        
        public static string programmable_interfaces {
            get {
                return ResourceManager.GetString("programmable_interfaces", resourceCulture);
            }
        }
        
        public static string programming {
            get {
                return ResourceManager.GetString("programming", resourceCulture);
            }
        }
        
        public static string read {
            get {
                return ResourceManager.GetString("read", resourceCulture);
            }
        }
        
        public static string read_base_configuration {
            get {
                return ResourceManager.GetString("read_base_configuration", resourceCulture);
            }
        }
        
        public static string read_only {
            get {
                return ResourceManager.GetString("read_only", resourceCulture);
            }
        }
        
        public static string received_answer_for_request {
            get {
                return ResourceManager.GetString("received_answer_for_request", resourceCulture);
            }
        }
        
        public static string redundance_host_ip {
            get {
                return ResourceManager.GetString("redundance_host_ip", resourceCulture);
            }
        }
        
        public static string refresh_active {
            get {
                return ResourceManager.GetString("refresh_active", resourceCulture);
            }
        }
        
        public static string refresh_all_values {
            get {
                return ResourceManager.GetString("refresh_all_values", resourceCulture);
            }
        }
        
        public static string refresh_and_request_pressed {
            get {
                return ResourceManager.GetString("refresh_and_request_pressed", resourceCulture);
            }
        }
        
        public static string refresh_current_connection {
            get {
                return ResourceManager.GetString("refresh_current_connection", resourceCulture);
            }
        }
        
        public static string refresh_data_every_x_seconds {
            get {
                return ResourceManager.GetString("refresh_data_every_x_seconds", resourceCulture);
            }
        }
        
        public static string refresh_load_xaml {
            get {
                return ResourceManager.GetString("refresh_load_xaml", resourceCulture);
            }
        }
        
        public static string refresh_mode {
            get {
                return ResourceManager.GetString("refresh_mode", resourceCulture);
            }
        }
        
        public static string refresh_pressed {
            get {
                return ResourceManager.GetString("refresh_pressed", resourceCulture);
            }
        }
        
        public static string refresh_pressed_f5 {
            get {
                return ResourceManager.GetString("refresh_pressed_f5", resourceCulture);
            }
        }
        
        public static string refresh_time_in_seconds {
            get {
                return ResourceManager.GetString("refresh_time_in_seconds", resourceCulture);
            }
        }
        
        public static string refresh_xaml {
            get {
                return ResourceManager.GetString("refresh_xaml", resourceCulture);
            }
        }
        
        public static string reload {
            get {
                return ResourceManager.GetString("reload", resourceCulture);
            }
        }
        
        public static string reload_host {
            get {
                return ResourceManager.GetString("reload_host", resourceCulture);
            }
        }
        
        public static string reload_macros {
            get {
                return ResourceManager.GetString("reload_macros", resourceCulture);
            }
        }
        
        public static string reload_macros_button_sendreload {
            get {
                return ResourceManager.GetString("reload_macros_button_sendreload", resourceCulture);
            }
        }
        
        public static string reload_macros_callDispose {
            get {
                return ResourceManager.GetString("reload_macros_callDispose", resourceCulture);
            }
        }
        
        public static string reload_macros_callInit {
            get {
                return ResourceManager.GetString("reload_macros_callInit", resourceCulture);
            }
        }
        
        public static string reload_macros_dkrefnull {
            get {
                return ResourceManager.GetString("reload_macros_dkrefnull", resourceCulture);
            }
        }
        
        public static string reload_macros_loaddatafromdb {
            get {
                return ResourceManager.GetString("reload_macros_loaddatafromdb", resourceCulture);
            }
        }
        
        public static string reload_macros_running_tryagain {
            get {
                return ResourceManager.GetString("reload_macros_running_tryagain", resourceCulture);
            }
        }
        
        public static string reload_macros_stillrunning {
            get {
                return ResourceManager.GetString("reload_macros_stillrunning", resourceCulture);
            }
        }
        
        public static string reload_not_successful {
            get {
                return ResourceManager.GetString("reload_not_successful", resourceCulture);
            }
        }
        
        public static string reload_not_successful_save_all_data {
            get {
                return ResourceManager.GetString("reload_not_successful_save_all_data", resourceCulture);
            }
        }
        
        public static string reload_question {
            get {
                return ResourceManager.GetString("reload_question", resourceCulture);
            }
        }
        
        public static string reload_successful {
            get {
                return ResourceManager.GetString("reload_successful", resourceCulture);
            }
        }
        
        public static string reload_values_from_to_area {
            get {
                return ResourceManager.GetString("reload_values_from_to_area", resourceCulture);
            }
        }
        
        public static string reloading_host {
            get {
                return ResourceManager.GetString("reloading_host", resourceCulture);
            }
        }
        
        public static string remote_connection {
            get {
                return ResourceManager.GetString("remote_connection", resourceCulture);
            }
        }
        
        public static string remove_item {
            get {
                return ResourceManager.GetString("remove_item", resourceCulture);
            }
        }
        
        public static string removing_handler {
            get {
                return ResourceManager.GetString("removing_handler", resourceCulture);
            }
        }
        
        public static string removing_handler_before_adding {
            get {
                return ResourceManager.GetString("removing_handler_before_adding", resourceCulture);
            }
        }
        
        public static string repeat_new_password {
            get {
                return ResourceManager.GetString("repeat_new_password", resourceCulture);
            }
        }
        
        public static string request {
            get {
                return ResourceManager.GetString("request", resourceCulture);
            }
        }
        
        public static string request_host_data {
            get {
                return ResourceManager.GetString("request_host_data", resourceCulture);
            }
        }
        
        public static string request_to_dk_for_timeperiod {
            get {
                return ResourceManager.GetString("request_to_dk_for_timeperiod", resourceCulture);
            }
        }
        
        public static string request_value {
            get {
                return ResourceManager.GetString("request_value", resourceCulture);
            }
        }
        
        public static string request_value_for_datakonfig {
            get {
                return ResourceManager.GetString("request_value_for_datakonfig", resourceCulture);
            }
        }
        
        public static string request_value_for_datakonfig_timed_out {
            get {
                return ResourceManager.GetString("request_value_for_datakonfig_timed_out", resourceCulture);
            }
        }
        
        public static string reset {
            get {
                return ResourceManager.GetString("reset", resourceCulture);
            }
        }
        
        public static string reset_all {
            get {
                return ResourceManager.GetString("reset_all", resourceCulture);
            }
        }
        
        public static string reset_back_to_default {
            get {
                return ResourceManager.GetString("reset_back_to_default", resourceCulture);
            }
        }
        
        public static string reset_diagram_setting {
            get {
                return ResourceManager.GetString("reset_diagram_setting", resourceCulture);
            }
        }
        
        public static string reset_diagram_setting_restore_default {
            get {
                return ResourceManager.GetString("reset_diagram_setting_restore_default", resourceCulture);
            }
        }
        
        public static string reset_type_filter {
            get {
                return ResourceManager.GetString("reset_type_filter", resourceCulture);
            }
        }
        
        public static string reset_zoom {
            get {
                return ResourceManager.GetString("reset_zoom", resourceCulture);
            }
        }
        
        public static string resets_zoom {
            get {
                return ResourceManager.GetString("resets_zoom", resourceCulture);
            }
        }
        
        public static string resize_starting_dimensions {
            get {
                return ResourceManager.GetString("resize_starting_dimensions", resourceCulture);
            }
        }
        
        public static string resize_starting_point {
            get {
                return ResourceManager.GetString("resize_starting_point", resourceCulture);
            }
        }
        
        public static string resources_added_successfully {
            get {
                return ResourceManager.GetString("resources_added_successfully", resourceCulture);
            }
        }
        
        public static string resources_saved {
            get {
                return ResourceManager.GetString("resources_saved", resourceCulture);
            }
        }
        
        public static string result {
            get {
                return ResourceManager.GetString("result", resourceCulture);
            }
        }
        
        public static string result_type {
            get {
                return ResourceManager.GetString("result_type", resourceCulture);
            }
        }
        
        public static string result_value {
            get {
                return ResourceManager.GetString("result_value", resourceCulture);
            }
        }
        
        public static string resulting_date {
            get {
                return ResourceManager.GetString("resulting_date", resourceCulture);
            }
        }
        
        public static string resulting_file_path {
            get {
                return ResourceManager.GetString("resulting_file_path", resourceCulture);
            }
        }
        
        public static string resulting_parameter_string {
            get {
                return ResourceManager.GetString("resulting_parameter_string", resourceCulture);
            }
        }
        
        public static string results {
            get {
                return ResourceManager.GetString("results", resourceCulture);
            }
        }
        
        public static string returns {
            get {
                return ResourceManager.GetString("returns", resourceCulture);
            }
        }
        
        public static string reuse_existing_data {
            get {
                return ResourceManager.GetString("reuse_existing_data", resourceCulture);
            }
        }
        
        public static string revert {
            get {
                return ResourceManager.GetString("revert", resourceCulture);
            }
        }
        
        public static string right {
            get {
                return ResourceManager.GetString("right", resourceCulture);
            }
        }
        
        public static string router_active {
            get {
                return ResourceManager.GetString("router_active", resourceCulture);
            }
        }
        
        public static string rule_currently_active {
            get {
                return ResourceManager.GetString("rule_currently_active", resourceCulture);
            }
        }
        
        public static string rule_type {
            get {
                return ResourceManager.GetString("rule_type", resourceCulture);
            }
        }
        
        public static string rules {
            get {
                return ResourceManager.GetString("rules", resourceCulture);
            }
        }
        
        public static string save {
            get {
                return ResourceManager.GetString("save", resourceCulture);
            }
        }
        
        public static string save_all {
            get {
                return ResourceManager.GetString("save_all", resourceCulture);
            }
        }
        
        public static string save_current {
            get {
                return ResourceManager.GetString("save_current", resourceCulture);
            }
        }
        
        public static string save_current_data {
            get {
                return ResourceManager.GetString("save_current_data", resourceCulture);
            }
        }
        
        public static string save_data {
            get {
                return ResourceManager.GetString("save_data", resourceCulture);
            }
        }
        
        public static string saving_items {
            get {
                return ResourceManager.GetString("saving_items", resourceCulture);
            }
        }
        
        public static string schema_does_not_exist {
            get {
                return ResourceManager.GetString("schema_does_not_exist", resourceCulture);
            }
        }
        
        public static string schema_name_already_exists {
            get {
                return ResourceManager.GetString("schema_name_already_exists", resourceCulture);
            }
        }
        
        public static string schema_with_identifier_already_exists {
            get {
                return ResourceManager.GetString("schema_with_identifier_already_exists", resourceCulture);
            }
        }
        
        public static string search {
            get {
                return ResourceManager.GetString("search", resourceCulture);
            }
        }
        
        public static string search_datakonfig {
            get {
                return ResourceManager.GetString("search_datakonfig", resourceCulture);
            }
        }
        
        public static string search_expression {
            get {
                return ResourceManager.GetString("search_expression", resourceCulture);
            }
        }
        
        public static string search_for_unsaved_changes {
            get {
                return ResourceManager.GetString("search_for_unsaved_changes", resourceCulture);
            }
        }
        
        public static string search_identifier_cannot_be_empty {
            get {
                return ResourceManager.GetString("search_identifier_cannot_be_empty", resourceCulture);
            }
        }
        
        public static string search_input {
            get {
                return ResourceManager.GetString("search_input", resourceCulture);
            }
        }
        
        public static string search_parameter {
            get {
                return ResourceManager.GetString("search_parameter", resourceCulture);
            }
        }
        
        public static string search_results {
            get {
                return ResourceManager.GetString("search_results", resourceCulture);
            }
        }
        
        public static string searching {
            get {
                return ResourceManager.GetString("searching", resourceCulture);
            }
        }
        
        public static string searching_for_simon {
            get {
                return ResourceManager.GetString("searching_for_simon", resourceCulture);
            }
        }
        
        public static string secure_for_revision {
            get {
                return ResourceManager.GetString("secure_for_revision", resourceCulture);
            }
        }
        
        public static string select {
            get {
                return ResourceManager.GetString("select", resourceCulture);
            }
        }
        
        public static string select_all {
            get {
                return ResourceManager.GetString("select_all", resourceCulture);
            }
        }
        
        public static string select_axis_color {
            get {
                return ResourceManager.GetString("select_axis_color", resourceCulture);
            }
        }
        
        public static string select_background_color {
            get {
                return ResourceManager.GetString("select_background_color", resourceCulture);
            }
        }
        
        public static string select_chart_type {
            get {
                return ResourceManager.GetString("select_chart_type", resourceCulture);
            }
        }
        
        public static string select_export_directory {
            get {
                return ResourceManager.GetString("select_export_directory", resourceCulture);
            }
        }
        
        public static string select_export_items {
            get {
                return ResourceManager.GetString("select_export_items", resourceCulture);
            }
        }
        
        public static string select_export_location {
            get {
                return ResourceManager.GetString("select_export_location", resourceCulture);
            }
        }
        
        public static string select_font_color {
            get {
                return ResourceManager.GetString("select_font_color", resourceCulture);
            }
        }
        
        public static string select_legend_background_color {
            get {
                return ResourceManager.GetString("select_legend_background_color", resourceCulture);
            }
        }
        
        public static string select_legend_font_color {
            get {
                return ResourceManager.GetString("select_legend_font_color", resourceCulture);
            }
        }
        
        public static string select_legend_front_color {
            get {
                return ResourceManager.GetString("select_legend_front_color", resourceCulture);
            }
        }
        
        public static string select_schema {
            get {
                return ResourceManager.GetString("select_schema", resourceCulture);
            }
        }
        
        public static string select_starting_time {
            get {
                return ResourceManager.GetString("select_starting_time", resourceCulture);
            }
        }
        
        public static string select_type {
            get {
                return ResourceManager.GetString("select_type", resourceCulture);
            }
        }
        
        public static string select_valid_export_path_first {
            get {
                return ResourceManager.GetString("select_valid_export_path_first", resourceCulture);
            }
        }
        
        public static string selected {
            get {
                return ResourceManager.GetString("selected", resourceCulture);
            }
        }
        
        public static string sending_request {
            get {
                return ResourceManager.GetString("sending_request", resourceCulture);
            }
        }
        
        public static string sending_request_timed_out {
            get {
                return ResourceManager.GetString("sending_request_timed_out", resourceCulture);
            }
        }
        
        public static string set_appearance_of_diagram {
            get {
                return ResourceManager.GetString("set_appearance_of_diagram", resourceCulture);
            }
        }
        
        public static string set_limits_for_axes {
            get {
                return ResourceManager.GetString("set_limits_for_axes", resourceCulture);
            }
        }
        
        public static string set_selected_datakonfigs {
            get {
                return ResourceManager.GetString("set_selected_datakonfigs", resourceCulture);
            }
        }
        
        public static string settings {
            get {
                return ResourceManager.GetString("settings", resourceCulture);
            }
        }
        
        public static string settings_hash {
            get {
                return ResourceManager.GetString("settings_hash", resourceCulture);
            }
        }
        
        public static string settings_open {
            get {
                return ResourceManager.GetString("settings_open", resourceCulture);
            }
        }
        
        public static string show_debug_in_control {
            get {
                return ResourceManager.GetString("show_debug_in_control", resourceCulture);
            }
        }
        
        public static string show_details {
            get {
                return ResourceManager.GetString("show_details", resourceCulture);
            }
        }
        
        public static string show_hostlog {
            get {
                return ResourceManager.GetString("show_hostlog", resourceCulture);
            }
        }
        
        public static string show_legend {
            get {
                return ResourceManager.GetString("show_legend", resourceCulture);
            }
        }
        
        public static string show_line {
            get {
                return ResourceManager.GetString("show_line", resourceCulture);
            }
        }
        
        public static string show_live_changes {
            get {
                return ResourceManager.GetString("show_live_changes", resourceCulture);
            }
        }
        
        public static string show_system_datakonfig {
            get {
                return ResourceManager.GetString("show_system_datakonfig", resourceCulture);
            }
        }
        
        public static string show_x_axis {
            get {
                return ResourceManager.GetString("show_x_axis", resourceCulture);
            }
        }
        
        public static string show_y_axis {
            get {
                return ResourceManager.GetString("show_y_axis", resourceCulture);
            }
        }
        
        public static string sign_out {
            get {
                return ResourceManager.GetString("sign_out", resourceCulture);
            }
        }
        
        public static string sign_out_changes_will_be_lost {
            get {
                return ResourceManager.GetString("sign_out_changes_will_be_lost", resourceCulture);
            }
        }
        
        public static string simon_browser_manually_refreshed {
            get {
                return ResourceManager.GetString("simon_browser_manually_refreshed", resourceCulture);
            }
        }
        
        public static string simon_devops_infos {
            get {
                return ResourceManager.GetString("simon_devops_infos", resourceCulture);
            }
        }
        
        public static string simon_gauge_couldn_t_find_dk {
            get {
                return ResourceManager.GetString("simon_gauge_couldn't_find_dk", resourceCulture);
            }
        }
        
        public static string simon_gauge_minval_bigger_maxval {
            get {
                return ResourceManager.GetString("simon_gauge_minval_bigger_maxval", resourceCulture);
            }
        }
        
        public static string simon_gauge_needs_integer_numeric {
            get {
                return ResourceManager.GetString("simon_gauge_needs_integer_numeric", resourceCulture);
            }
        }
        
        public static string simon_visualisation {
            get {
                return ResourceManager.GetString("simon_visualisation", resourceCulture);
            }
        }
        
        public static string snmp {
            get {
                return ResourceManager.GetString("snmp", resourceCulture);
            }
        }
        
        public static string solar_functions {
            get {
                return ResourceManager.GetString("solar_functions", resourceCulture);
            }
        }
        
        public static string start_export {
            get {
                return ResourceManager.GetString("start_export", resourceCulture);
            }
        }
        
        public static string start_import_process {
            get {
                return ResourceManager.GetString("start_import_process", resourceCulture);
            }
        }
        
        public static string startup_schema {
            get {
                return ResourceManager.GetString("startup_schema", resourceCulture);
            }
        }
        
        public static string stored_diagram_hashes {
            get {
                return ResourceManager.GetString("stored_diagram_hashes", resourceCulture);
            }
        }
        
        public static string stored_val_in_unsaved_storage {
            get {
                return ResourceManager.GetString("stored_val_in_unsaved_storage", resourceCulture);
            }
        }
        
        public static string storedlogins_addgroup {
            get {
                return ResourceManager.GetString("storedlogins_addgroup", resourceCulture);
            }
        }
        
        public static string storedlogins_appearance {
            get {
                return ResourceManager.GetString("storedlogins_appearance", resourceCulture);
            }
        }
        
        public static string storedlogins_deletecontaineditems_message {
            get {
                return ResourceManager.GetString("storedlogins_deletecontaineditems_message", resourceCulture);
            }
        }
        
        public static string storedlogins_deletecontaineditems_title {
            get {
                return ResourceManager.GetString("storedlogins_deletecontaineditems_title", resourceCulture);
            }
        }
        
        public static string storedlogins_entergroupname_message {
            get {
                return ResourceManager.GetString("storedlogins_entergroupname_message", resourceCulture);
            }
        }
        
        public static string storedlogins_entergroupname_title {
            get {
                return ResourceManager.GetString("storedlogins_entergroupname_title", resourceCulture);
            }
        }
        
        public static string storedlogins_enterpassword_message {
            get {
                return ResourceManager.GetString("storedlogins_enterpassword_message", resourceCulture);
            }
        }
        
        public static string storedlogins_enterpassword_title {
            get {
                return ResourceManager.GetString("storedlogins_enterpassword_title", resourceCulture);
            }
        }
        
        public static string storedlogins_group_no_elements {
            get {
                return ResourceManager.GetString("storedlogins_group_no_elements", resourceCulture);
            }
        }
        
        public static string storedlogins_groupnamealreadyexists_message {
            get {
                return ResourceManager.GetString("storedlogins_groupnamealreadyexists_message", resourceCulture);
            }
        }
        
        public static string storedlogins_groupnamealreadyexists_title {
            get {
                return ResourceManager.GetString("storedlogins_groupnamealreadyexists_title", resourceCulture);
            }
        }
        
        public static string storedlogins_importpasswords_message {
            get {
                return ResourceManager.GetString("storedlogins_importpasswords_message", resourceCulture);
            }
        }
        
        public static string storedlogins_importpasswords_title {
            get {
                return ResourceManager.GetString("storedlogins_importpasswords_title", resourceCulture);
            }
        }
        
        public static string storedlogins_importprofiles {
            get {
                return ResourceManager.GetString("storedlogins_importprofiles", resourceCulture);
            }
        }
        
        public static string storedlogins_in_total {
            get {
                return ResourceManager.GetString("storedlogins_in_total", resourceCulture);
            }
        }
        
        public static string storedlogins_invalidgroupname_message {
            get {
                return ResourceManager.GetString("storedlogins_invalidgroupname_message", resourceCulture);
            }
        }
        
        public static string storedlogins_invalidgroupname_title {
            get {
                return ResourceManager.GetString("storedlogins_invalidgroupname_title", resourceCulture);
            }
        }
        
        public static string storedlogins_loadingprofiles {
            get {
                return ResourceManager.GetString("storedlogins_loadingprofiles", resourceCulture);
            }
        }
        
        public static string storedlogins_logging_in {
            get {
                return ResourceManager.GetString("storedlogins_logging_in", resourceCulture);
            }
        }
        
        public static string storedlogins_loginprocesscancelled {
            get {
                return ResourceManager.GetString("storedlogins_loginprocesscancelled", resourceCulture);
            }
        }
        
        public static string storedlogins_no_stored_profiles {
            get {
                return ResourceManager.GetString("storedlogins_no_stored_profiles", resourceCulture);
            }
        }
        
        public static string storedlogins_tempbagforlatestprofiles {
            get {
                return ResourceManager.GetString("storedlogins_tempbagforlatestprofiles", resourceCulture);
            }
        }
        
        public static string storedlogins_tempbagforprofileswithoutgroup {
            get {
                return ResourceManager.GetString("storedlogins_tempbagforprofileswithoutgroup", resourceCulture);
            }
        }
        
        public static string subscribe_diagram_settings_hash {
            get {
                return ResourceManager.GetString("subscribe_diagram_settings_hash", resourceCulture);
            }
        }
        
        public static string succesfully_exported {
            get {
                return ResourceManager.GetString("succesfully_exported", resourceCulture);
            }
        }
        
        public static string successfully_compiled_macro_code {
            get {
                return ResourceManager.GetString("successfully_compiled_macro_code", resourceCulture);
            }
        }
        
        public static string successfully_exported {
            get {
                return ResourceManager.GetString("successfully_exported", resourceCulture);
            }
        }
        
        public static string successfully_imported {
            get {
                return ResourceManager.GetString("successfully_imported", resourceCulture);
            }
        }
        
        public static string sure_to_continue_ {
            get {
                return ResourceManager.GetString("sure_to_continue?", resourceCulture);
            }
        }
        
        public static string sure_to_continue__reset_diagram_to_default {
            get {
                return ResourceManager.GetString("sure_to_continue?_reset_diagram_to_default", resourceCulture);
            }
        }
        
        public static string system_settings {
            get {
                return ResourceManager.GetString("system_settings", resourceCulture);
            }
        }
        
        public static string table_description_basic_info {
            get {
                return ResourceManager.GetString("table_description_basic_info", resourceCulture);
            }
        }
        
        public static string table_description_connected_simon_configs {
            get {
                return ResourceManager.GetString("table_description_connected_simon_configs", resourceCulture);
            }
        }
        
        public static string target {
            get {
                return ResourceManager.GetString("target", resourceCulture);
            }
        }
        
        public static string target_datakonfig {
            get {
                return ResourceManager.GetString("target_datakonfig", resourceCulture);
            }
        }
        
        public static string target_dp {
            get {
                return ResourceManager.GetString("target_dp", resourceCulture);
            }
        }
        
        public static string target_networks {
            get {
                return ResourceManager.GetString("target_networks", resourceCulture);
            }
        }
        
        public static string target_router {
            get {
                return ResourceManager.GetString("target_router", resourceCulture);
            }
        }
        
        public static string targetgrid_not_found {
            get {
                return ResourceManager.GetString("targetgrid_not_found", resourceCulture);
            }
        }
        
        public static string test {
            get {
                return ResourceManager.GetString("test", resourceCulture);
            }
        }
        
        public static string test_all {
            get {
                return ResourceManager.GetString("test_all", resourceCulture);
            }
        }
        
        public static string test_current {
            get {
                return ResourceManager.GetString("test_current", resourceCulture);
            }
        }
        
        public static string test_formula {
            get {
                return ResourceManager.GetString("test_formula", resourceCulture);
            }
        }
        
        public static string testing_macro_code {
            get {
                return ResourceManager.GetString("testing_macro_code", resourceCulture);
            }
        }
        
        public static string testing_resources {
            get {
                return ResourceManager.GetString("testing_resources", resourceCulture);
            }
        }
        
        public static string thickness {
            get {
                return ResourceManager.GetString("thickness", resourceCulture);
            }
        }
        
        public static string time {
            get {
                return ResourceManager.GetString("time", resourceCulture);
            }
        }
        
        public static string time_diagnostics {
            get {
                return ResourceManager.GetString("time_diagnostics", resourceCulture);
            }
        }
        
        public static string time_period {
            get {
                return ResourceManager.GetString("time_period", resourceCulture);
            }
        }
        
        public static string time_statistics_building_datakonfig_dictionary {
            get {
                return ResourceManager.GetString("time_statistics_building_datakonfig_dictionary", resourceCulture);
            }
        }
        
        public static string time_statistics_replacing_sdks_with_regex {
            get {
                return ResourceManager.GetString("time_statistics_replacing_sdks_with_regex", resourceCulture);
            }
        }
        
        public static string time_to_change {
            get {
                return ResourceManager.GetString("time_to_change", resourceCulture);
            }
        }
        
        public static string timeperiod_history {
            get {
                return ResourceManager.GetString("timeperiod_history", resourceCulture);
            }
        }
        
        public static string timeperiod_max_value {
            get {
                return ResourceManager.GetString("timeperiod_max_value", resourceCulture);
            }
        }
        
        public static string timeperiod_min_value {
            get {
                return ResourceManager.GetString("timeperiod_min_value", resourceCulture);
            }
        }
        
        public static string to {
            get {
                return ResourceManager.GetString("to", resourceCulture);
            }
        }
        
        public static string to_2 {
            get {
                return ResourceManager.GetString("to_2", resourceCulture);
            }
        }
        
        public static string to_refresh {
            get {
                return ResourceManager.GetString("to_refresh", resourceCulture);
            }
        }
        
        public static string toggle_legend {
            get {
                return ResourceManager.GetString("toggle_legend", resourceCulture);
            }
        }
        
        public static string total_detail {
            get {
                return ResourceManager.GetString("total_detail", resourceCulture);
            }
        }
        
        public static string transfer_reload {
            get {
                return ResourceManager.GetString("transfer_reload", resourceCulture);
            }
        }
        
        public static string trigger_logic {
            get {
                return ResourceManager.GetString("trigger_logic", resourceCulture);
            }
        }
        
        public static string trigger_variables {
            get {
                return ResourceManager.GetString("trigger_variables", resourceCulture);
            }
        }
        
        public static string triggers_always {
            get {
                return ResourceManager.GetString("triggers_always", resourceCulture);
            }
        }
        
        public static string try_refresh_missing_values {
            get {
                return ResourceManager.GetString("try_refresh_missing_values", resourceCulture);
            }
        }
        
        public static string type {
            get {
                return ResourceManager.GetString("type", resourceCulture);
            }
        }
        
        public static string type_dp {
            get {
                return ResourceManager.GetString("type_dp", resourceCulture);
            }
        }
        
        public static string udp_listen {
            get {
                return ResourceManager.GetString("udp_listen", resourceCulture);
            }
        }
        
        public static string unit {
            get {
                return ResourceManager.GetString("unit", resourceCulture);
            }
        }
        
        public static string unknown_version {
            get {
                return ResourceManager.GetString("unknown_version", resourceCulture);
            }
        }
        
        public static string unselect_all {
            get {
                return ResourceManager.GetString("unselect_all", resourceCulture);
            }
        }
        
        public static string unsubscribe_diagram_settings_hash {
            get {
                return ResourceManager.GetString("unsubscribe_diagram_settings_hash", resourceCulture);
            }
        }
        
        public static string unsubscribed_diagram_hashes {
            get {
                return ResourceManager.GetString("unsubscribed_diagram_hashes", resourceCulture);
            }
        }
        
        public static string update {
            get {
                return ResourceManager.GetString("update", resourceCulture);
            }
        }
        
        public static string update_changes {
            get {
                return ResourceManager.GetString("update_changes", resourceCulture);
            }
        }
        
        public static string update_old_hash {
            get {
                return ResourceManager.GetString("update_old_hash", resourceCulture);
            }
        }
        
        public static string update_values {
            get {
                return ResourceManager.GetString("update_values", resourceCulture);
            }
        }
        
        public static string updated_version {
            get {
                return ResourceManager.GetString("updated_version", resourceCulture);
            }
        }
        
        public static string upload {
            get {
                return ResourceManager.GetString("upload", resourceCulture);
            }
        }
        
        public static string uploading_images {
            get {
                return ResourceManager.GetString("uploading_images", resourceCulture);
            }
        }
        
        public static string upper_limit {
            get {
                return ResourceManager.GetString("upper_limit", resourceCulture);
            }
        }
        
        public static string use_init_value {
            get {
                return ResourceManager.GetString("use_init_value", resourceCulture);
            }
        }
        
        public static string use_ssl {
            get {
                return ResourceManager.GetString("use_ssl", resourceCulture);
            }
        }
        
        public static string user_dk_changes {
            get {
                return ResourceManager.GetString("user_dk_changes", resourceCulture);
            }
        }
        
        public static string user_password_request_message {
            get {
                return ResourceManager.GetString("user_password_request_message", resourceCulture);
            }
        }
        
        public static string user_password_request_title {
            get {
                return ResourceManager.GetString("user_password_request_title", resourceCulture);
            }
        }
        
        public static string user_request {
            get {
                return ResourceManager.GetString("user_request", resourceCulture);
            }
        }
        
        public static string user_type {
            get {
                return ResourceManager.GetString("user_type", resourceCulture);
            }
        }
        
        public static string user_without_identifier_already_exists {
            get {
                return ResourceManager.GetString("user_without_identifier_already_exists", resourceCulture);
            }
        }
        
        public static string user_xaml_tag {
            get {
                return ResourceManager.GetString("user_xaml_tag", resourceCulture);
            }
        }
        
        public static string user_xaml_type {
            get {
                return ResourceManager.GetString("user_xaml_type", resourceCulture);
            }
        }
        
        public static string username {
            get {
                return ResourceManager.GetString("username", resourceCulture);
            }
        }
        
        public static string username_already_exists {
            get {
                return ResourceManager.GetString("username_already_exists", resourceCulture);
            }
        }
        
        public static string users {
            get {
                return ResourceManager.GetString("users", resourceCulture);
            }
        }
        
        public static string valid_from {
            get {
                return ResourceManager.GetString("valid_from", resourceCulture);
            }
        }
        
        public static string valid_to {
            get {
                return ResourceManager.GetString("valid_to", resourceCulture);
            }
        }
        
        public static string value {
            get {
                return ResourceManager.GetString("value", resourceCulture);
            }
        }
        
        public static string value_ {
            get {
                return ResourceManager.GetString("value:", resourceCulture);
            }
        }
        
        public static string value_change_name {
            get {
                return ResourceManager.GetString("value_change_name", resourceCulture);
            }
        }
        
        public static string value_change_range {
            get {
                return ResourceManager.GetString("value_change_range", resourceCulture);
            }
        }
        
        public static string value_change_time_range {
            get {
                return ResourceManager.GetString("value_change_time_range", resourceCulture);
            }
        }
        
        public static string value_copied_clipboard {
            get {
                return ResourceManager.GetString("value_copied_clipboard", resourceCulture);
            }
        }
        
        public static string value_type {
            get {
                return ResourceManager.GetString("value_type", resourceCulture);
            }
        }
        
        public static string value_type_ {
            get {
                return ResourceManager.GetString("value_type:", resourceCulture);
            }
        }
        
        public static string values {
            get {
                return ResourceManager.GetString("values", resourceCulture);
            }
        }
        
        public static string version_conflict {
            get {
                return ResourceManager.GetString("version_conflict", resourceCulture);
            }
        }
        
        public static string veryfying_data {
            get {
                return ResourceManager.GetString("veryfying_data", resourceCulture);
            }
        }
        
        public static string viewer_control_starts {
            get {
                return ResourceManager.GetString("viewer_control_starts", resourceCulture);
            }
        }
        
        public static string viewer_variable {
            get {
                return ResourceManager.GetString("viewer_variable", resourceCulture);
            }
        }
        
        public static string wait_exporting {
            get {
                return ResourceManager.GetString("wait_exporting", resourceCulture);
            }
        }
        
        public static string waitingforhost {
            get {
                return ResourceManager.GetString("waitingforhost", resourceCulture);
            }
        }
        
        public static string want_to_dump_lastvalues {
            get {
                return ResourceManager.GetString("want_to_dump_lastvalues", resourceCulture);
            }
        }
        
        public static string want_to_reload_host {
            get {
                return ResourceManager.GetString("want_to_reload_host", resourceCulture);
            }
        }
        
        public static string want_to_remove_selected_item {
            get {
                return ResourceManager.GetString("want_to_remove_selected_item", resourceCulture);
            }
        }
        
        public static string want_to_split_jsonxaml {
            get {
                return ResourceManager.GetString("want_to_split_jsonxaml", resourceCulture);
            }
        }
        
        public static string was_not_null_cancel_prev_request {
            get {
                return ResourceManager.GetString("was_not_null_cancel_prev_request", resourceCulture);
            }
        }
        
        public static string was_null {
            get {
                return ResourceManager.GetString("was_null", resourceCulture);
            }
        }
        
        public static string weather_service {
            get {
                return ResourceManager.GetString("weather_service", resourceCulture);
            }
        }
        
        public static string weather_service_active {
            get {
                return ResourceManager.GetString("weather_service_active", resourceCulture);
            }
        }
        
        public static string width_multiplier {
            get {
                return ResourceManager.GetString("width_multiplier", resourceCulture);
            }
        }
        
        public static string wpf_resources {
            get {
                return ResourceManager.GetString("wpf_resources", resourceCulture);
            }
        }
        
        public static string wrapper_object_to_datakonfig_not_found {
            get {
                return ResourceManager.GetString("wrapper_object_to_datakonfig_not_found", resourceCulture);
            }
        }
        
        public static string write {
            get {
                return ResourceManager.GetString("write", resourceCulture);
            }
        }
        
        public static string wrong_user_data {
            get {
                return ResourceManager.GetString("wrong_user_data", resourceCulture);
            }
        }
        
        public static string wsConnInfo_connected {
            get {
                return ResourceManager.GetString("wsConnInfo_connected", resourceCulture);
            }
        }
        
        public static string wsConnInfo_connectedLocal {
            get {
                return ResourceManager.GetString("wsConnInfo_connectedLocal", resourceCulture);
            }
        }
        
        public static string wsConnInfo_connectedPunchThrough {
            get {
                return ResourceManager.GetString("wsConnInfo_connectedPunchThrough", resourceCulture);
            }
        }
        
        public static string wsConnInfo_connectedRouter {
            get {
                return ResourceManager.GetString("wsConnInfo_connectedRouter", resourceCulture);
            }
        }
        
        public static string wsConnInfo_disconnected {
            get {
                return ResourceManager.GetString("wsConnInfo_disconnected", resourceCulture);
            }
        }
        
        public static string wsConnInfo_inInit {
            get {
                return ResourceManager.GetString("wsConnInfo_inInit", resourceCulture);
            }
        }
        
        public static string wsConnInfo_tryingToConnectLocal {
            get {
                return ResourceManager.GetString("wsConnInfo_tryingToConnectLocal", resourceCulture);
            }
        }
        
        public static string wsConnInfo_tryingToConnectPunchThrough {
            get {
                return ResourceManager.GetString("wsConnInfo_tryingToConnectPunchThrough", resourceCulture);
            }
        }
        
        public static string wsConnInfo_tryingToConnectToRouter {
            get {
                return ResourceManager.GetString("wsConnInfo_tryingToConnectToRouter", resourceCulture);
            }
        }
        
        public static string wsConnInfo_unknown {
            get {
                return ResourceManager.GetString("wsConnInfo_unknown", resourceCulture);
            }
        }
        
        public static string x_axis {
            get {
                return ResourceManager.GetString("x_axis", resourceCulture);
            }
        }
        
        public static string x_axis_only_linechart {
            get {
                return ResourceManager.GetString("x_axis_only_linechart", resourceCulture);
            }
        }
        
        public static string xamarin_resources {
            get {
                return ResourceManager.GetString("xamarin_resources", resourceCulture);
            }
        }
        
        public static string xaml_files_requested {
            get {
                return ResourceManager.GetString("xaml_files_requested", resourceCulture);
            }
        }
        
        public static string xaml_schemas {
            get {
                return ResourceManager.GetString("xaml_schemas", resourceCulture);
            }
        }
        
        public static string y_axis {
            get {
                return ResourceManager.GetString("y_axis", resourceCulture);
            }
        }
        
        public static string years {
            get {
                return ResourceManager.GetString("years", resourceCulture);
            }
        }
    }
}
