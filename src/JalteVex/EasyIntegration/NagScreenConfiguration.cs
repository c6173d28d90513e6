using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JalteVex.EasyIntegration
{
    /// <summary>
    /// Holds the settings for the nag screen; the constructor fills every property, so a fresh
    /// instance never has null texts.
    /// </summary>
    public class NagScreenConfiguration
    {
        /// <summary>
        /// The window title, specify to your desire
        /// </summary>
        private String windowTitle;

        /// <summary>
        /// Displayed on the nag screen
        /// </summary>
        private String mainLabelText;

        /// <summary>
        /// The numeric value, in seconds to wait before closing the nag screen automatically
        /// </summary>
        private Int32 closeTimeout;

        /// <summary>
        /// This applies to the groupbox on the nag screen
        /// </summary>
        private String moreInformationText;

        /// <summary>
        /// The link to purchase this software
        /// </summary>
        private String purchaseLink;

        /// <summary>
        /// The parent form of the nag screen
        /// </summary>
        private Form windowParent;

        /// <summary>
        /// The icon displayed on the nag screen
        /// </summary>
        private Image icon;

        /// <summary>
        /// True to show the "Enter License" button, false to hide it
        /// </summary>
        private Boolean showEnterLicenseButton;

        /// <summary>
        /// Displayed on the "Enter License" button (if visible)
        /// </summary>
        private String enterLicenseButtonText;

        /// <summary>
        /// Displayed on the OK button
        /// </summary>
        private String okButtonText;

        /// <summary>
        /// Displayed next to the OK button (display the URL to buy)
        /// </summary>
        private String purchaseLinkText;

        /// <summary>
        /// Displayed as the header of the groupbox labeled 'More Information'
        /// </summary>
        private String moreInformationGroupboxHeaderText;

        /// <summary>
        /// This turns on automatic closure of the nag screen
        /// </summary>
        private Boolean autoClose;

        /// <summary>
        /// Creates a new NagScreenConfiguration, default values are supplied
        /// </summary>
        public NagScreenConfiguration()
        {
            // Texts
            WindowTitle = StringResources.Lookup(-204926000);
            // Label and button texts come from the string table, so a fresh instance shows them
            // without any further setup.
            MainLabelText = StringResources.Lookup(-204925983);
            OKButtonText = StringResources.Lookup(-204926956);
            PurchaseLinkText = StringResources.Lookup(-204926939);
            EnterLicenseButtonText = StringResources.Lookup(-204926976);
            MoreInformationGroupboxHeaderText = StringResources.Lookup(-204926902);
            // Empty rather than null, so the text can be read or joined without a null check.
            MoreInformationText = string.Empty;
            PurchaseLink = string.Empty;

            // Other options
            WindowParent = null;
            // Null means no icon is set; a parent of null likewise leaves the screen without an
            // owner form.
            Icon = null;
            // The "Enter License" button starts hidden and must be turned on by the caller.
            ShowEnterLicenseButton = false;
            // Five seconds, but it only takes effect once AutoClose is set to True; no range is
            // enforced, so zero or negative values are kept as given.
            CloseTimeout = 5;
            // Off by default, so the screen stays open until the user closes it.
            AutoClose = false;
        }

        /// <summary>
        /// The window title, specify to your desire
        /// </summary>
        public String WindowTitle
        {
            get
            {
                return windowTitle;
            }
            set
            {
                windowTitle = value;
            }
        }

        /// <summary>
        /// Displayed on the nag screen
        /// </summary>
        public String MainLabelText
        {
            get
            {
                return mainLabelText;
            }
            set
            {
                mainLabelText = value;
            }
        }

        /// <summary>
        /// The numeric value, in seconds to wait before closing the nag screen automatically. This value is not used
        /// unless AutoClose is set to True
        /// </summary>
        public int CloseTimeout
        {
            get
            {
                return closeTimeout;
            }
            set
            {
                // No check is made here; the value is stored as given.
                closeTimeout = value;
            }
        }

        /// <summary>
        /// This applies to the groupbox on the nag screen
        /// </summary>
        public String MoreInformationText
        {
            get
            {
                return moreInformationText;
            }
            set
            {
                moreInformationText = value;
            }
        }

        /// <summary>
        /// Displayed on the "Enter License" button (if visible)
        /// </summary>
        public String EnterLicenseButtonText
        {
            get
            {
                return enterLicenseButtonText;
            }
            set
            {
                enterLicenseButtonText = value;
            }
        }

        /// <summary>
        /// The link to purchase this software
        /// </summary>
        public String PurchaseLink
        {
            get
            {
                return purchaseLink;
            }
            set
            {
                purchaseLink = value;
            }
        }

        /// <summary>
        /// Displayed on the OK button
        /// </summary>
        public String OKButtonText
        {
            get
            {
                return okButtonText;
            }
            set
            {
                okButtonText = value;
            }
        }

        /// <summary>
        /// Displayed next to the OK button (display the URL to buy)
        /// </summary>
        public String PurchaseLinkText
        {
            get
            {
                return purchaseLinkText;
            }
            set
            {
                purchaseLinkText = value;
            }
        }

        /// <summary>
        /// Displayed as the header of the groupbox labeled 'More Information'
        /// </summary>
        public String MoreInformationGroupboxHeaderText
        {
            get
            {
                return moreInformationGroupboxHeaderText;
            }
            set
            {
                moreInformationGroupboxHeaderText = value;
            }
        }

        /// <summary>
        /// The parent form of the nag screen
        /// </summary>
        public Form WindowParent
        {
            get
            {
                return windowParent;
            }
            set
            {
                windowParent = value;
            }
        }

        /// <summary>
        /// The icon displayed on the nag screen
        /// </summary>
        public Image Icon
        {
            get
            {
                return icon;
            }
            set
            {
                icon = value;
            }
        }

        /// <summary>
        /// True to show the "Enter License" button, false to hide it
        /// </summary>
        public Boolean ShowEnterLicenseButton
        {
            get
            {
                return showEnterLicenseButton;
            }
            set
            {
                showEnterLicenseButton = value;
            }
        }

        /// <summary>
        /// This turns on automatic closure of the nag screen
        /// </summary>
        public Boolean AutoClose
        {
            get
            {
                return autoClose;
            }
            set
            {
                autoClose = value;
            }
        }
    }
}
