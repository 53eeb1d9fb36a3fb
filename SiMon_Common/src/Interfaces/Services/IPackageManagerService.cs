using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using SiMon_Classes;
using SiMon_Common.Models;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Installs, uninstalls and lists packages, and defines region markers for XAML and macro code.
/// </summary>
public interface IPackageManagerService
{
    /// <summary>
    /// The {0} placeholder takes the region name; the greedy group captures everything between the
    /// start and end markers of that region.
    /// </summary>
    public const string XamlResourceRegexFormatString = "[\\s]*<!--#region \"{0}\"-->([\\s\\S]*)<!--#endregion \"{0}\"-->[\\s]*";

    /// <summary>
    /// Same pattern as the XAML one but for VB-style region markers; the end tag repeats the name
    /// after a comment quote.
    /// </summary>
    public const string CommonMacroCodeRegexFormatString = "[\\s]*#Region \"{0}\"([\\s\\S]*)#End Region '\"{0}\"[\\s]*";

    /// <summary>
    /// Defines a new region that is to be used in a common macro code package/file.
    /// </summary>
    public const string CommonMacroCodeRegionStartTag = "#Region \"{0}\"";

    /// <summary>
    /// Defines an end to the defined region in a common macro code package/file.
    /// </summary>
    public const string CommonMacroCodeRegionEndTag = "#End Region '\"{0}\"";

    /// <summary>
    /// Raised when the installed packages have changed. (Currently only raised when a package has been installed)
    /// </summary>
    event EventHandler InstalledPackagesChanged;

    /// <summary>
    /// Retrieves a list of locally installed packages asynchronously.
    /// </summary>
    /// <returns></returns>
    Task<List<InstalledPackage>> GetInstalledPackages();

    /// <summary>
    /// Retrieves a list of locally installed packages that contain macro templates.
    /// Each package can contain multiple macro templates.
    /// The dictionary's key is the package identifier while the value are the templates.
    /// </summary>
    /// <returns></returns>
    Task<Dictionary<string, List<InstalledPackage>>> GetPackagesForMacroTemplates();

    /// <summary>
    /// Asynchronously installs the package located at the given file path. Reports the progress while doing so using the given IProgress.
    /// </summary>
    /// <param name="filePath">The package to be installed that is located at the specified file path.</param>
    /// <param name="progress">The current progress of the installation process.</param>
    /// <returns></returns>
    Task InstallPackage(string filePath, IProgress<clsDateString> progress);

    /// <summary>
    /// Asynchronously uninstalls the given package.
    /// </summary>
    /// <param name="package">The package to be uninstalled.</param>
    /// <returns><c>true</c> if the specified package was successfully uninstalled; otherwise, <c>false</c>.</returns>
    Task<bool> UninstallPackage(InstalledPackage package, IProgress<clsDateString> progress);
}
