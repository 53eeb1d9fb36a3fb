/*
 * Evaluates user formulas over time series by turning each bracketed variable into a parameter of
 * a C# method that is generated as source, compiled in memory with Roslyn and then called by
 * reflection. MatchDataSources fetches the named sources one after another and hands them to a
 * matching strategy, chosen by the matching type, that builds a map from OLE Automation date to
 * one value per source. ExecuteCode accepts that map only when every list in it has the same
 * length, then calls the compiled method once per timestamp with that list as positional
 * arguments. CheckFormulaForErrors uses the same code generation and compilation without fetching
 * any data.
 */
using System.Data;
using IxvaNor.Library.Models.Enums;
using IxvaNor.Library.Services;
using CommunityToolkit.Mvvm.Messaging;
using GalreRio;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System.Reflection;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Emit;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
namespace IxvaNor.Library.Models
{
    public static partial class FormulaCalculator
    {
        /// <summary>
        /// Returns null when the formula has no bracketed variable, when fetching or matching
        /// fails, when the value lists differ in length, or when the generated code does not
        /// compile. Otherwise it returns parallel arrays of formula results and OA dates, one entry
        /// per matched timestamp.
        /// </summary>
        public static async Task<FetchingResult?> ExecuteCode(List<string> sourceNames, string formulaText, bool matchOnlyOnExistingType, ValueMatchingType valueMatchingType, IMessenger messenger, IWebsocketSender sender, DateTime from, DateTime to, CancellationToken token)
        {
            // Variables are kept in order of first appearance, so "[b] - [a] + [b]" yields b, a,
            // and that order becomes the parameter order of the generated method.
            List<string> containingVariables = new List<string>();
            Regex regex = VariablesInsideBrackets();
            MatchCollection matches = regex.Matches(formulaText);
            // Each variable is a parameter once, as in FormulaProvider's template.
            foreach (Match match in matches)
                if (!containingVariables.Contains(match.Groups[1].Value))
                    containingVariables.Add(match.Groups[1].Value);
            if (containingVariables.Count > 0)
            {
                // Dropping the brackets turns "[a] * 2" into "a * 2". The names then serve as C#
                // parameter names, so a name that is not a valid identifier makes compilation
                // fail.
                string formula = formulaText.Replace("[", "").Replace("]", "");
                SyntaxTree syntaxTree = CSharpSyntaxTree.ParseText(ParseCodeFromFormula(formula, containingVariables), cancellationToken: token);

                // Data is fetched before the code is compiled, so the sources are still fetched
                // when the formula later fails to compile.
                var fetchResult = await MatchDataSources(sourceNames, valueMatchingType, from, to, sender, token, matchOnlyOnExistingType);
                Type? type = null;
                object? obj = null;
                // The && short-circuits, so compilation only happens when matching succeeded and
                // every timestamp holds the same number of values.
                if (fetchResult.succesfull && IsDataNormalized(fetchResult.normalizedData) && TryCreateExecutionBasis(ref type, ref obj, syntaxTree))
                {
                    if(type is null)
                    {
                        return null;
                    }
                    Dictionary<double, List<double>> results = fetchResult.normalizedData;

                    List<double> values = new List<double>();
                    List<double> dates = new List<double>();

                    // Each key is a timestamp and its list holds one value per source in
                    // sourceNames order. These values are bound positionally to parameters
                    // declared in order of first appearance in the formula, so both orders must
                    // correspond. A list whose length differs from the parameter count makes
                    // InvokeMember throw MissingMethodException.
                    foreach (var date in results)
                    {
                        List<object> args = new List<object>();

                        foreach (double value in date.Value)
                            args.Add(value);

                        // The method is called late-bound by name on the instance that
                        // TryCreateExecutionBasis created, with each double boxed as an argument.
                        var returnValue = type.InvokeMember(
                           "InvokeFormula",
                           BindingFlags.InvokeMethod,
                           null,
                           obj,
                           args.ToArray());
                        if (returnValue == null)
                            continue;

                        // The unboxing cast holds because the generated InvokeFormula is declared
                        // to return double.
                        double returnNumber = (double)returnValue;

                        // Infinite results are stored as NaN, so "[a] / [b]" with b = 0 gives NaN
                        // rather than positive or negative infinity.
                        if (double.IsInfinity(returnNumber) || double.IsNaN(returnNumber))
                            values.Add(double.NaN);
                        else
                            values.Add(returnNumber);

                        // The date is added only after its value, so a skipped null result drops
                        // both and the two arrays stay parallel.
                        dates.Add(date.Key);
                    }

                    return new FetchingResult(values.ToArray(), dates.ToArray(), true);
                }
                else
                {
                    return null;
                }
            }

            return null;
        }

        /// <summary>
        /// Runs the formula stored in the instance with the instance's sources and matching
        /// settings, and returns the instance next to the result so a caller can tell which formula
        /// a result belongs to.
        /// </summary>
        public static async Task<(FetchingResult? result, FormulaInstance instance)> ExecuteCode(FormulaInstance formulaInstance, IMessenger messenger, IWebsocketSender sender, DateTime from, DateTime to, CancellationToken token)
        {
            var result = await ExecuteCode(formulaInstance.SourceNames, formulaInstance.FormulaTemplate.Formula, formulaInstance.MatchOnlyOnExistingValues, formulaInstance.ValueMatchingType, messenger, sender, from, to, token);

            return (result, formulaInstance);
        }

        /// <summary>
        /// Returns true when the formula has errors, meaning it did not compile or the call
        /// returned null. It needs the bracketless formula and the variable names, in the order
        /// they should become parameters.
        /// </summary>
        public static bool CheckFormulaForErrors(string bracketlessFormula, List<string> variables)
        {
            var syntaxTree = CSharpSyntaxTree.ParseText(ParseCodeFromFormula(bracketlessFormula, variables));
            Type? type = null;
            object? obj = null;
            if(!TryCreateExecutionBasis(ref type, ref obj, syntaxTree) || type is null)
            {
                return true;
            }

            List<object> args = new List<object>();

            // A value of 1 is passed for every variable so the compiled formula runs once. An
            // exception thrown during that call is not caught here.
            foreach(string s in variables)
                args.Add(1);

            var returnValue = type.InvokeMember(
                "InvokeFormula",
                BindingFlags.InvokeMethod,
                null,
                obj,
                args.ToArray());

            // A compiled InvokeFormula returns a boxed double, so after a successful call this is
            // false, which means no error.
            return (returnValue is null);
        }

        /// <summary>
        /// Builds a complete compilation unit. The namespace and class name must stay in step with
        /// the full type name that TryCreateExecutionBasis looks up, and the method name must stay
        /// in step with the name passed to InvokeMember.
        /// </summary>
        private static string ParseCodeFromFormula(string formula, List<string> sources)
        {
            // Only plain arithmetic of numbers, the variables and System.Math goes into the code, without
            // comments such as a " //1" suffix. Any other text leaves the return empty, so it fails to compile.
            ExpressionSyntax expression = SyntaxFactory.ParseExpression(formula);
            // ToString on the node leaves out its leading and trailing trivia. An empty formula
            // produces "return ;", which does not compile in a method returning double.
            formula = IsPlainArithmetic(expression, sources) ? expression.ToString() : "";
            return $@"using System;
                namespace IxvaNor.Library.Models
                {{
                    public class FormulaInvoker
                    {{
                        public double InvokeFormula({CreateFormulaParams(sources)})
                        {{
                            return {formula};
                        }}
                    }}
                }}";
        }
        /// <summary>
        /// Accepts a parsed expression only when it has no parse errors and every node is one of
        /// the listed kinds. An identifier must be a known variable or sit inside a member access,
        /// and a member access must have the bare identifier Math on its left. Arguments may not be
        /// passed by ref, out or in. Besides these, only numeric literals, parentheses, calls,
        /// argument lists, + - * / % and unary +/- are allowed. So "Math.Max(a, 2) % b" passes,
        /// while "a.ToString()", a string literal, a conditional or an assignment make it return
        /// false.
        /// </summary>
        private static bool IsPlainArithmetic(ExpressionSyntax expression, List<string> sources) =>
            !expression.ContainsDiagnostics && expression.DescendantNodesAndSelf().All(node => node switch
            {
                IdentifierNameSyntax name => sources.Contains(name.Identifier.Text) || name.Parent is MemberAccessExpressionSyntax,
                MemberAccessExpressionSyntax access => access.Expression is IdentifierNameSyntax { Identifier.Text: "Math" },
                ArgumentSyntax argument => argument.RefKindKeyword.IsKind(SyntaxKind.None),
                _ => node.Kind() is SyntaxKind.NumericLiteralExpression or SyntaxKind.ParenthesizedExpression or SyntaxKind.InvocationExpression
                    or SyntaxKind.ArgumentList or SyntaxKind.AddExpression or SyntaxKind.SubtractExpression or SyntaxKind.MultiplyExpression
                    or SyntaxKind.DivideExpression or SyntaxKind.ModuloExpression or SyntaxKind.UnaryMinusExpression or SyntaxKind.UnaryPlusExpression
            });
        /// <summary>
        /// Compiles the syntax tree to a DLL in memory, loads it and creates a FormulaInvoker
        /// instance. It sets type and obj only on success. On failure it returns false after
        /// writing the compiler errors to standard error.
        /// </summary>
        private static bool TryCreateExecutionBasis(ref Type? type, ref object? obj, SyntaxTree syntaxTree)
        {
            // A random name gives every compiled formula a distinct assembly name, although all of
            // them are loaded into the same process.
            string assemblyName = Path.GetRandomFileName();
            // Only the core library and the System.Linq assembly are referenced, which covers
            // System.Math and double arithmetic.
            var references = new MetadataReference[]
            {
                MetadataReference.CreateFromFile(typeof(object).Assembly.Location),
                MetadataReference.CreateFromFile(typeof(Enumerable).Assembly.Location)
            };

            CSharpCompilation compilation = CSharpCompilation.Create(
                assemblyName,
                syntaxTrees: [syntaxTree],
                references: references,
                options: new CSharpCompilationOptions(OutputKind.DynamicallyLinkedLibrary));

            using var ms = new MemoryStream();
            // Emitting into a MemoryStream keeps the compiled assembly off the disk.
            EmitResult result = compilation.Emit(ms);

            if (!result.Success)
            {
                // Only errors and warnings treated as errors are reported; plain warnings are
                // ignored.
                IEnumerable<Diagnostic> failures = result.Diagnostics.Where(diagnostic =>
                    diagnostic.IsWarningAsError ||
                    diagnostic.Severity == DiagnosticSeverity.Error);

                foreach (Diagnostic diagnostic in failures)
                    Console.Error.WriteLine("{0}: {1}", diagnostic.Id, diagnostic.GetMessage());

                return false;
            }
            else
            {
                ms.Seek(0, SeekOrigin.Begin);

                // Every successful call loads a new assembly from the emitted bytes.
                Assembly assembly = Assembly.Load(ms.ToArray());

                // This full name must match the namespace and class written by
                // ParseCodeFromFormula, or the method returns false.
                type = assembly.GetType("IxvaNor.Library.Models.FormulaInvoker");
                if (type == null)
                    return false;

                // The generated class has an implicit parameterless constructor, and InvokeFormula
                // is an instance method, so an object is required for the call.
                obj = Activator.CreateInstance(type);
                return true;
            }
        }

        /// <summary>
        /// Fetches every source for the range and aligns them onto shared timestamps, using either
        /// exact timestamps (Absolute) or fixed slots starting at from. The bool is false when the
        /// matching type is unknown or when the chosen strategy rejects the input. In that case the
        /// dictionary may be empty.
        /// </summary>
        public static async Task<(Dictionary<double, List<double>> normalizedData, bool succesfull)> MatchDataSources(List<string> sources, ValueMatchingType matchingType, DateTime from, DateTime to, IWebsocketSender sender, CancellationToken token, bool matchOnlyOnExistingValues = false)
        {
            var fetchingResults = new List<(FetchingResult result, string source)>();

            // Fetches run one after another in list order. That order fixes the position of each
            // source's value in every list of normalizedData.
            foreach (string source in sources)
            {
                var result = await DataHandler.FetchDkData(source, from, to, sender, token);
                fetchingResults.Add((result, source));
            }

            Dictionary<double, List<double>> normalizedData = new Dictionary<double, List<double>>();

            bool succesfull;
            switch (matchingType)
            {
                case ValueMatchingType.Absolute:
                    if (!matchOnlyOnExistingValues)
                        succesfull = MatchDatesAbsolute(fetchingResults, ref normalizedData);
                    else
                        succesfull = MatchDatesAbsoliteOnExistingValue(fetchingResults, ref normalizedData);
                    break;
                // The number handed to the slot matchers is the number of slots per day, so one
                // slot lasts 1/divider days.
                case ValueMatchingType.Second:
                    succesfull = MatchDatesSeconds(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Minute:
                    succesfull = MatchDatesMinutes(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Minute5:
                    succesfull = MatchDatesMinutes5(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Minute10:
                    succesfull = MatchDatesMinutes10(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Minute15:
                    succesfull = MatchDatesMinutes15(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Hour:
                    succesfull = MatchDatesHours(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Day:
                    succesfull = MatchDatesDays(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                case ValueMatchingType.Week:
                    succesfull = MatchDatesWeeks(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues);
                    break;
                // Month and Year share one strategy that steps by 1 or 12 calendar months, since
                // months have no fixed length in days.
                case ValueMatchingType.Month:
                    succesfull = MatchDatesMonths(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues, 1);
                    break;
                case ValueMatchingType.Year:
                    succesfull = MatchDatesMonths(fetchingResults, ref normalizedData, from, to, matchOnlyOnExistingValues, 12);
                    break;
                // An unlisted matching type reports failure and returns an empty dictionary.
                default:
                    succesfull = false; break;
            }

            return (normalizedData, succesfull);
        }

        /// <summary>
        /// 86400 slots per day gives one-second slots.
        /// </summary>
        private static bool MatchDatesSeconds(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            int daySecond = 60 * 60 * 24;

            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, daySecond);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, daySecond);
        }

        /// <summary>
        /// 1440 slots per day gives one-minute slots.
        /// </summary>
        private static bool MatchDatesMinutes(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            int dayMinutes = 60 * 24;

            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, dayMinutes);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, dayMinutes);
        }

        /// <summary>
        /// 288 slots per day gives 5-minute slots (1440 / 5).
        /// </summary>
        private static bool MatchDatesMinutes5(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            int dayMinutes5 = 288;

            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, dayMinutes5);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, dayMinutes5);
        }

        /// <summary>
        /// 144 slots per day gives 10-minute slots (1440 / 10).
        /// </summary>
        private static bool MatchDatesMinutes10(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            int dayMinutes10 = 144;
            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, dayMinutes10);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, dayMinutes10);
        }

        /// <summary>
        /// 96 slots per day gives 15-minute slots (1440 / 15).
        /// </summary>
        private static bool MatchDatesMinutes15(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            int dayMinutes15 = 96;
            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, dayMinutes15);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, dayMinutes15);
        }

        /// <summary>
        /// 24 slots per day gives hourly slots.
        /// </summary>
        private static bool MatchDatesHours(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, 24);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, 24);
        }

        /// <summary>
        /// One slot per day gives daily slots.
        /// </summary>
        private static bool MatchDatesDays(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, 1);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, 1);
        }

        /// <summary>
        /// A divider of 1/7 makes the step 1 / (1/7) = 7 days.
        /// </summary>
        private static bool MatchDatesWeeks(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes)
        {
            if (!matchOnlyOnExistingTypes)
                return MatchAllDates(fetchingResults, ref normalizedData, from, to, 1.0 / 7);
            else
                return MatchDatesOnlyOnExistingValues(fetchingResults, ref normalizedData, from, to, 1.0 / 7);
        }

        /// <summary>
        /// Works like MatchAllDates and MatchDatesOnlyOnExistingValues, but each slot runs from a
        /// start date to the same date a given number of calendar months later.
        /// </summary>
        private static bool MatchDatesMonths(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, bool matchOnlyOnExistingTypes, int months)
        {
            DateTime dt;
            double oaDt;
            // Fails when not even one full step fits between from and to, or when any source
            // returned no dates.
            if (from.AddMonths(months) > to || fetchingResults.Any(x => x.result.Dates.Length == 0))
                return false;
            if (!matchOnlyOnExistingTypes)
            {
                foreach (FetchingResult result in fetchingResults.Select(x => x.result))
                {
                    // AddMonths clamps to the end of the month and the next slot starts from the
                    // clamped date. Starting on Jan 31 therefore gives slots starting Jan 31, then
                    // Feb 28 (or 29), then Mar 28.
                    for (dt = from; dt < to; dt = dt.AddMonths(months))
                    {
                        oaDt = dt.ToOADate();
                        // 1.0 / (1.0 / span) equals span, so a slot ends where the next one
                        // starts. For example, Feb 1 to Mar 1 in a non-leap year is 28 days.
                        var matching = result.Dates.Where(x => x >= oaDt && x < oaDt + 1.0 / (1.0 / (dt.AddMonths(months) - dt).TotalDays));
                        if (matching.Any())
                        {
                            var maxDate = matching.Max();
                            // When a timestamp occurs more than once, Array.IndexOf takes the
                            // value at its first occurrence.
                            var maxVal = result.Values[Array.IndexOf(result.Dates, maxDate)];
                            if (normalizedData.TryGetValue(oaDt, out var values))
                                values.Add(maxVal);
                            else
                                normalizedData.Add(oaDt, [maxVal]);
                        }
                        else
                        {
                            // With no date inside the slot, the latest value at or before the slot
                            // start is carried forward.
                            var matchingb = result.Dates.Where(x => x <= dt.ToOADate()).ToList();
                            if (matchingb.Count != 0)
                            {
                                var maxDate = matchingb.Max();
                                var maxVal = result.Values[Array.IndexOf(result.Dates, maxDate)];
                                if (normalizedData.TryGetValue(oaDt, out var values))
                                    values.Add(maxVal);
                                else
                                    normalizedData.Add(oaDt, [maxVal]);
                            }
                            else
                            {
                                // When every date lies after the slot start, the earliest value is
                                // used instead.
                                var minDate = result.Dates.Min();
                                var minVal = result.Values[Array.IndexOf(result.Dates, minDate)];
                                if (normalizedData.TryGetValue(oaDt, out var values))
                                    values.Add(minVal);
                                else
                                    normalizedData.Add(oaDt, [minVal]);
                            }
                        }
                    }
                }
                // Each source adds exactly one value to every slot, so all lists end up with one
                // entry per source.
                return true;
            }
            else
            {
                // In this branch a slot is kept only when every source has at least one date
                // inside it. Each source then contributes the average of its values in that slot.
                for (DateTime d = from; d < to; d = d.AddMonths(months))
                {
                    double t = d.ToOADate();

                    var tuples = new Dictionary<string, List<double>>();
                    bool ok = true;

                    foreach (var result in fetchingResults)
                    {
                        var datesInSlot = new List<double>();
                        bool found = false;

                        foreach (var date in result.result.Dates)
                        {
                            if (date >= t && date < t + 1.0 / (1.0 / (d.AddMonths(months) - d).TotalDays))
                            {
                                datesInSlot.Add(date);
                                found = true;
                            }
                        }

                        // One source with no date in the slot drops the whole slot, so no partial
                        // lists reach normalizedData.
                        if (!found)
                        {
                            ok = false;
                            break;
                        }

                        // A source name listed twice makes Dictionary.Add throw.
                        tuples.Add(result.source, datesInSlot);
                    }

                    if (ok)
                    {
                        foreach (var result in fetchingResults)
                        {
                            if (tuples.TryGetValue(result.source, out var dates))
                            {
                                var valuesInDate = new List<double>();

                                foreach (var date in dates)
                                    valuesInDate.Add(result.result.Values[Array.IndexOf(result.result.Dates, date)]);

                                if (valuesInDate.Count <= 0)
                                    break;

                                // Several readings of one source in the same slot collapse to
                                // their mean.
                                if (normalizedData.TryGetValue(t, out var td))
                                    td.Add(valuesInDate.Average());
                                else
                                    normalizedData.Add(t, [valuesInDate.Average()]);
                            }
                            else
                            {
                                break;
                            }
                        }
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Builds one value per source for every slot of 1/divider days from from up to to. The
        /// value is the latest reading inside the slot, otherwise the latest reading before the
        /// slot, otherwise the earliest reading. For example, with hourly slots from 00:00 to 03:00
        /// and readings at 00:30 and 02:10, slot 00:00 takes 00:30, slot 01:00 carries 00:30
        /// forward, and slot 02:00 takes 02:10.
        /// </summary>
        private static bool MatchAllDates(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, double divider)
        {
            DateTime dt;
            double oaDt;
            // Fails when the range is shorter than one slot (for example 30 minutes with hourly
            // slots) or when any source returned no dates.
            if (from.AddDays(1 / divider) > to || fetchingResults.Any(x => x.result.Dates.Length == 0))
                return false;

            foreach (FetchingResult result in fetchingResults.Select(x => x.result))
            {
                // The loop runs while the slot start is before to, so the last slot may extend
                // past to.
                for (dt = from; dt < to; dt = dt.AddDays(1 / divider))
                {
                    oaDt = dt.ToOADate();
                    // Slots are half-open, so a reading exactly on the next slot's start belongs
                    // to that next slot.
                    var matching = result.Dates.Where(x => x >= oaDt && x < dt.AddDays(1 / divider).ToOADate());
                    if (matching.Any())
                    {
                        var maxDate = matching.Max();
                        var maxVal = result.Values[Array.IndexOf(result.Dates, maxDate)];
                        if (normalizedData.TryGetValue(oaDt, out var values))
                            values.Add(maxVal);
                        else
                            normalizedData.Add(oaDt, [maxVal]);
                    }
                    else
                    {
                        // No reading in the slot, so the latest reading at or before the slot
                        // start is carried forward.
                        var matchingb = result.Dates.Where(x => x <= dt.ToOADate()).ToList();
                        if (matchingb.Count != 0)
                        {
                            var maxDate = matchingb.Max();
                            var maxVal = result.Values[Array.IndexOf(result.Dates, maxDate)];
                            if (normalizedData.TryGetValue(oaDt, out var values))
                                values.Add(maxVal);
                            else
                                normalizedData.Add(oaDt, [maxVal]);
                        }
                        else
                        {
                            // All readings lie after this slot, so the earliest one is used as a
                            // back-fill.
                            var minDate = result.Dates.Min();
                            var minVal = result.Values[Array.IndexOf(result.Dates, minDate)];
                            if (normalizedData.TryGetValue(oaDt, out var values))
                                values.Add(minVal);
                            else
                                normalizedData.Add(oaDt, [minVal]);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Keeps only slots in which every source has a reading, and stores the average of each
        /// source's readings there. For example, in the 15-minute slot from 10:00, A with 4 at
        /// 10:02 and 6 at 10:09 and B with 1 at 10:14 give the list [5, 1].
        /// </summary>
        private static bool MatchDatesOnlyOnExistingValues(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData, DateTime from, DateTime to, double divider)
        {
            // Same preconditions as MatchAllDates: at least one full slot in the range, and at
            // least one date per source.
            if (from.AddDays(1 / divider) > to || fetchingResults.Any(x => x.result.Dates.Length == 0))
                return false;

            for (DateTime d = from; d < to; d = d.AddDays(1 / divider))
            {
                double t = d.ToOADate();

                var tuples = new Dictionary<string, List<double>>();
                bool ok = true;

                foreach (var result in fetchingResults)
                {
                    var datesInSlot = new List<double>();
                    bool found = false;

                    foreach (var date in result.result.Dates)
                    {
                        if (date >= t && date < d.AddDays(1 / divider).ToOADate())
                        {
                            datesInSlot.Add(date);
                            found = true;
                        }
                    }

                    // One missing source drops the slot, so slots without full coverage leave no
                    // key behind.
                    if (!found)
                    {
                        ok = false;
                        break;
                    }

                    // A source name listed twice makes Dictionary.Add throw.
                    tuples.Add(result.source, datesInSlot);
                }

                if (ok)
                {
                    foreach (var result in fetchingResults)
                    {
                        if (tuples.TryGetValue(result.source, out var dates))
                        {
                            var valuesInDate = new List<double>();

                            foreach (var date in dates)
                                valuesInDate.Add(result.result.Values[Array.IndexOf(result.result.Dates, date)]);

                            if (valuesInDate.Count <= 0)
                                break;

                            // Averaging makes each source contribute exactly one number per kept
                            // slot, whatever the number of readings.
                            if (normalizedData.TryGetValue(t, out var td))
                                td.Add(valuesInDate.Average());
                            else
                                normalizedData.Add(t, [valuesInDate.Average()]);
                        }
                        else
                        {
                            break;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Uses every timestamp that occurs in any source as a key. For each key, each source
        /// contributes its latest value at or before that time, or its earliest value when it has
        /// none before. For example, A at {1, 3} and B at {2} give keys 1, 2, 3 with A → 1, 1, 3
        /// and B → 2, 2, 2.
        /// </summary>
        private static bool MatchDatesAbsolute(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData)
        {
            if (fetchingResults.Any(x => x.result.Dates.Length == 0))
                return false;

            List<double> resultDates = new List<double>();
            foreach (var item in fetchingResults)
            {
                resultDates.AddRange(item.result.Dates);
            }

            // Duplicates are removed and the keys are sorted ascending, so every key appears once.
            resultDates = [.. resultDates.Distinct()];
            resultDates.Sort();

            foreach (FetchingResult result in fetchingResults.Select(x => x.result))
            {
                foreach (double date in resultDates)
                {
                    // The search starts at the earliest date, which remains the answer when no
                    // date lies at or before the key.
                    double closest = result.Dates.Min();

                    // The filter is evaluated lazily and reads closest as it changes. A date
                    // replaces closest only when it is strictly nearer from below, so the loop
                    // ends on the latest date at or before the key, whatever the order of the
                    // array.
                    foreach (double closerdate in result.Dates.Where(x => x <= date && Math.Abs(date - x) < Math.Abs(date - closest)))
                        closest = closerdate;
                    double ClosestValue = result.Values[Array.IndexOf(result.Dates, closest)];
                    if (normalizedData.TryGetValue(date, out var values))
                        values.Add(ClosestValue);
                    else
                        normalizedData.Add(date, [ClosestValue]);
                }
            }
            return true;
        }

        /// <summary>
        /// Keeps only the exact timestamps that every source has. At those timestamps each source's
        /// own value is stored, with no carrying or averaging. For example, A at {1, 2, 3} and B at
        /// {2, 3, 4} give keys 2 and 3.
        /// </summary>
        private static bool MatchDatesAbsoliteOnExistingValue(List<(FetchingResult result, string source)> fetchingResults, ref Dictionary<double, List<double>> normalizedData)
        {
            if (fetchingResults.Any(x => x.result.Dates.Length == 0))
                return false;

            HashSet<double> allDates = new HashSet<double>();
            foreach (var item in fetchingResults)
            {
                allDates.UnionWith(item.result.Dates);
            }

            // Starting from the union and intersecting with each source's dates leaves exactly the
            // dates common to all sources.
            HashSet<double> commonDates = new HashSet<double>(allDates);

            // Schnittmenge aller Zeitpunkte finden
            foreach (var item in fetchingResults)
            {
                commonDates.IntersectWith(item.result.Dates);
            }

            foreach (FetchingResult result in fetchingResults.Select(x => x.result))
            {
                for (int i = 0; i < result.Dates.Length; i++)
                {
                    // A timestamp repeated within one source adds two values for that source, so
                    // the list lengths differ and IsDataNormalized then rejects the data.
                    if (commonDates.Contains(result.Dates[i]))
                    {
                        if (normalizedData.TryGetValue(result.Dates[i], out var values))
                            values.Add(result.Values[i]);
                        else
                            normalizedData.Add(result.Dates[i], [result.Values[i]]);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// True when every timestamp holds the same number of values. An empty dictionary yields
        /// true, because All on an empty list never reads lengths[0]. The count is not compared
        /// with the number of formula variables.
        /// </summary>
        public static bool IsDataNormalized(Dictionary<double, List<double>> data)
        {
            List<int> lengths = [];

            foreach (var item in data)
                lengths.Add(item.Value.Count);

            return lengths.All(x => x == lengths[0]) ? true : false;
        }



        /// <summary>
        /// Turns ["a", "b"] into "double a, double b". With no sources it returns an empty string,
        /// which gives a parameterless InvokeFormula.
        /// </summary>
        private static string CreateFormulaParams(List<string> sources)
        {
            if (sources.Count <= 0)
                return "";

            StringBuilder sb = new();

            foreach (string s in sources)
            {
                sb.Append($"double {s}, ");
            }

            //removes ", " at the end 
            if (sb.Length >= 2)
                sb.Remove(sb.Length - 2, 2);

            return sb.ToString();
        }

        /// <summary>
        /// The lazy quantifier stops at the first closing bracket, so "[a]+[b]" yields a and b
        /// rather than "a]+[b". Group 1 holds the text between the brackets.
        /// </summary>
        [GeneratedRegex(@"\[(.*?)\]")]
        public static partial Regex VariablesInsideBrackets();
    }
}
