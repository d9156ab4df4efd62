using System.Collections.Generic;

namespace jalmenia.net.FormDatabase.WebLoader
{
	/// <summary>
	/// The web service call the Flash viewer makes when the form's data is needed: the operation at
	/// WsdlUrl, called with the parameters in the order they were added.
	/// </summary>
	public class WebLoaderEvent
	{
		private readonly List<WebLoaderParameterType> _Parameters = new List<WebLoaderParameterType>();

		public string WsdlUrl { get; set; }
		public string Operation { get; set; }
		internal IList<WebLoaderParameterType> Parameters { get { return _Parameters; } }

		public void ClearParameters()
		{
			_Parameters.Clear();
		}

		public void AddParameter(WebLoaderParameterType parameterType)
		{
			_Parameters.Add(parameterType);
		}
	}
}
