using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using System.Windows.Threading;

namespace VELDATIX.Ribbon.Common
{
    /// <summary>
    /// Checks the library licence once per process. Without a valid key it runs a 21-day trial,
    /// tracked by two stored dates, and shows the activation window.
    /// </summary>
    public static class LicenseValidator
    {
        /// <summary>
        /// Czy to pierwsze sprawdzenie licencji biblioteki
        /// </summary>
        private static bool v_NumberOfStarts = true;

        /// <summary>
        /// Wcześniejsza data uruchomienia biblioteki
        /// </summary>
        private static DateTime e_OldStart;

        /// <summary>
        /// Czas startu biblioteki
        /// </summary>
        private static DateTime l_Start;

        /// <summary>
        /// Timer do wyzwalania sprawdzania licencji
        /// </summary>
        private static DispatcherTimer p_DispatcherTimer = new DispatcherTimer();

        /// <summary>
        /// Klucz licencyjny
        /// </summary>
        private static string l_LicenceKey;

        /// <summary>
        /// Wartość logiczna informująca czy biblioteka jest licencjonowana
        /// </summary>
        private static bool v_IsLicenced;

        /// <summary>
        /// Klucz licencyjny
        /// </summary>
        public static string LicenceKey
        {
            get { return l_LicenceKey; }
            set { l_LicenceKey = value; }
        }

        /// <summary>
        /// Wartość logiczna informująca czy biblioteka jest licencjonowana
        /// </summary>
        public static bool IsLicenced
        {
            get { return v_IsLicenced; }
            private set { v_IsLicenced = value; }
        }

        /// <summary>
        /// Statyczny konstruktor inicjalizacyjny
        /// </summary>
        static LicenseValidator()
        {
            p_DispatcherTimer.Interval = TimeSpan.FromMinutes(0.5); //30 sekund
            p_DispatcherTimer.Tick += new EventHandler(DispatcherTimer_Tick);
        }

        /// <summary>
        /// Sprawdzenie licencji
        /// </summary>
        /// <param name="l_Mode">Tryb pracy kontrolki</param>
        internal static void Valid(LicenseUsageMode        l_Mode)
        {
            // Only the first call does any work. The flag is cleared at the end whatever the
            // outcome, so later calls return at once, even when the library is unlicensed.
            if (v_NumberOfStarts)
            {
                if (!IsLicenced)
                {
                    // A key assigned through LicenceKey takes precedence over the stored one. The
                    // stored key is read only while LicenceKey is null.
                    String key = LicenceKey == null ? (string)LicenseStorage.GetProperty(AssemblyInfo.LIC) : LicenceKey;
                    IsLicenced = LicenseStorage.IsValid(key);

                    if (!IsLicenced)
                    {
                        e_OldStart = LicenseStorage.GetDateProperty(AssemblyInfo.RibbonOldLicStart);
                        l_Start = LicenseStorage.GetDateProperty(AssemblyInfo.RibbonNewLicStart);

                        if (l_Mode == LicenseUsageMode.Runtime)
                        {
                            // At runtime the window is shown in both cases. The day count adds one
                            // because Days truncates, so 20.5 days left shows as 21.
                            if (IsLicenceExpired())
                                Activate("The trial period has expired.");
                            else
                                Activate(String.Format("Trial days left: {0}", (TrialDate() - DateTime.Now).Days + 1));
                        }
                        else
                        {
                            // In the designer no window is shown. An expired trial throws instead.
                            if (IsLicenceExpired())
                                throw new Exception("The trial period has expired in the designer.");
                        }

                        // The latest start is stored so that a clock set back before it counts as
                        // expired, through the DateTime.Now < l_Start test.
                        if (l_Start < DateTime.Now)
                            LicenseStorage.SetProperty(AssemblyInfo.RibbonNewLicStart, DateTime.Now.ToString(CultureInfo.InvariantCulture));

                        // The periodic re-check runs only while the library is unlicensed.
                        p_DispatcherTimer.Start();
                    }
                }

                v_NumberOfStarts = false;
            }
        }

        /// <summary>
        /// Sprawdzenie poprawności klucza licencji.
        /// </summary>
        /// <param name="l_Key">Klucz aktywacyjny.</param>
        internal static bool SetValid(String l_Key)
        {
            Boolean l_IsValid = LicenseStorage.IsValid(l_Key);

            if (l_IsValid)
            {
                // A valid key stops the periodic check. It is then stored under RibbonLicKey, not
                // under the LIC property read in Valid.
                p_DispatcherTimer.Stop();
                IsLicenced = true;
                LicenseStorage.SetProperty(AssemblyInfo.RibbonLicKey, l_Key);
            }

            return l_IsValid;
        }

        /// <summary>
        /// Zdarzenie wyzwalane zgodnie z interwałem czasowym
        /// </summary>
        /// <param name="sender">Obiekt nadawcy zdarzenia</param>
        /// <param name="e">Obiekt z argumentami zdarzenia</param>
        private static void DispatcherTimer_Tick(Object        sender, EventArgs                e)
        {
            // Each tick moves the recorded start forward to now. Running time therefore keeps
            // pushing the rollback threshold ahead.
            if (IsLicenceExpired())
                Activate("The trial period expired while running.");
            else
            {
                l_Start = DateTime.Now;
                LicenseStorage.SetProperty(AssemblyInfo.RibbonNewLicStart, l_Start.ToString(CultureInfo.InvariantCulture));
            }
        }

        /// <summary>
        /// Wyświetlenie okna aktywacji
        /// </summary>
        /// <param name="message">Komunikat dla użytkownika</param>
        private static void Activate(String        message)
        {
            ActivationWindow form = new ActivationWindow();
            form.ShowWindow(message);

            // Closing the window without activating throws only once the trial has ended. During
            // the trial it simply returns.
            if (!IsLicenced && IsLicenceExpired())
                throw new Exception("The library is not activated.");
        }

        internal static bool IsLicenceExpired()
        {
            // Expired when either date was never recorded (MinValue), when the clock is earlier
            // than the last or first recorded start, or when the trial end has passed.
            return e_OldStart == DateTime.MinValue || l_Start == DateTime.MinValue || DateTime.Now < l_Start || (DateTime.Now < e_OldStart || TrialDate() < DateTime.Now);
        }

        /// <summary>
        /// Data zakończenia okresu próbnego
        /// </summary>
        private static DateTime TrialDate()
        {
            // The trial lasts 21 days from the first recorded start. A first start at noon on day
            // 1 ends at noon on day 22.
            return e_OldStart.AddDays(21);
        }
    }
}
