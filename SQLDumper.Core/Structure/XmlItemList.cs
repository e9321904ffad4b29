/*
 * Builds an <items> document as text. The constructor opens the root, AddItem appends one <item
 * id="..."></item> per value without escaping it, and NoMoreItems closes the root. NoMoreItems
 * must come before ToString for the document to be complete.
 */
using System;
using System.Text;
namespace SQLDumper.Core.Structure
{
	public class XmlItemList
	{
		private StringBuilder sb;

		public XmlItemList()
		{
			sb = new StringBuilder();
			sb.Append("<items>" + Environment.NewLine);
		}

		public void AddItem(string item)
		{
			sb.AppendFormat("<item id={0}{1}{0}></item>{2}", '"', item, Environment.NewLine);
		}

		public void NoMoreItems()
		{
			sb.Append("</items>" + Environment.NewLine);
		}

		public override string ToString()
		{
			return sb.ToString();
		}

	}
}
