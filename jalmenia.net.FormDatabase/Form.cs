// SWF XML, the form description the Flash viewer (WebLoader.swf) reads:
//
//   <Form Name FullName Width Height PreserveFormatting DataUniqueID>
//     <WebLoaderEvent WsdlUrl Operation>          (when an Operation is set)
//       <Parameter Type="DatabaseName|FormName|DataUniqueID|Constant|Form|Component" />   (in order)
//     </WebLoaderEvent>
//     <Component Name Type Left Top Width Height [DataField] [property="value" ...] [Value]>
//       <Item>text</Item>                         (one per entry of a list property, such as Items)
//     </Component>
//   </Form>
//
// Value is the dataSource property that DataField names, written only when a dataSource is given.
// The data alone (SerializeDataSourceToSwfXml) is <Data FormName DataUniqueID> holding one
// <Component Name Value /> per bound component. Booleans are "true"/"false", dates yyyy-MM-dd.
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml;

namespace jalmenia.net.FormDatabase
{
	/// <summary>
	/// Built only from a project-file element by the internal constructor; the rest of the state
	/// (PreserveFormatting, DataUniqueID, the web call, component property changes) is set
	/// afterwards and read back when serializing.
	/// </summary>
	public class Form : NamedItem, IForm
	{
		private readonly NamedCollection<Form> _ChildForms = new NamedCollection<Form>();
		/// <summary>
		/// Holds Component objects in document order, which is also the order they are serialized
		/// in.
		/// </summary>
		private readonly ArrayList _Components = new ArrayList();
		private readonly WebLoader.WebLoaderEvent _WebLoaderEvent = new WebLoader.WebLoaderEvent();

		internal Form(XmlElement element, string parentFullName)
		{
			Name = element.GetAttribute("Name");
			// The root's name has no prefix; a child form named Detail under Orders gets the
			// FullName Orders.Detail.
			FullName = parentFullName == null ? Name : parentFullName + "." + Name;
			Size = new Size(Number(element, "Width"), Number(element, "Height"));
			// Missing or any other value counts as enabled; only the exact text "false" turns it
			// off.
			WebLoaderEnabled = element.GetAttribute("WebLoaderEnabled") != "false";
			// Only direct Component children are read, so the components of nested child forms
			// stay with those forms.
			foreach (XmlElement componentElement in element.SelectNodes("Component"))
			{
				_Components.Add(new Component(componentElement));
			}
		}

		public string FullName { get; private set; }
		public Size Size { get; private set; }
		public bool WebLoaderEnabled { get; private set; }
		public NamedCollection<Form> ChildForms { get { return _ChildForms; } }
		public IForm Next { get { return NextItem as IForm; } }
		public bool PreserveFormatting { get; set; }
		public string DataUniqueID { get; set; }
		public WebLoader.WebLoaderEvent WebLoaderEvent { get { return _WebLoaderEvent; } }

		/// <summary>
		/// A missing or empty attribute gives 0; any other text must be an invariant integer, or
		/// int.Parse throws.
		/// </summary>
		internal static int Number(XmlElement element, string name)
		{
			string text = element.GetAttribute(name);
			return text.Length == 0 ? 0 : int.Parse(text, CultureInfo.InvariantCulture);
		}

		/// <summary>Sets a property of the named component; an unknown component is ignored.</summary>
		public void SetComponentValue(string componentName, string propertyName, object value)
		{
			// Every component with a matching name is updated, not just the first; no match
			// changes nothing.
			foreach (Component component in _Components)
			{
				if (component.Name == componentName)
				{
					// An existing key keeps its place in the OrderedDictionary and a new key is
					// appended, so attribute order in the output follows first appearance. A
					// collection value is written as Item children instead of an attribute.
					component.Properties[propertyName] = value;
				}
			}
		}

		public string SerializeToSwfXml(object dataSource)
		{
			return Write(delegate(XmlWriter writer)
			{
				writer.WriteStartElement("Form");
				writer.WriteAttributeString("Name", Name);
				writer.WriteAttributeString("FullName", FullName);
				writer.WriteAttributeString("Width", Text(Size.Width));
				writer.WriteAttributeString("Height", Text(Size.Height));
				writer.WriteAttributeString("PreserveFormatting", Text(PreserveFormatting));
				writer.WriteAttributeString("DataUniqueID", DataUniqueID);
				// The WebLoaderEvent element is left out entirely until an Operation is set;
				// WsdlUrl alone is not enough.
				if (_WebLoaderEvent.Operation != null)
				{
					writer.WriteStartElement("WebLoaderEvent");
					writer.WriteAttributeString("WsdlUrl", _WebLoaderEvent.WsdlUrl);
					writer.WriteAttributeString("Operation", _WebLoaderEvent.Operation);
					foreach (WebLoaderParameterType parameter in _WebLoaderEvent.Parameters)
					{
						writer.WriteStartElement("Parameter");
						writer.WriteAttributeString("Type", parameter.ToString());
						writer.WriteEndElement();
					}
					writer.WriteEndElement();
				}
				foreach (Component component in _Components)
				{
					component.Write(writer, dataSource);
				}
				writer.WriteEndElement();
			});
		}

		/// <summary>
		/// Only components with a DataField appear. With a null dataSource, each Value is written
		/// as empty.
		/// </summary>
		public string SerializeDataSourceToSwfXml(object dataSource)
		{
			return Write(delegate(XmlWriter writer)
			{
				writer.WriteStartElement("Data");
				writer.WriteAttributeString("FormName", Name);
				writer.WriteAttributeString("DataUniqueID", DataUniqueID);
				foreach (Component component in _Components)
				{
					if (component.DataField != null)
					{
						writer.WriteStartElement("Component");
						writer.WriteAttributeString("Name", component.Name);
						writer.WriteAttributeString("Value", Component.Value(dataSource, component.DataField));
						writer.WriteEndElement();
					}
				}
				writer.WriteEndElement();
			});
		}

		/// <summary>
		/// The writer is disposed before the StringWriter is read, which flushes all buffered
		/// output. Without the declaration, the string starts directly at the root element.
		/// </summary>
		private static string Write(Action<XmlWriter> write)
		{
			StringWriter text = new StringWriter(CultureInfo.InvariantCulture);
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.OmitXmlDeclaration = true;
			settings.Indent = true;
			using (XmlWriter writer = XmlWriter.Create(text, settings))
			{
				write(writer);
			}
			return text.ToString();
		}

		/// <summary>
		/// Gives the SWF text of a value: true becomes "true", 8 December 1948 becomes
		/// "1948-12-08", numbers use invariant formatting, and null gives an empty string.
		/// </summary>
		internal static string Text(object value)
		{
			if (value is bool)
			{
				return XmlConvert.ToString((bool)value);
			}
			if (value is DateTime)
			{
				return ((DateTime)value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
			}
			return Convert.ToString(value, CultureInfo.InvariantCulture);
		}
	}

	/// <summary>One control of a form, with its bounds, its data binding and its other properties.</summary>
	internal class Component
	{
		internal readonly string Name;
		internal readonly string Type;
		internal readonly string DataField;
		internal readonly Rectangle Bounds;
		internal readonly OrderedDictionary Properties = new OrderedDictionary();

		internal Component(XmlElement element)
		{
			Name = element.GetAttribute("Name");
			Type = element.GetAttribute("Type");
			// HasAttribute tells a missing DataField (null, unbound) from DataField="" (empty but
			// still bound).
			DataField = element.HasAttribute("DataField") ? element.GetAttribute("DataField") : null;
			Bounds = new Rectangle(Form.Number(element, "Left"), Form.Number(element, "Top"),
				Form.Number(element, "Width"), Form.Number(element, "Height"));
			// The name, type, binding and four bounds attributes are taken out. Every other
			// attribute is kept as a string property, in document order.
			foreach (XmlAttribute attribute in element.Attributes)
			{
				switch (attribute.Name)
				{
					case "Name": case "Type": case "DataField": case "Left": case "Top": case "Width": case "Height":
						break;
					default:
						Properties[attribute.Name] = attribute.Value;
						break;
				}
			}
			// The Item children become a list under "Items" and replace an Items attribute read
			// above.
			XmlNodeList items = element.SelectNodes("Item");
			if (items.Count > 0)
			{
				ArrayList list = new ArrayList();
				foreach (XmlElement item in items)
				{
					list.Add(item.InnerText);
				}
				Properties["Items"] = list;
			}
		}

		/// <summary>The text of the dataSource property named dataField; empty when there is none.</summary>
		internal static string Value(object dataSource, string dataField)
		{
			// The property is looked up on the runtime type by exact name. A null dataSource or an
			// unknown name gives an empty string.
			PropertyInfo property = dataSource == null ? null : dataSource.GetType().GetProperty(dataField);
			return property == null ? string.Empty : Form.Text(property.GetValue(dataSource, null));
		}

		internal void Write(XmlWriter writer, object dataSource)
		{
			writer.WriteStartElement("Component");
			writer.WriteAttributeString("Name", Name);
			writer.WriteAttributeString("Type", Type);
			writer.WriteAttributeString("Left", Form.Text(Bounds.Left));
			writer.WriteAttributeString("Top", Form.Text(Bounds.Top));
			writer.WriteAttributeString("Width", Form.Text(Bounds.Width));
			writer.WriteAttributeString("Height", Form.Text(Bounds.Height));
			if (DataField != null)
			{
				writer.WriteAttributeString("DataField", DataField);
			}
			// If several properties hold collections, only the last one's entries are written as
			// Item elements, and its key is not written.
			ICollection list = null;
			foreach (DictionaryEntry property in Properties)
			{
				if (property.Value is ICollection)
				{
					list = (ICollection)property.Value;
				}
				else
				{
					// Keys come from attribute names or from SetComponentValue and are written as
					// attributes in dictionary order.
					writer.WriteAttributeString((string)property.Key, Form.Text(property.Value));
				}
			}
			if (dataSource != null && DataField != null)
			{
				writer.WriteAttributeString("Value", Value(dataSource, DataField));
			}
			// Item children are written only after all attributes, because XmlWriter accepts
			// attributes only before element content.
			if (list != null)
			{
				foreach (object item in list)
				{
					writer.WriteElementString("Item", Form.Text(item));
				}
			}
			writer.WriteEndElement();
		}
	}
}
