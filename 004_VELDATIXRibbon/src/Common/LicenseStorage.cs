using System;
using System.Globalization;

namespace VELDATIX.Ribbon.Common
{
    /// <summary>
    /// The licence's stored values and key check, over the registry functions of
    /// Licensing.LicenseValidator.
    /// </summary>
    internal static class LicenseStorage
    {
        public static object GetProperty(string name)
        {
            return Licensing.LicenseValidator.GetRegistryValue(name);
        }

        public static void SetProperty(string name, string value)
        {
            Licensing.LicenseValidator.SetRegistry(name, value);
        }

        /// <summary>
        /// A date that was never stored is recorded now, on its first read, so the trial runs
        /// from the first start. What could not be stored reads back as MinValue.
        /// </summary>
        public static DateTime GetDateProperty(string name)
        {
            if (GetProperty(name) == null)
                SetProperty(name, DateTime.Now.ToString(CultureInfo.InvariantCulture));
            return Licensing.LicenseValidator.GetRegistryDateTime(name);
        }

        public static bool IsValid(string key)
        {
            return Licensing.LicenseValidator.IsValidSerial(key);
        }
    }
}
