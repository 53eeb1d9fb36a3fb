/*
 * Filters a fetched series of values and matching dates, dropping points outside an inclusive
 * min–max range and, optionally, points too many standard deviations from the mean; when inactive,
 * the input passes through unchanged.
 */
using CommunityToolkit.Mvvm.ComponentModel;

using IxvaNor.Library.Services;

using System;
using System.Collections.Generic;
using System.Linq;

namespace IxvaNor.Library.Models
{
    public partial class ValidDataConstraint : ObservableObject
    {
        #region Needed functions

        public FetchingResult ValidateValues(FetchingResult input)
        {
            if (!IsActive)
                return input;

            var values = input.Values;
            var dates = input.Dates;

            // Average throws on an empty array, so an empty input skips it and yields an empty result.
            var mean = values.Length > 0 ? values.Average() : 0;

            var sumOfSquaredDeviations = values.Select(x => Math.Pow(x - mean, 2)).Sum();
            // Population standard deviation over all input values, including ones the range check
            // later drops; e.g. [1, 2, 3, 4, 100] gives mean 22 and about 39, so 100 scores about
            // 2.0 and survives the default threshold of 4.
            var stdDev = Math.Sqrt(sumOfSquaredDeviations / values.Length);

            List<double> validValues = new List<double>();
            List<double> validDates = new List<double>();

            for (int i = 0; i < values.Length; i++)
            {
                var value = values[i];

                // If every value is equal, stdDev is 0 and 0/0 is NaN, which never exceeds the
                // threshold, so all values are kept.
                if (UseStandardDeviation && Math.Abs(value - mean) / stdDev > StandardDeviationThreshold)
                    continue;

                if (value > MaxValue || value < MinValue)
                    continue;

                validValues.Add(value);
                validDates.Add(dates[i]);
            }

            return new FetchingResult(validValues.ToArray(), validDates.ToArray(), true);
        }

        #endregion

        #region Properties

        [ObservableProperty] private bool _IsActive = false;

        [ObservableProperty] private double _MinValue = double.MinValue;

        [ObservableProperty] private double _MaxValue = double.MaxValue;

        [ObservableProperty] private int _StandardDeviationThreshold = 4;

        [ObservableProperty] private bool _UseStandardDeviation = false;

        #endregion

    }
}
