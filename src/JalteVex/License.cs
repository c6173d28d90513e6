#pragma warning disable 1591

namespace JalteVex
{
    using System.Xml;

    /// <summary>
    /// A license document whose signature has been verified.
    /// </summary>
    public class License
    {
        private bool isDemo;

        /// <summary>
        /// Reads the IsDemo element; a document without one is a full license.
        /// </summary>
        public License(XmlDocument document)
        {
            XmlNode node = document.SelectSingleNode("//IsDemo");
            isDemo = node != null && XmlConvert.ToBoolean(node.InnerText.Trim().ToLowerInvariant());
        }

        public bool IsDemo
        {
            get
            {
                return isDemo;
            }
        }
    }
}
