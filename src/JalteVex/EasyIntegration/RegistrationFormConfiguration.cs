using System;
using System.Drawing;
using System.Windows.Forms;

namespace JalteVex.EasyIntegration
{
    /// <summary>
    /// Holds the settings for the modal registration form; every property gets a value in the
    /// constructor.
    /// </summary>
    public class RegistrationFormConfiguration
    {
        /// <summary>
        /// Creates a new RegistrationFormConfiguration, default values are supplied
        /// </summary>
        public RegistrationFormConfiguration()
        {
            // Null means the registration screen is shown with no owner form.
            Owner = null;
            // Title and buy URL start empty, not null, so they can be shown without a null check.
            Title = string.Empty;
            BuyNowURL = string.Empty;
            Icon = null;
            // Advanced options are shown unless the caller hides them.
            HideAdvancedOptions = false;
            // Online activation stays on by default; set this to True for machines without
            // Internet access.
            DisableAutomaticOnlineActivation = false;
        }

        #region member_variables

        /// <summary>
        /// Parent form that will own the modal registration screen
        /// </summary>
        private Form owner;

        /// <summary>
        /// The title of the entire application, ie: PDF Image Enhancement Program v2.3.0
        /// 
        /// Use sentence casing style for this value (first letter of each word captitalized)
        /// </summary>
        private String title;

        /// <summary>
        /// Displayed on the status strip and on the registration screen, this is the URL to your software shop
        /// </summary>
        private String buyNowUrl;

        /// <summary>
        /// Displayed on the status strip and on the registration screen
        /// </summary>
        private Image icon;

        /// <summary>
        /// Show or hide the advanced options
        /// </summary>
        private Boolean hideAdvancedOptions;

        /// <summary>
        /// If True, an online transaction will not occur during the Activation process of your software. This is useful if your software does not have Internet access
        /// or if you do not want any attempts at validation over the Internet.
        /// </summary>
        private Boolean disableAutomaticOnlineActivation;

        #endregion

        #region public_members

        /// <summary>
        /// Parent form that will own the modal registration screen
        /// </summary>
        public Form Owner
        {
            get
            {
                return owner;
            }
            set
            {
                owner = value;
            }
        }

        /// <summary>
        /// The title of the entire application, ie: PDF Image Enhancement Program v2.3.0
        /// 
        /// Use sentence casing style for this value (first letter of each word captitalized)
        /// </summary>
        public String Title
        {
            get
            {
                return title;
            }
            set
            {
                title = value;
            }
        }
        /// <summary>
        /// Displayed on the status strip and on the registration screen, this is the URL to your software shop
        /// </summary>
        public String BuyNowURL
        {
            get
            {
                return buyNowUrl;
            }
            set
            {
                buyNowUrl = value;
            }
        }

        /// <summary>
        /// Displayed on the status strip and on the registration screen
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
        /// Show or hide the advanced options
        /// </summary>
        public Boolean HideAdvancedOptions
        {
            get
            {
                return hideAdvancedOptions;
            }
            set
            {
                hideAdvancedOptions = value;
            }
        }

        /// <summary>
        /// If True, an online transaction will not occur during the Activation process of your software. This is useful if your software does not have Internet access
        /// or if you do not want any attempts at validation over the Internet.
        /// </summary>
        public Boolean DisableAutomaticOnlineActivation
        {
            get
            {
                return disableAutomaticOnlineActivation;
            }
            set
            {
                disableAutomaticOnlineActivation = value;
            }
        }

        #endregion
    }
}
