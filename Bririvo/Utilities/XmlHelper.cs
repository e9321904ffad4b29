namespace Bririvo.Utilities
{
    using System;
    using System.Xml;

    /// <summary>
    /// Helper para criar e ler elementos e atributos de documentos XML
    /// </summary>
    public class XmlHelper
    {
        public static XmlElement CreateElement(XmlDocument document, string name)
        {
            return document.CreateElement(name);
        }

        public static XmlElement CreateElement(XmlDocument document, string name, string text)
        {
            XmlElement element = document.CreateElement(name);
            element.InnerText = text ?? string.Empty;
            return element;
        }

        public static XmlAttribute CreateAttribute(XmlDocument document, string name, object value)
        {
            XmlAttribute attribute = document.CreateAttribute(name);
            attribute.Value = Convert.ToString(value);
            return attribute;
        }

        /// <summary>
        /// Devolve o valor do atributo, ou "" quando não existe
        /// </summary>
        public static string LoadAttrValue(XmlNode node, string name)
        {
            XmlAttribute attribute = node == null || node.Attributes == null ? null : node.Attributes[name];
            return attribute == null ? string.Empty : attribute.Value;
        }

        /// <summary>
        /// Devolve o texto do elemento filho, ou "" quando não existe
        /// </summary>
        public static string LoadItemData(XmlNode node, string name)
        {
            XmlElement element = node == null ? null : node[name];
            return element == null ? string.Empty : element.InnerText;
        }
    }
}
