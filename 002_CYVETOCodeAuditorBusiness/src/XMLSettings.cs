using System;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using CYVETO.CodeAuditor.Misc;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// Reads and writes element text in a settings XML file through slash-separated element paths,
	/// creating any missing elements.
	/// </summary>
	public class XMLSettings
	{
		string filePath;
		XmlDocument xmlDoc;

		public XMLSettings(string FilePath)
		{
			//set that the xml file may be Readonly in explorer
			FileInfo Info = new FileInfo(FilePath);

            // The read-only flag is cleared so that later saves to the file do not fail.
            if (Info.Exists && (Info.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                Info.Attributes -= FileAttributes.ReadOnly;


			filePath = FilePath;
			//Read in the users xml file
			XmlTextReader xmlReader = new XmlTextReader(filePath);
			// With no resolver, external DTDs and entities are not fetched while loading.
			xmlReader.XmlResolver = null;
			//do not include whitespace as nodes
			xmlReader.WhitespaceHandling = WhitespaceHandling.None;

			//Create the xmldocument and read the contents into it
			xmlDoc = new XmlDocument();

			try
			{
				// Any load failure, such as an empty file, overwrites the file with a bare
				// Settings document, losing whatever it held.
				xmlDoc.Load(xmlReader);
			}
			catch
			{//If these is an error (its empty for example..)
				//create an empty xml structure and load
				xmlReader.Close();
				XmlTextWriter writer = new XmlTextWriter(filePath, null);
				writer.Formatting = System.Xml.Formatting.Indented;
				// The doctype comes first, so the path walk below steps past the first node to
				// reach the Settings element.
				writer.WriteDocType("Settings.xml", null, null, null);

				writer.WriteStartElement("Settings", null);
				writer.WriteEndElement();

				writer.Flush();
				writer.Close();

				//Load the document
				xmlReader = new XmlTextReader(filePath);
				xmlReader.XmlResolver = null;
				xmlDoc = new XmlDocument();
				xmlDoc.Load(xmlReader);
			}

			//close and cleanup
			xmlReader.Close();
		}

		

		public string ReadAttribute(string AttributePath)
		{
			//split the attributepath into several "node" names
			string[] NodeList = AttributePath.Split('/');
			//the current node
			XmlNode current, parent;

			//parse from the top node
			current = xmlDoc.FirstChild;
			//skip any instruction nodes
			current = current.NextSibling;


			//parse through each node looking for that node path
			for (int i = 0; i < NodeList.Length; i++)
			{
				//set it to be the current parent
				parent = current;

				//get the first child
				current = current.FirstChild;

				//look for the next node
				while (current != null)
				{
					//check if its correct
					bool IsCorrect = (current.Name.ToLower() == NodeList[i].ToLower());

					//check it
					if (IsCorrect)
						break;
					else
						current = current.NextSibling;
				}

				//check if we found it
				if (current == null)
				{
					//create the node
					XmlElement newElement;
					newElement = xmlDoc.CreateElement(NodeList[i]);
					// Reading a missing path adds empty elements to the in-memory document only;
					// they are saved only on the next write.
					parent.AppendChild(newElement);
					current = parent.LastChild;
				}
			}

			return current.InnerText;
		}

		public void WriteAttribute(string AttributePath, string Value)
		{
			//Read in the users xml file
			XmlTextReader xmlReader = new XmlTextReader(filePath);
			xmlReader.XmlResolver = null;
			//do not include whitespace as nodes
			xmlReader.WhitespaceHandling = WhitespaceHandling.None;

			//Create the xmldocument and read the contents into it
			xmlDoc = new XmlDocument();

			//load
			xmlDoc.Load(xmlReader);

			//close and cleanup
			xmlReader.Close();


			//split the attributepath into several "node" names
			string[] NodeList = AttributePath.Split('/');
			//the current node
			XmlNode current, parent;

			//parse from the top node
			current = xmlDoc.FirstChild;
			//skip any instruction nodes
			current = current.NextSibling;


			//parse through each node looking for that node path
			for (int i = 0; i < NodeList.Length; i++)
			{
				//set it to be the current parent
				parent = current;

				//get the first child
				current = current.FirstChild;

				//look for the next node
				while (current != null)
				{
					//check if its correct
					bool IsCorrect = (current.Name.ToLower() == NodeList[i].ToLower());

					//check it
					if (IsCorrect)
						break;
					else
						current = current.NextSibling;
				}

				//check if we found it
				if (current == null)
				{
					//create the node
					XmlElement newElement;
					newElement = xmlDoc.CreateElement(NodeList[i]);
					parent.AppendChild(newElement);
					current = parent.LastChild;
				}
			}

			//save the value
			current.InnerText = Value;
			// Every write saves the whole document at once.
			xmlDoc.Save(filePath);
		}
	}
}
