using System;
using System.Drawing;

namespace jalmenia.net.FormDatabase
{
	/// <summary>
	/// A form database: groups of forms and forms of its own, loaded from a project file.
	/// </summary>
	public interface IProject : IDisposable
	{
		string Name { get; }
		NamedCollection<Group> Groups { get; }
		NamedCollection<Form> Forms { get; }
		/// <summary>The form whose Name or FullName equals name, at any depth, else null.</summary>
		IForm GetForm(string name);
	}

	public interface IGroup
	{
		string Name { get; }
		NamedCollection<Form> Forms { get; }
		IGroup Next { get; }
	}

	public interface IForm
	{
		string Name { get; }
		string FullName { get; }
		Size Size { get; }
		bool WebLoaderEnabled { get; }
		NamedCollection<Form> ChildForms { get; }
		IForm Next { get; }
		bool PreserveFormatting { get; set; }
		string DataUniqueID { get; set; }
		WebLoader.WebLoaderEvent WebLoaderEvent { get; }
		void SetComponentValue(string componentName, string propertyName, object value);
		string SerializeToSwfXml(object dataSource);
		string SerializeDataSourceToSwfXml(object dataSource);
	}

	/// <summary>What the viewer sends as one parameter of a WebLoaderEvent call.</summary>
	public enum WebLoaderParameterType
	{
		DatabaseName,
		FormName,
		DataUniqueID,
		Constant,
		Form,
		Component
	}
}
