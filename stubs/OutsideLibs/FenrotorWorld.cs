// Stand-in for the outside library "FENROTOR_World" (product licence). Written from the add-in's
// callers only. This stand-in ALWAYS REFUSES: no call ever returns a licensed or activated
// result, no key is made or accepted, and the activation member only shows/returns a refusal.
using System;
using System.Windows.Forms;

namespace FENROTOR_World
{
    /// <summary>What the add-in tells the licence about itself.</summary>
    public class LicenseOptions
    {
        public string AppPath { get; set; } = "";
        public string iCode { get; set; } = "";
        public string ProductName { get; set; } = "";
        public Version ProductVersion { get; set; }
        public object AcadAppCOM { get; set; }
        public string SpecialKey { get; set; } = "";
        public License.TrialMode TrialMode { get; set; } = License.TrialMode.ONLY_ONE_DAY;
        public int TrialLimit { get; set; }
    }

    /// <summary>The product licence. The stand-in refuses every check.</summary>
    public class License
    {
        public enum TrialMode
        {
            ONLY_ONE_DAY
        }

        /// <summary>The answer of every check and of the activation.</summary>
        public const string NotLicensed = "NOT LICENSED";
        public const string NotActivated = "NOT ACTIVATED: activation is not available in this stand-in";

        private License(LicenseOptions options)
        {
            Options = options ?? new LicenseOptions();
        }

        public LicenseOptions Options { get; }

        /// <summary>Number of checks asked for (the answer is always a refusal).</summary>
        public int CheckCount { get; private set; }

        /// <summary>Makes the licence object for the product. The activation key is not kept.</summary>
        public static License NewLicense(LicenseOptions options, string activationKey)
        {
            return new License(options);
        }

        /// <summary>
        /// Licence or trial check: always <see cref="NotLicensed"/>. With <paramref name="showMessage"/>
        /// the refusal is also shown to the user.
        /// </summary>
        public string CheckLicenseOrTrial(bool showMessage = false, int trialDayWarning = 0, bool recheck = false)
        {
            CheckCount++;
            if (showMessage) ShowRefusal(RefusalText());
            return NotLicensed;
        }

        /// <summary>Licence status text: always <see cref="NotLicensed"/>.</summary>
        public string Licensed(bool showMessage = false, bool recheck = false, bool quiet = true)
        {
            CheckCount++;
            if (showMessage && !quiet) ShowRefusal(RefusalText());
            return NotLicensed;
        }

        /// <summary>
        /// Activation: refuses whatever key is given. Shows the refusal (unless the UI is suppressed)
        /// and returns <see cref="NotActivated"/>.
        /// </summary>
        public string EnterActivationKey(string key = "", int mode = 0)
        {
            ShowRefusal(NotActivated + ".");
            return NotActivated;
        }

        private string RefusalText()
        {
            var name = string.IsNullOrEmpty(Options.ProductName) ? "This product" : Options.ProductName;
            return name + " is not licensed (licence stand-in: every check is refused).";
        }

        private static void ShowRefusal(string text)
        {
            if (Toolbox.Commons1.suppressedUI) { Console.Error.WriteLine(text); return; }
            MessageBox.Show(text, "Licence", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
