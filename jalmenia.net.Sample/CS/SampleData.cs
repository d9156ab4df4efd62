/*
 * Loads employees from an XML file into a table keyed by EmployeeID and looks them up by that id;
 * each ReadEmployees call adds to the same table.
 */
using System;
using System.Collections;
using System.Xml;
using System.ComponentModel;

namespace jalmenia.net.Sample
{
	public class SampleData: IDisposable
	{

		#region Private members

		private bool _Disposing;
		private System.Collections.Hashtable _Employees;
		#endregion

		#region Properties

		[Description("Gets a value for Employees.")]
		[Browsable(true)]
		public System.Collections.Hashtable Employees
		{
			get { return _Employees; }
		}

		#endregion

		#region Constructor and Destructor
		public SampleData()
		{
			_Employees = new Hashtable();
		}

		~SampleData()
		{
			Dispose(true);
		}

		#endregion

		#region Public methods

		public Employee GetEmployee(int employeeID)
		{
			if (_Employees != null)
			{
				// The int key is boxed and matches the boxed EmployeeID stored by ReadEmployees;
				// an unknown id gives null.
				return _Employees[employeeID] as Employee;
			}
			return null;
		}

		public void ReadEmployees(string xmlFileName)
		{
			try
			{
				XmlDocument doc = new XmlDocument();
				// With no resolver, external DTDs and entities are not fetched while loading.
				doc.XmlResolver = null;
				doc.Load(xmlFileName);

                XmlNodeList nodeList = doc.SelectNodes("//Employee");

				for (int i = 0; i < nodeList.Count; i++)
				{
					XmlNode node = nodeList[i];
					
					Employee item = Employee.EmployeeFromXmlNode(node);
					
					if (item != null)
					{
						// Add throws on a duplicate EmployeeID, including one from an earlier
						// call. The empty catch below then ends the loop, and the employees
						// already added stay in the table.
						_Employees.Add(item.EmployeeID, item);
					}
				}
			}
			catch (Exception)
			{
			}


		}

		#endregion



		#region IDisposable implementation
		protected virtual void Dispose(bool disposing)
		{
			if (disposing && !_Disposing)
			{
				_Disposing = true;
			}
		}

		public virtual void Dispose()
		{
			Dispose(true);
		}
		#endregion
	}
}
