namespace SiMon_Languages.ValueViewer {
    using System;
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "18.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class ValueViewerResources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal ValueViewerResources() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SiMon_Languages.ValueViewer.ValueViewerResources", typeof(ValueViewerResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Absolute.
        /// </summary>
        public static string VVabsoluteDate {
            get {
                return ResourceManager.GetString("VVabsoluteDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 1.
        /// </summary>
        public static string VVadd01 {
            get {
                return ResourceManager.GetString("VVadd01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 2.
        /// </summary>
        public static string VVadd02 {
            get {
                return ResourceManager.GetString("VVadd02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 3.
        /// </summary>
        public static string VVadd03 {
            get {
                return ResourceManager.GetString("VVadd03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 4.
        /// </summary>
        public static string VVadd04 {
            get {
                return ResourceManager.GetString("VVadd04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 5.
        /// </summary>
        public static string VVadd05 {
            get {
                return ResourceManager.GetString("VVadd05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 6.
        /// </summary>
        public static string VVadd06 {
            get {
                return ResourceManager.GetString("VVadd06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 7.
        /// </summary>
        public static string VVadd07 {
            get {
                return ResourceManager.GetString("VVadd07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 8.
        /// </summary>
        public static string VVadd08 {
            get {
                return ResourceManager.GetString("VVadd08", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 9.
        /// </summary>
        public static string VVadd09 {
            get {
                return ResourceManager.GetString("VVadd09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 10.
        /// </summary>
        public static string VVadd10 {
            get {
                return ResourceManager.GetString("VVadd10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 11.
        /// </summary>
        public static string VVadd11 {
            get {
                return ResourceManager.GetString("VVadd11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 12.
        /// </summary>
        public static string VVadd12 {
            get {
                return ResourceManager.GetString("VVadd12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Add all worksheets.
        /// </summary>
        public static string VVaddAll {
            get {
                return ResourceManager.GetString("VVaddAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Add remaining worksheets.
        /// </summary>
        public static string VVaddRemaining {
            get {
                return ResourceManager.GetString("VVaddRemaining", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Value aggregation will be applied for each dashboard value, which was requested in the same time range.
        /// </summary>
        public static string VVaggregation01 {
            get {
                return ResourceManager.GetString("VVaggregation01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum number of requested values is {0}. Average aggregation of base frequency {1} for values {2} will be used.&lt;br&gt;&lt;i class=&quot;fa fa-info-circle&quot;&gt;&lt;/i&gt; Applied aggregation can be different for other time ranges.
        /// </summary>
        public static string VVaggregation02 {
            get {
                return ResourceManager.GetString("VVaggregation02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Apply.
        /// </summary>
        public static string VVapply {
            get {
                return ResourceManager.GetString("VVapply", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cancel.
        /// </summary>
        public static string VVcancel {
            get {
                return ResourceManager.GetString("VVcancel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Change.
        /// </summary>
        public static string VVchange {
            get {
                return ResourceManager.GetString("VVchange", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Change position.
        /// </summary>
        public static string VVchangePosition {
            get {
                return ResourceManager.GetString("VVchangePosition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Line.
        /// </summary>
        public static string VVchartType01 {
            get {
                return ResourceManager.GetString("VVchartType01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Dot.
        /// </summary>
        public static string VVchartType02 {
            get {
                return ResourceManager.GetString("VVchartType02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to LineDot.
        /// </summary>
        public static string VVchartType03 {
            get {
                return ResourceManager.GetString("VVchartType03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to DotLine.
        /// </summary>
        public static string VVchartType04 {
            get {
                return ResourceManager.GetString("VVchartType04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ElementFinal.
        /// </summary>
        public static string VVchartType10 {
            get {
                return ResourceManager.GetString("VVchartType10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ElementFinalIndividual.
        /// </summary>
        public static string VVchartType11 {
            get {
                return ResourceManager.GetString("VVchartType11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear cache of internal modules.
        /// </summary>
        public static string VVclearCache {
            get {
                return ResourceManager.GetString("VVclearCache", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close.
        /// </summary>
        public static string VVclose {
            get {
                return ResourceManager.GetString("VVclose", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 
        ///&lt;h5&gt;Controls&lt;/h5&gt;
        ///&lt;ul&gt;
        ///	&lt;li&gt;Zoom [In,Out]: Mouse wheel&lt;/li&gt;
        ///	&lt;li&gt;Pan [Left/Right]: Press left mouse button and drag work area&lt;/li&gt;
        ///and zoom to selection: Press left mouse button and draw rectangle&lt;/li&gt;
        ///	&lt;li&gt;Changeable modes: press key &quot;P&quot; for pan/zoom mode or &quot;S&quot; for drawing selection mode&lt;/li&gt;
        ///	&lt;li&gt;Zoom to rectangle selection: draw a rectangle around the desired area by pressing the left mouse button, then press &quot;Z&quot;&lt;/li&gt;
        ///	&lt;li&gt;Deactivate axis for zooming: double-click axis&lt;/li&gt;
        ///	&lt;li&gt;Reset view: d [All axis],x [X-Axis],y [A- Axis] or z [Bx- Axis]&lt;/li&gt;
        ///&lt;/ [rest of string was truncated]&quot;;.
        /// </summary>
        public static string VVconfig01 {
            get {
                return ResourceManager.GetString("VVconfig01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Date configuration.
        /// </summary>
        public static string VVconfig02 {
            get {
                return ResourceManager.GetString("VVconfig02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit name.
        /// </summary>
        public static string VVconfig03 {
            get {
                return ResourceManager.GetString("VVconfig03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Timerange presets.
        /// </summary>
        public static string VVconfig04 {
            get {
                return ResourceManager.GetString("VVconfig04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All data visible.
        /// </summary>
        public static string VVconfig05 {
            get {
                return ResourceManager.GetString("VVconfig05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Confirm.
        /// </summary>
        public static string VVconfirm {
            get {
                return ResourceManager.GetString("VVconfirm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to CSV.
        /// </summary>
        public static string VVcsv {
            get {
                return ResourceManager.GetString("VVcsv", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Current value.
        /// </summary>
        public static string VVcurrVal {
            get {
                return ResourceManager.GetString("VVcurrVal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt;No dashboards could be loaded or none are available for you.&lt;/p&gt;
        ///&lt;p&gt;If you want to access a dashboard, please contact an administrator.&lt;/p&gt;
        ///.
        /// </summary>
        public static string VVdash00 {
            get {
                return ResourceManager.GetString("VVdash00", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Dashboard.
        /// </summary>
        public static string VVdash01 {
            get {
                return ResourceManager.GetString("VVdash01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please enter a title for your dashboard.
        /// </summary>
        public static string VVdash02 {
            get {
                return ResourceManager.GetString("VVdash02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Selected template contains missing worksheets: {0}.
        ///If you add the selected template, the inconsistent worksheets will be removed.
        ///.
        /// </summary>
        public static string VVdash03 {
            get {
                return ResourceManager.GetString("VVdash03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Updated values are available...
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;reload&quot;&gt;Reload&lt;/button&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;closesnack&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVdash04 {
            get {
                return ResourceManager.GetString("VVdash04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Dashboard locked from: {0}.
        /// </summary>
        public static string VVdash05 {
            get {
                return ResourceManager.GetString("VVdash05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Waiting for smk:MacroEditor loading.
        /// </summary>
        public static string VVdash06 {
            get {
                return ResourceManager.GetString("VVdash06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Setting is to high. Please remove a few values: {0} out of {1}.
        /// </summary>
        public static string VVdash07 {
            get {
                return ResourceManager.GetString("VVdash07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Not available in view mode.
        /// </summary>
        public static string VVdash08 {
            get {
                return ResourceManager.GetString("VVdash08", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No permission to use comment feature.
        /// </summary>
        public static string VVdash09 {
            get {
                return ResourceManager.GetString("VVdash09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; The live view might be delayed, due to an unavailable communication scheme. &lt;/p&gt; &lt;p&gt; Start without available scheme was disabled for this dashboard. &lt;/p&gt;.
        /// </summary>
        public static string VVdash10 {
            get {
                return ResourceManager.GetString("VVdash10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Data.
        /// </summary>
        public static string VVdata {
            get {
                return ResourceManager.GetString("VVdata", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Datarow.
        /// </summary>
        public static string VVdatarow {
            get {
                return ResourceManager.GetString("VVdatarow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Current day.
        /// </summary>
        public static string VVdate01 {
            get {
                return ResourceManager.GetString("VVdate01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last day.
        /// </summary>
        public static string VVdate02 {
            get {
                return ResourceManager.GetString("VVdate02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 2 days.
        /// </summary>
        public static string VVdate03 {
            get {
                return ResourceManager.GetString("VVdate03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 3 days.
        /// </summary>
        public static string VVdate04 {
            get {
                return ResourceManager.GetString("VVdate04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 4 days.
        /// </summary>
        public static string VVdate05 {
            get {
                return ResourceManager.GetString("VVdate05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 5 days.
        /// </summary>
        public static string VVdate06 {
            get {
                return ResourceManager.GetString("VVdate06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 6 days.
        /// </summary>
        public static string VVdate07 {
            get {
                return ResourceManager.GetString("VVdate07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Current week.
        /// </summary>
        public static string VVdate08 {
            get {
                return ResourceManager.GetString("VVdate08", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last week.
        /// </summary>
        public static string VVdate09 {
            get {
                return ResourceManager.GetString("VVdate09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 2 weeks.
        /// </summary>
        public static string VVdate10 {
            get {
                return ResourceManager.GetString("VVdate10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 3 weeks.
        /// </summary>
        public static string VVdate11 {
            get {
                return ResourceManager.GetString("VVdate11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 4 weeks.
        /// </summary>
        public static string VVdate12 {
            get {
                return ResourceManager.GetString("VVdate12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Current month.
        /// </summary>
        public static string VVdate13 {
            get {
                return ResourceManager.GetString("VVdate13", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last month.
        /// </summary>
        public static string VVdate14 {
            get {
                return ResourceManager.GetString("VVdate14", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 2 months.
        /// </summary>
        public static string VVdate15 {
            get {
                return ResourceManager.GetString("VVdate15", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 3 months.
        /// </summary>
        public static string VVdate16 {
            get {
                return ResourceManager.GetString("VVdate16", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 6 months.
        /// </summary>
        public static string VVdate17 {
            get {
                return ResourceManager.GetString("VVdate17", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 9 months.
        /// </summary>
        public static string VVdate18 {
            get {
                return ResourceManager.GetString("VVdate18", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Current year.
        /// </summary>
        public static string VVdate19 {
            get {
                return ResourceManager.GetString("VVdate19", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last year.
        /// </summary>
        public static string VVdate20 {
            get {
                return ResourceManager.GetString("VVdate20", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 2 years.
        /// </summary>
        public static string VVdate21 {
            get {
                return ResourceManager.GetString("VVdate21", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 3 years.
        /// </summary>
        public static string VVdate22 {
            get {
                return ResourceManager.GetString("VVdate22", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 4 years.
        /// </summary>
        public static string VVdate23 {
            get {
                return ResourceManager.GetString("VVdate23", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last 5 years.
        /// </summary>
        public static string VVdate24 {
            get {
                return ResourceManager.GetString("VVdate24", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Delete.
        /// </summary>
        public static string VVdelete01 {
            get {
                return ResourceManager.GetString("VVdelete01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to : current dashboard.
        /// </summary>
        public static string VVdelete02 {
            get {
                return ResourceManager.GetString("VVdelete02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Are you sure you want to delete the dashboard&apos;{1}?.
        /// </summary>
        public static string VVdelete03 {
            get {
                return ResourceManager.GetString("VVdelete03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to This dashboard can not be deleted.You may not have the appropriate permissions.
        /// </summary>
        public static string VVdelete04 {
            get {
                return ResourceManager.GetString("VVdelete04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cancel.
        /// </summary>
        public static string VVdelete05 {
            get {
                return ResourceManager.GetString("VVdelete05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Closing...
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;cancel&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVdelete06 {
            get {
                return ResourceManager.GetString("VVdelete06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Discard changes...
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;discard&quot;&gt;Discard&lt;/button&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;closesnack&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVdelete07 {
            get {
                return ResourceManager.GetString("VVdelete07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Description.
        /// </summary>
        public static string VVdescription {
            get {
                return ResourceManager.GetString("VVdescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Confirmation dialogs.
        /// </summary>
        public static string VVdialogs01 {
            get {
                return ResourceManager.GetString("VVdialogs01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Move.
        /// </summary>
        public static string VVdialogs02 {
            get {
                return ResourceManager.GetString("VVdialogs02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Move to selected.
        /// </summary>
        public static string VVdialogs03 {
            get {
                return ResourceManager.GetString("VVdialogs03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Move all
        ///.
        /// </summary>
        public static string VVdialogs04 {
            get {
                return ResourceManager.GetString("VVdialogs04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Move remaining.
        /// </summary>
        public static string VVdialogs05 {
            get {
                return ResourceManager.GetString("VVdialogs05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Dashboard 1.
        /// </summary>
        public static string VVdklist01 {
            get {
                return ResourceManager.GetString("VVdklist01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Refresh.
        /// </summary>
        public static string VVdklist02 {
            get {
                return ResourceManager.GetString("VVdklist02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to New Item.
        /// </summary>
        public static string VVdklist03 {
            get {
                return ResourceManager.GetString("VVdklist03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit Item.
        /// </summary>
        public static string VVdklist04 {
            get {
                return ResourceManager.GetString("VVdklist04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Delete Item.
        /// </summary>
        public static string VVdklist05 {
            get {
                return ResourceManager.GetString("VVdklist05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Close overview.
        /// </summary>
        public static string VVdklist06 {
            get {
                return ResourceManager.GetString("VVdklist06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; No dashboards could be loaded or none are available for you.&lt;/p&gt; &lt;p&gt; If you want to access a dashboard, please contact an administrator. &lt;/p&gt;.
        /// </summary>
        public static string VVdklist07 {
            get {
                return ResourceManager.GetString("VVdklist07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit.
        /// </summary>
        public static string VVedit {
            get {
                return ResourceManager.GetString("VVedit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to It is not possible to save the name at the moment, due to not having selected any worksheet of the dashboard.&lt;br&gt; Please select at least one worksheet and try again.
        /// </summary>
        public static string VVeditname {
            get {
                return ResourceManager.GetString("VVeditname", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to 
        ///&lt;rowdata&gt;
        ///		&lt;id&gt;1435820554&lt;/id&gt;
        ///		&lt;time&gt;2015-07-02T13:09:14.000&lt;/time&gt;
        ///	&lt;status&gt;0&lt;/status&gt;
        ///	&lt;value&gt;24.30564&lt;/value&gt;
        ///	&lt;statetext&gt;sim&lt;/statetext&gt;
        ///	&lt;isout&gt;false&lt;/isout&gt;
        ///	&lt;freq&gt;6&lt;/freq&gt;
        ///	&lt;stat2&gt;0&lt;/stat2&gt;
        ///	&lt;comment/&gt;
        ///&lt;/rowdata&gt;
        ///.
        /// </summary>
        public static string VVexampleData {
            get {
                return ResourceManager.GetString("VVexampleData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Execute.
        /// </summary>
        public static string VVexecute {
            get {
                return ResourceManager.GetString("VVexecute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Updating view settings...
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;cancel&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVfetchingSetting {
            get {
                return ResourceManager.GetString("VVfetchingSetting", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File.
        /// </summary>
        public static string VVfile01 {
            get {
                return ResourceManager.GetString("VVfile01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Formula.
        /// </summary>
        public static string VVformula {
            get {
                return ResourceManager.GetString("VVformula", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Formula creator.
        /// </summary>
        public static string VVformulaCreator {
            get {
                return ResourceManager.GetString("VVformulaCreator", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Bad Formula.
        /// </summary>
        public static string VVformulaError {
            get {
                return ResourceManager.GetString("VVformulaError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to From.
        /// </summary>
        public static string VVfrom {
            get {
                return ResourceManager.GetString("VVfrom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Help.
        /// </summary>
        public static string VVhelp {
            get {
                return ResourceManager.GetString("VVhelp", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hide legend.
        /// </summary>
        public static string VVhideLegend {
            get {
                return ResourceManager.GetString("VVhideLegend", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to History.
        /// </summary>
        public static string VVhistory {
            get {
                return ResourceManager.GetString("VVhistory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last update.
        /// </summary>
        public static string VVlastUpdate {
            get {
                return ResourceManager.GetString("VVlastUpdate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Highlight (red).
        /// </summary>
        public static string VVlayout01 {
            get {
                return ResourceManager.GetString("VVlayout01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Highlight (green).
        /// </summary>
        public static string VVlayout02 {
            get {
                return ResourceManager.GetString("VVlayout02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Highlight (yellow).
        /// </summary>
        public static string VVlayout03 {
            get {
                return ResourceManager.GetString("VVlayout03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Highlight (blue).
        /// </summary>
        public static string VVlayout04 {
            get {
                return ResourceManager.GetString("VVlayout04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Highlight (grey).
        /// </summary>
        public static string VVlayout05 {
            get {
                return ResourceManager.GetString("VVlayout05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Mark.
        /// </summary>
        public static string VVlayout06 {
            get {
                return ResourceManager.GetString("VVlayout06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Color.
        /// </summary>
        public static string VVlayout07 {
            get {
                return ResourceManager.GetString("VVlayout07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit.
        /// </summary>
        public static string VVlayout08 {
            get {
                return ResourceManager.GetString("VVlayout08", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Shift.
        /// </summary>
        public static string VVlayout09 {
            get {
                return ResourceManager.GetString("VVlayout09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Scale.
        /// </summary>
        public static string VVlayout10 {
            get {
                return ResourceManager.GetString("VVlayout10", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hidde.
        /// </summary>
        public static string VVlayout11 {
            get {
                return ResourceManager.GetString("VVlayout11", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Active.
        /// </summary>
        public static string VVlayout12 {
            get {
                return ResourceManager.GetString("VVlayout12", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Own value.
        /// </summary>
        public static string VVlayout13 {
            get {
                return ResourceManager.GetString("VVlayout13", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Y line at.
        /// </summary>
        public static string VVlineY {
            get {
                return ResourceManager.GetString("VVlineY", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Logout.
        /// </summary>
        public static string VVlogout {
            get {
                return ResourceManager.GetString("VVlogout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Only with values.
        /// </summary>
        public static string VVmatchOnlyValues {
            get {
                return ResourceManager.GetString("VVmatchOnlyValues", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Maximum.
        /// </summary>
        public static string VVmax {
            get {
                return ResourceManager.GetString("VVmax", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Clear.
        /// </summary>
        public static string VVmenuClear {
            get {
                return ResourceManager.GetString("VVmenuClear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Minimum.
        /// </summary>
        public static string VVmin {
            get {
                return ResourceManager.GetString("VVmin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Only history.
        /// </summary>
        public static string VVonlyHistory {
            get {
                return ResourceManager.GetString("VVonlyHistory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Performance information not available.
        /// </summary>
        public static string VVperformance {
            get {
                return ResourceManager.GetString("VVperformance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Switch to fixed expansion panel.
        /// </summary>
        public static string VVpopout {
            get {
                return ResourceManager.GetString("VVpopout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Element properties.
        /// </summary>
        public static string VVproperties {
            get {
                return ResourceManager.GetString("VVproperties", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; The dashboard was not updated, due to open the element editor,. &lt;/p&gt;.
        /// </summary>
        public static string VVregen01 {
            get {
                return ResourceManager.GetString("VVregen01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; Some elements would not be regenerated. &lt;/p&gt;.
        /// </summary>
        public static string VVregen02 {
            get {
                return ResourceManager.GetString("VVregen02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; The dashboard could not be updated, due to restarted connection. &lt;/p&gt;.
        /// </summary>
        public static string VVregen03 {
            get {
                return ResourceManager.GetString("VVregen03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; The dashboard could not be updated, due to unavailable communication connection. &lt;/p&gt;.
        /// </summary>
        public static string VVregen04 {
            get {
                return ResourceManager.GetString("VVregen04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Relative.
        /// </summary>
        public static string VVrelativeDate {
            get {
                return ResourceManager.GetString("VVrelativeDate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Remove.
        /// </summary>
        public static string VVremove {
            get {
                return ResourceManager.GetString("VVremove", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Loading data...
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;cancel&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVrequestingData {
            get {
                return ResourceManager.GetString("VVrequestingData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Reset.
        /// </summary>
        public static string VVreset {
            get {
                return ResourceManager.GetString("VVreset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Results.
        /// </summary>
        public static string VVresults {
            get {
                return ResourceManager.GetString("VVresults", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Save.
        /// </summary>
        public static string VVsave {
            get {
                return ResourceManager.GetString("VVsave", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Save Formulas.
        ///&lt;div class=&quot;btn-group btn-group-sm&quot;&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;saveFormulas&quot;&gt;Save&lt;/button&gt;
        ///  &lt;button class=&quot;btn btn-sm btn-outline-dark mt-2&quot;  id=&quot;closesnack&quot;&gt;Cancel&lt;/button&gt;
        ///&lt;/div&gt;.
        /// </summary>
        public static string VVsaveFormulas {
            get {
                return ResourceManager.GetString("VVsaveFormulas", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Settings.
        /// </summary>
        public static string VVsettings {
            get {
                return ResourceManager.GetString("VVsettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Activate info dialog.
        /// </summary>
        public static string VVshowInfoNotification {
            get {
                return ResourceManager.GetString("VVshowInfoNotification", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Show legend.
        /// </summary>
        public static string VVshowLegend {
            get {
                return ResourceManager.GetString("VVshowLegend", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Snap (average).
        /// </summary>
        public static string VVsnapAver {
            get {
                return ResourceManager.GetString("VVsnapAver", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Snap (bottom).
        /// </summary>
        public static string VVsnapBot {
            get {
                return ResourceManager.GetString("VVsnapBot", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Snap (top).
        /// </summary>
        public static string VVsnapTop {
            get {
                return ResourceManager.GetString("VVsnapTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Swap menu side.
        /// </summary>
        public static string VVswapMenuSide {
            get {
                return ResourceManager.GetString("VVswapMenuSide", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Start synchronization.
        /// </summary>
        public static string VVsync01 {
            get {
                return ResourceManager.GetString("VVsync01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore logic.
        /// </summary>
        public static string VVsync02 {
            get {
                return ResourceManager.GetString("VVsync02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do not take logic into account when calculating the set range.
        /// </summary>
        public static string VVsync03 {
            get {
                return ResourceManager.GetString("VVsync03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronization.
        /// </summary>
        public static string VVsync04 {
            get {
                return ResourceManager.GetString("VVsync04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt;Synchronization could not be activated.&lt;/p&gt;
        ///&lt;p&gt;There is no data available for the selected time period.&lt;/p&gt;
        ///&lt;p&gt;Change the time period and try again.&lt;/p&gt;
        ///.
        /// </summary>
        public static string VVsync05 {
            get {
                return ResourceManager.GetString("VVsync05", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Sync headline.
        /// </summary>
        public static string VVsync06 {
            get {
                return ResourceManager.GetString("VVsync06", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Sync description.
        /// </summary>
        public static string VVsync07 {
            get {
                return ResourceManager.GetString("VVsync07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &lt;p&gt; Synchronization could not be activated, due to missing data base version information. The refresh of the scheme contents might not be possible. &lt;/p&gt;.
        /// </summary>
        public static string VVsync08 {
            get {
                return ResourceManager.GetString("VVsync08", resourceCulture);
            }
        }
        
        public static string VVsync09 {
            get {
                return ResourceManager.GetString("VVsync09", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;br&gt; &lt;select id=&quot;{0}+&apos;_select&apos;&quot; class=&quot;minwidth&quot;&gt;
        ///  &lt;option value=&quot;0&quot; selected=&quot;selected&quot;&gt;{1}&lt;/option&gt;
        ///  &lt;option value=&quot;6&quot;&gt;{2}&lt;/option&gt;
        ///  &lt;option value=&quot;12&quot;&gt;{3}&lt;/option&gt;
        ///  &lt;option value=&quot;24&quot;&gt;{4}&lt;/option&gt;
        ///  &lt;option value=&quot;48&quot;&gt;{5}&lt;/option&gt;
        ///  &lt;option value=&quot;96&quot;&gt;{6}&lt;/option&gt;
        ///&lt;/select&gt;
        ///.
        /// </summary>
        public static string VVtimes01 {
            get {
                return ResourceManager.GetString("VVtimes01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;br&gt; &lt;select id=&quot;{0}+&apos;_hours&apos;&quot; class=&quot;selectminwidth&quot;&gt;
        ///  &lt;option value=&quot;0&quot; selected=&quot;selected&quot;&gt;00&lt;/option&gt;
        ///  &lt;option value=&quot;1&quot;&gt;01&lt;/option&gt;
        ///  &lt;option value=&quot;2&quot;&gt;02&lt;/option&gt;
        ///  &lt;option value=&quot;3&quot;&gt;03&lt;/option&gt;
        ///  &lt;option value=&quot;4&quot;&gt;04&lt;/option&gt;
        ///  &lt;option value=&quot;5&quot;&gt;05&lt;/option&gt;
        ///  &lt;option value=&quot;6&quot;&gt;06&lt;/option&gt;
        ///  &lt;option value=&quot;7&quot;&gt;07&lt;/option&gt;
        ///  &lt;option value=&quot;8&quot;&gt;08&lt;/option&gt;
        ///  &lt;option value=&quot;9&quot;&gt;09&lt;/option&gt;
        ///  &lt;option value=&quot;10&quot;&gt;10&lt;/option&gt;
        ///  &lt;option value=&quot;11&quot;&gt;11&lt;/option&gt;
        ///  &lt;option value=&quot;12&quot;&gt; [rest of string was truncated]&quot;;.
        /// </summary>
        public static string VVtimes02 {
            get {
                return ResourceManager.GetString("VVtimes02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;br&gt; &lt;select id=&quot;{0}+&apos;_minutes&apos;&quot; class=&quot;selectminwidth&quot;&gt;
        ///  &lt;option value=&quot;0&quot; selected=&quot;selected&quot;&gt;00&lt;/option&gt;
        ///  &lt;option value=&quot;1&quot;&gt;01&lt;/option&gt;
        ///  &lt;option value=&quot;2&quot;&gt;02&lt;/option&gt;
        ///  &lt;option value=&quot;3&quot;&gt;03&lt;/option&gt;
        ///  &lt;option value=&quot;4&quot;&gt;04&lt;/option&gt;
        ///  &lt;option value=&quot;5&quot;&gt;05&lt;/option&gt;
        ///  &lt;option value=&quot;6&quot;&gt;06&lt;/option&gt;
        ///  &lt;option value=&quot;7&quot;&gt;07&lt;/option&gt;
        ///  &lt;option value=&quot;8&quot;&gt;08&lt;/option&gt;
        ///  &lt;option value=&quot;9&quot;&gt;09&lt;/option&gt;
        ///  &lt;option value=&quot;10&quot;&gt;10&lt;/option&gt;
        ///  &lt;option value=&quot;11&quot;&gt;11&lt;/option&gt;
        ///  &lt;option value=&quot;12&quot; [rest of string was truncated]&quot;;.
        /// </summary>
        public static string VVtimes03 {
            get {
                return ResourceManager.GetString("VVtimes03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;br&gt; &lt;select id=&quot;{0}+&apos;_seconds&apos;&quot; class=&quot;selectminwidth&quot;&gt;
        ///  &lt;option value=&quot;0&quot; selected=&quot;selected&quot;&gt;00&lt;/option&gt;
        ///  &lt;option value=&quot;1&quot;&gt;01&lt;/option&gt;
        ///  &lt;option value=&quot;2&quot;&gt;02&lt;/option&gt;
        ///  &lt;option value=&quot;3&quot;&gt;03&lt;/option&gt;
        ///  &lt;option value=&quot;4&quot;&gt;04&lt;/option&gt;
        ///  &lt;option value=&quot;5&quot;&gt;05&lt;/option&gt;
        ///  &lt;option value=&quot;6&quot;&gt;06&lt;/option&gt;
        ///  &lt;option value=&quot;7&quot;&gt;07&lt;/option&gt;
        ///  &lt;option value=&quot;8&quot;&gt;08&lt;/option&gt;
        ///  &lt;option value=&quot;9&quot;&gt;09&lt;/option&gt;
        ///  &lt;option value=&quot;10&quot;&gt;10&lt;/option&gt;
        ///  &lt;option value=&quot;11&quot;&gt;11&lt;/option&gt;
        ///  &lt;option value=&quot;12&quot [rest of string was truncated]&quot;;.
        /// </summary>
        public static string VVtimes04 {
            get {
                return ResourceManager.GetString("VVtimes04", resourceCulture);
            }
        }
        
        public static string VVtimes05 {
            get {
                return ResourceManager.GetString("VVtimes05", resourceCulture);
            }
        }
        
        public static string VVtimes06 {
            get {
                return ResourceManager.GetString("VVtimes06", resourceCulture);
            }
        }
        
        public static string VVtimes07 {
            get {
                return ResourceManager.GetString("VVtimes07", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;h6&gt;1st point&lt;/h6&gt;
        ///&lt;input type=&quot;datetime-local&quot; value=&quot;{1}&quot;  id=&quot;{0}+&apos;_date1&apos;&quot;&gt;
        ///
        ///&lt;h6&gt;2nd point&lt;/h6&gt;
        ///&lt;input type=&quot;datetime-local&quot; value=&quot;{1}&quot;  id=&quot;{0}+&apos;_date2&apos;&quot;&gt;.
        /// </summary>
        public static string VVtimespan01 {
            get {
                return ResourceManager.GetString("VVtimespan01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0}
        ///&lt;h6&gt;Start&lt;/h6&gt;
        ///&lt;input type=&quot;datetime-local&quot; value=&quot;{1}&quot;  id=&quot;{0}+&apos;_start&apos;&quot;&gt;
        ///
        ///&lt;h6&gt;End&lt;/h6&gt;
        ///&lt;input type=&quot;datetime-local&quot; value=&quot;{1}&quot;  id=&quot;{0}+&apos;_end&apos;&quot;&gt;
        ///.
        /// </summary>
        public static string VVtimespan02 {
            get {
                return ResourceManager.GetString("VVtimespan02", resourceCulture);
            }
        }
        
        public static string VVtimespan03 {
            get {
                return ResourceManager.GetString("VVtimespan03", resourceCulture);
            }
        }
        
        public static string VVtimespan04 {
            get {
                return ResourceManager.GetString("VVtimespan04", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Dashboard viewer.
        /// </summary>
        public static string VVtitle01 {
            get {
                return ResourceManager.GetString("VVtitle01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0} [1/2]
        ///&lt;input type=&apos;text&apos; placeholder=&quot;{1}&quot; id=&quot;title&quot; maxlength=&quot;100&quot;&gt;.
        /// </summary>
        public static string VVtitle02 {
            get {
                return ResourceManager.GetString("VVtitle02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to To.
        /// </summary>
        public static string VVto {
            get {
                return ResourceManager.GetString("VVto", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Toggle stylesheet.
        /// </summary>
        public static string VVtoggleStyle {
            get {
                return ResourceManager.GetString("VVtoggleStyle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Guided tour.
        /// </summary>
        public static string VVtour01 {
            get {
                return ResourceManager.GetString("VVtour01", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to For usage information about the Valueviewer, there is a tour available.&lt;br&gt;Press &lt;i class=&quot;fa fa-question-circle&quot;&gt;&lt;/i&gt; in the top menu bar.
        /// </summary>
        public static string VVtour02 {
            get {
                return ResourceManager.GetString("VVtour02", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Alpha version!.
        /// </summary>
        public static string VVtour03 {
            get {
                return ResourceManager.GetString("VVtour03", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Type.
        /// </summary>
        public static string VVtype {
            get {
                return ResourceManager.GetString("VVtype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Axis unit.
        /// </summary>
        public static string VVunit {
            get {
                return ResourceManager.GetString("VVunit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Active zoom for each axis.
        /// </summary>
        public static string VVunlockAxis {
            get {
                return ResourceManager.GetString("VVunlockAxis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No worksheets selected.&lt;br&gt; &lt;i class=&quot;fa fa-hand-o-left&quot;&gt;&lt;/i&gt; Please add at least one worksheet from the left side.
        /// </summary>
        public static string VVuserSelection {
            get {
                return ResourceManager.GetString("VVuserSelection", resourceCulture);
            }
        }
    }
}
