/*
 * Builds employee records from the attributes of an XML element and exposes them as properties,
 * most of them settable. The constructor is private, so the static factory EmployeeFromXmlNode is
 * the only way to create an instance. On its first call it builds a shared table from attribute
 * names to switch cases. It then walks each attribute of the node, converting the id with
 * int.Parse, the dates with the invariant DateTime converter and the Photo attribute from Base64
 * into an Image. Dispose releases that Image once, guarded by a flag.
 */
using System;
using System.Collections;
using System.Xml;
using System.Drawing;
using System.ComponentModel;
using System.IO;

namespace jalmenia.net.Sample
{
	public class Employee: IDisposable
	{

		#region Private members

		/// <summary>
		/// Set by the first Dispose(true), so later calls do not dispose the Image again.
		/// </summary>
		private bool _Disposing;
		private int _EmployeeID;
		private string _Language;
		private string _LastName;
		private string _FirstName;
		private string _Title;
		private string _TitleOfCourtesy;
		private string _Address;
		private string _City;
		private string _Region;
		private string _PostalCode;
		private string _Country;
		private string _HomePhone;
		private string _Extension;
		private string _Notes;
		private string _ReportsTo;
		private string _PhotoPath;
		private DateTime _BirthDate;
		private DateTime _HireDate;
		/// <summary>
		/// Decoded from the Photo attribute; stays null when that attribute is missing or cannot be
		/// decoded.
		/// </summary>
		private Image _Image;
		#endregion

		#region Properties
		[Browsable(true)]
		[Description("Gets a value for EmployeeID.")]
		public int EmployeeID
		{
			get { return _EmployeeID; }
		}

		public string FullName
		{
			// Joins first and last name with one space, e.g. FirstName "Ann" and LastName "Lee"
			// give "Ann Lee"; a null part formats as empty, leaving a leading or trailing space.
			get { return string.Format("{0} {1}", _FirstName, _LastName); }
		}

		[Description("Gets or Sets a value for Language.")]
		[Browsable(true)]
		public string Language
		{
			get { return _Language; }
			set { _Language = value; }
		}

		[Description("Gets or Sets a value for LastName.")]
		[Browsable(true)]
		public string LastName
		{
			get { return _LastName; }
			set { _LastName = value; }
		}

		[Description("Gets or Sets a value for FirstName.")]
		[Browsable(true)]
		public string FirstName
		{
			get { return _FirstName; }
			set { _FirstName = value; }
		}

		[Description("Gets or Sets a value for Title.")]
		[Browsable(true)]
		public string Title
		{
			get { return _Title; }
			set { _Title = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for TitleOfCourtesy.")]
		public string TitleOfCourtesy
		{
			get { return _TitleOfCourtesy; }
			set { _TitleOfCourtesy = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for Address.")]
		public string Address
		{
			get { return _Address; }
			set { _Address = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for City.")]
		public string City
		{
			get { return _City; }
			set { _City = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for Region.")]
		public string Region
		{
			get { return _Region; }
			set { _Region = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for PostalCode.")]
		public string PostalCode
		{
			get { return _PostalCode; }
			set { _PostalCode = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for Country.")]
		public string Country
		{
			get { return _Country; }
			set { _Country = value; }
		}

		[Description("Gets or Sets a value for HomePhone.")]
		[Browsable(true)]
		public string HomePhone
		{
			get { return _HomePhone; }
			set { _HomePhone = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for Extension.")]
		public string Extension
		{
			get { return _Extension; }
			set { _Extension = value; }
		}
		
		[Description("Gets or Sets a value for Notes.")]
		[Browsable(true)]
		public string Notes
		{
			get { return _Notes; }
			set { _Notes = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for ReportsTo.")]
		public string ReportsTo
		{
			get { return _ReportsTo; }
			set { _ReportsTo = value; }
		}

		[Description("Gets or Sets a value for PhotoPath.")]
		[Browsable(true)]
		public string PhotoPath
		{
			get { return _PhotoPath; }
			set { _PhotoPath = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for BirthDate.")]
		public DateTime BirthDate
		{
			get { return _BirthDate; }
			set { _BirthDate = value; }
		}

		[Browsable(true)]
		[Description("Gets or Sets a value for HireDate.")]
		public DateTime HireDate
		{
			get { return _HireDate; }
			set { _HireDate = value; }
		}

		[Browsable(true)]
		[Description("Gets a value for Image.")]
		public Image Image
		{
			get { return _Image; }
		}

		#endregion

		#region Constructor and Destructor

		/// <summary>
		/// Private, so instances come only from EmployeeFromXmlNode, which is also the only code
		/// that sets EmployeeID and Image.
		/// </summary>
		private Employee()
		{
		}

		~Employee()
		{
			Dispose(true);
		}

		#endregion

		#region Public methods
		/// <summary>
		/// Maps XML attribute names to the case numbers of the switch below; it is shared by all
		/// calls and built on the first one. Keys are compared case-sensitively, and each number
		/// here must match its case label.
		/// </summary>
		static Hashtable sqlToPropertyMapping;
		public static Employee EmployeeFromXmlNode(XmlNode xmlNode)
		{
			if (sqlToPropertyMapping == null)
			{
				// Capacity 38 with load factor 0.5, for the 18 entries added below.
				Hashtable ht = new Hashtable(38, 0.5f);

				ht.Add("EmployeeID", 0);
				ht.Add("LastName", 1);
				ht.Add("FirstName", 2);
				ht.Add("Title", 3);
				ht.Add("TitleOfCourtesy", 4);
				ht.Add("BirthDate", 5);
				ht.Add("HireDate", 6);
				ht.Add("Address", 7);
				ht.Add("City", 8);
				ht.Add("Region", 9);
				ht.Add("PostalCode", 10);
				ht.Add("Country", 11);
				ht.Add("HomePhone", 12);
				ht.Add("Extension", 13);
				ht.Add("Notes", 14);
				ht.Add("ReportsTo", 15);
				ht.Add("PhotoPath", 16);
				ht.Add("Photo", 17);

				sqlToPropertyMapping = ht;
			}

			// A null node yields null rather than an empty Employee.
			if (xmlNode != null)
			{
				DateTimeConverter dateTimeConverter = new DateTimeConverter();
				Employee item = new Employee();
				
				for (int i = 0; i < xmlNode.Attributes.Count; i++)
				{
					XmlAttribute attribute = xmlNode.Attributes[i];
					
					object index = sqlToPropertyMapping[attribute.Name];
					
					// Attributes whose names are not in the table are ignored. Fields with no
					// matching attribute keep their defaults: null strings, 0 for the id and
					// DateTime.MinValue for the dates.
					if (index == null)
					{
						continue;
					}

					switch ((int)index)
					{
						case 0:
						{
							// int.Parse throws on an empty or non-numeric value, and the exception
							// leaves this method without returning an item.
							item._EmployeeID = int.Parse(attribute.Value);
							break;
						}
						
						case 1:
						{
							item._LastName = attribute.Value;
							break;
						}

						case 2:
						{
							item._FirstName = attribute.Value;
							break;
						}

						case 3:
						{
							item._Title = attribute.Value;
							break;
						}

						case 4:
						{
							item._TitleOfCourtesy = attribute.Value;
							break;
						}

						case 5:
						{
							// Parses with the invariant culture, so the accepted text does not
							// depend on the current culture; an unparsable value throws out of the
							// method.
							item._BirthDate = (DateTime)dateTimeConverter.ConvertFromInvariantString(attribute.Value);
							break;
						}

						case 6:
						{
							item._HireDate = (DateTime)dateTimeConverter.ConvertFromInvariantString(attribute.Value);
							break;
						}

						case 7:
						{
							item._Address = attribute.Value;
							break;
						}

						case 8:
						{
							item._City = attribute.Value;
							break;
						}

						case 9:
						{
							item._Region = attribute.Value;
							break;
						}

						case 10:
						{
							item._PostalCode = attribute.Value;
							break;
						}

						case 11:
						{
							item._Country = attribute.Value;
							break;
						}

						case 12:
						{
							item._HomePhone = attribute.Value;
							break;
						}

						case 13:
						{
							item._Extension = attribute.Value;
							break;
						}

						case 14:
						{
							item._Notes = attribute.Value;
							break;
						}

						case 15:
						{
							item._ReportsTo = attribute.Value;
							break;
						}

						case 16:
						{
							item._PhotoPath = attribute.Value;
							break;
						}

						case 17:
						{
							try
							{
								// The value is Base64 image data. Bad Base64 or unreadable image
								// bytes are swallowed here, leaving Image null while the remaining
								// attributes still load.
								MemoryStream ms = new MemoryStream(Convert.FromBase64String(attribute.Value));
								item._Image = Image.FromStream(ms);
							}
							catch
							{
								// Ignore errors
							}
							break;
						}
					}

				}				
				return item;
			}
			return null;
		}
		#endregion


		#region IDisposable implementation
		/// <summary>
		/// Sets a flag and releases the Image read from the Photo attribute.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			// The flag makes repeated calls do nothing, and a false argument also does nothing.
			if (disposing && !_Disposing)
			{
				_Disposing = true;
				if (_Image != null)
				{
					_Image.Dispose();
				}
			}
		}

		public virtual void Dispose()
		{
			Dispose(true);
		}
		#endregion



	}
}
