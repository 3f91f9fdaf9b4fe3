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

        private License()
        {
        }

        /// <summary>Makes the licence object for the product. The options and the activation key are not kept.</summary>
        public static License NewLicense(LicenseOptions options, string activationKey)
        {
            return new License();
        }

        /// <summary>Licence or trial check: always <see cref="NotLicensed"/>.</summary>
        public string CheckLicenseOrTrial(bool showMessage = false, int trialDayWarning = 0, bool recheck = false)
        {
            return NotLicensed;
        }

        /// <summary>Licence status text: always <see cref="NotLicensed"/>.</summary>
        public string Licensed(bool showMessage = false, bool recheck = false, bool quiet = true)
        {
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

        private static void ShowRefusal(string text)
        {
            if (Toolbox.Commons1.suppressedUI) { Console.Error.WriteLine(text); return; }
            MessageBox.Show(text, "Licence", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
