/*
 * Drives the ribbon's internal licence classes by reflection and checks three rules. An unknown
 * key is refused and leaves the stored key unchanged. A start date is written on its first read
 * and returned unchanged afterwards. A last start later than now makes Valid throw an expiry
 * error.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using Microsoft.Win32;
using Xunit;
using RibbonLicense = VELDATIX.Ribbon.Common.LicenseValidator;

namespace CSharpTests
{
    // The ribbon's trial rules, run through its own (internal) licence classes. The stored values
    // live under HKCU\Software\VELDATIX; each test puts back what it changed.
    public class RibbonLicenseTests
    {
        const string KeyName = @"Software\VELDATIX";
        static readonly Assembly Ribbon = typeof(RibbonLicense).Assembly;

        /// <summary>
        /// Reaches static members of any visibility by name; rethrowing the inner exception lets
        /// Assert.Throws see what the ribbon method itself threw rather than the reflection
        /// wrapper.
        /// </summary>
        static object Call(string type, string method, params object[] args)
        {
            try
            {
                return Ribbon.GetType(type).GetMethod(method, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
                    .Invoke(null, args);
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
        }

        static object Stored(string name)
        {
            return Call("VELDATIX.Ribbon.Common.LicenseStorage", "GetProperty", name);
        }

        /// <summary>
        /// A null value deletes the entry without complaint if it is absent, so a value that did
        /// not exist before a test is removed again instead of being left behind.
        /// </summary>
        static void Restore(string name, object value)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyName))
            {
                if (value == null)
                    key.DeleteValue(name, false);
                else
                    key.SetValue(name, value);
            }
        }

        [Fact]
        public void UnknownKey_IsRefusedAndNotStored()
        {
            object before = Stored("RibbonLicKey");

            Assert.False((bool)Call("VELDATIX.Ribbon.Common.LicenseValidator", "SetValid", "12345-ABCDE-67890"));

            Assert.False(RibbonLicense.IsLicenced);
            Assert.Equal(before, Stored("RibbonLicKey"));
        }

        [Fact]
        public void FirstStart_IsRecordedOnFirstReadAndKept()
        {
            // A GUID-suffixed value name cannot exist yet, so this read is really the first one.
            string name = "RibbonTestStart" + Guid.NewGuid().ToString("N");
            try
            {
                DateTime before = DateTime.Now.AddSeconds(-1);
                var first = (DateTime)Call("VELDATIX.Ribbon.Common.LicenseStorage", "GetDateProperty", name);

                Assert.InRange(first, before, DateTime.Now);
                Assert.NotNull(Stored(name));
                // The second read must return the same date, showing that the first read stored it
                // and that later reads do not overwrite it.
                Assert.Equal(first, (DateTime)Call("VELDATIX.Ribbon.Common.LicenseStorage", "GetDateProperty", name));
            }
            finally
            {
                Restore(name, null);
            }
        }

        [Fact]
        public void ClockSetBackBeforeLastStart_CountsAsExpired()
        {
            object oldStart = Stored("RibbonOldLicStart");
            object newStart = Stored("RibbonNewLicStart");
            try
            {
                // The older start is a day back and the newer one a day ahead, so the last
                // recorded start lies in the future, as after the clock is set back; Valid must
                // then throw with "expired" in its message.
                Restore("RibbonOldLicStart", DateTime.Now.AddDays(-1).ToString(CultureInfo.InvariantCulture));
                Restore("RibbonNewLicStart", DateTime.Now.AddDays(1).ToString(CultureInfo.InvariantCulture));

                var e = Assert.Throws<Exception>(() => Call("VELDATIX.Ribbon.Common.LicenseValidator", "Valid", LicenseUsageMode.Designtime));
                Assert.Contains("expired", e.Message);
            }
            finally
            {
                Restore("RibbonOldLicStart", oldStart);
                Restore("RibbonNewLicStart", newStart);
            }
        }
    }
}
