/*
 * Holds the release settings that Common.getRelInfo deserializes with Json.NET from the JSON entry
 * inside a release archive. Json.NET fills the object through the public setters, matching JSON
 * keys to property names; the private fields only back those properties. Keys missing from the
 * JSON leave their property null, and by default unknown keys are ignored. Of these values, the
 * code shown reads only ProductId, which picks the form to open. The whole object is also handed
 * to LicenseSource.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using Ionic.Zip;
using System.Security.Cryptography;


namespace M48Lib
{
    public class ReleaseInfo
    {
        /// <summary>
        /// Every field stays null until the JSON supplies it, because nothing here sets a default.
        /// </summary>
        private string _release;
        private string _notes;
        private string _licensemode;
        private string _uuid;
        private string _copyright;

        private string _productid;
        private string _productname;
        private string _companyname;
        private string _mainicon;
        private string _logoimage;
        private string _splashimage;
        private string _aboutimage;

        private string _aboutmessage;
        private string _homepageurl;

        private string _colorscheme;
        private string _customercode;
        private string _allowedpages;
        private string _deniedpages;
        private string _vector;
        private List<string> _commonIss;

        public string Release
        {
            get { return _release; }
            set { _release = value; }
        }

        public string Notes
        {
            get { return _notes; }
            set { _notes = value; }
        }

        public string LicenseMode
        {
            get { return _licensemode; }
            set { _licensemode = value; }
        }

        public string UUID
        {
            get { return _uuid; }
            set { _uuid = value; }
        }

        public string Copyright
        {
            get { return _copyright; }
            set { _copyright = value; }
        }

        /// <summary>
        /// Compared exactly in Common.starter. A null or unrecognised value shows a wrong product
        /// ID message, and no form opens.
        /// </summary>
        public string ProductId
        {
            get { return _productid; }
            set { _productid = value; }
        }

        public string ProductName
        {
            get { return _productname; }
            set { _productname = value; }
        }

        public string CompanyName
        {
            get { return _companyname; }
            set { _companyname = value; }
        }

        public string MainIcon
        {
            get { return _mainicon; }
            set { _mainicon = value; }
        }

        public string LogoImage
        {
            get { return _logoimage; }
            set { _logoimage = value; }
        }

        public string SplashImage
        {
            get { return _splashimage; }
            set { _splashimage = value; }
        }

        public string AboutImage
        {
            get { return _aboutimage; }
            set { _aboutimage = value; }
        }

        public string AboutMessage
        {
            get { return _aboutmessage; }
            set { _aboutmessage = value; }
        }

        public string HomePageUrl
        {
            get { return _homepageurl; }
            set { _homepageurl = value; }
        }

        public string ColorScheme
        {
            get { return _colorscheme; }
            set { _colorscheme = value; }
        }

        public string CustomerCode
        {
            get { return _customercode; }
            set { _customercode = value; }
        }

        public string AllowedPages
        {
            get { return _allowedpages; }
            set { _allowedpages = value; }
        }

        public string DeniedPages
        {
            get { return _deniedpages; }
            set { _deniedpages = value; }
        }

        public string Vector
        {
            get { return _vector; }
            set { _vector = value; }
        }
                
        /// <summary>
        /// Filled from a JSON array of strings. When the key is missing this stays null rather than
        /// an empty list, so readers must check for null.
        /// </summary>
        public List<string> CommonIss
        {
            get { return _commonIss; }
            set { _commonIss = value; }
        }
    }
}
