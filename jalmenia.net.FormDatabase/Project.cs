using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace jalmenia.net.FormDatabase
{
	/// <summary>
	/// A group or form: something with a Name that a NamedCollection links to the next one.
	/// </summary>
	public abstract class NamedItem
	{
		internal NamedItem NextItem;

		public string Name { get; internal set; }
	}

	/// <summary>
	/// The groups or forms of one level, linked through Next in their order.
	/// </summary>
	public class NamedCollection<T> where T : NamedItem
	{
		private readonly List<T> _Items = new List<T>();

		/// <summary>The first item, or null when there is none.</summary>
		public T First
		{
			get { return _Items.Count > 0 ? _Items[0] : null; }
		}

		internal IEnumerable<T> Items
		{
			get { return _Items; }
		}

		internal void Add(T item)
		{
			_Items.Add(item);
			Relink();
		}

		/// <summary>Orders the items by Name and links them again in that order.</summary>
		public void Sort()
		{
			_Items.Sort(delegate(T a, T b) { return string.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase); });
			Relink();
		}

		private void Relink()
		{
			for (int i = 0; i < _Items.Count; i++)
			{
				_Items[i].NextItem = i + 1 < _Items.Count ? _Items[i + 1] : null;
			}
		}
	}

	public class Group : NamedItem, IGroup
	{
		private readonly NamedCollection<Form> _Forms = new NamedCollection<Form>();

		public NamedCollection<Form> Forms { get { return _Forms; } }
		public IGroup Next { get { return NextItem as IGroup; } }
	}

	/// <summary>
	/// A project loaded from the project file N.xml: &lt;Project Name&gt; holding &lt;Group Name&gt; and
	/// &lt;Form Name Width Height WebLoaderEnabled&gt; elements; a Form inside a Form is a child form, and
	/// each form holds &lt;Component Name Type Left Top Width Height [DataField] [properties]&gt; elements
	/// with optional &lt;Item&gt; children.
	/// </summary>
	public class Project : IProject
	{
		private readonly NamedCollection<Group> _Groups = new NamedCollection<Group>();
		private readonly NamedCollection<Form> _Forms = new NamedCollection<Form>();

		public string Name { get; private set; }
		public NamedCollection<Group> Groups { get { return _Groups; } }
		public NamedCollection<Form> Forms { get { return _Forms; } }

		/// <summary>
		/// Loads the project named projectName from the file projectName.xml in folder; null when
		/// there is no such file.
		/// </summary>
		public static Project Load(string folder, string projectName)
		{
			if (string.IsNullOrEmpty(projectName) || Path.GetFileName(projectName) != projectName)
			{
				return null;
			}
			string fileName = Path.Combine(folder, projectName + ".xml");
			if (!File.Exists(fileName))
			{
				return null;
			}
			XmlDocument document = new XmlDocument();
			document.XmlResolver = null;
			document.Load(fileName);

			Project project = new Project();
			project.Name = document.DocumentElement.GetAttribute("Name");
			foreach (XmlElement element in document.DocumentElement.SelectNodes("Group"))
			{
				Group group = new Group();
				group.Name = element.GetAttribute("Name");
				LoadForms(element, group.Forms, group.Name);
				project._Groups.Add(group);
			}
			LoadForms(document.DocumentElement, project._Forms, null);
			return project;
		}

		private static void LoadForms(XmlElement parent, NamedCollection<Form> forms, string parentFullName)
		{
			foreach (XmlElement element in parent.SelectNodes("Form"))
			{
				Form form = new Form(element, parentFullName);
				LoadForms(element, form.ChildForms, form.FullName);
				forms.Add(form);
			}
		}

		public IForm GetForm(string name)
		{
			foreach (Group group in _Groups.Items)
			{
				IForm form = FindForm(group.Forms, name);
				if (form != null)
				{
					return form;
				}
			}
			return FindForm(_Forms, name);
		}

		private static IForm FindForm(NamedCollection<Form> forms, string name)
		{
			foreach (Form form in forms.Items)
			{
				if (form.Name == name || form.FullName == name)
				{
					return form;
				}
				IForm child = FindForm(form.ChildForms, name);
				if (child != null)
				{
					return child;
				}
			}
			return null;
		}

		public void Dispose()
		{
		}
	}
}
