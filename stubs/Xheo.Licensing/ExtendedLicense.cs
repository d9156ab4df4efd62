// Stand-in for Xheo.Licensing (a commercial licensing library that no registry serves): only the licence
// fields the About box reads. It issues no licence; a module's own licence provider creates one or refuses.
using System.ComponentModel;

namespace Xheo.Licensing
{
	public class ExtendedLicense : License
	{
		private readonly string _LicenseKey;

		public ExtendedLicense(string licenseKey, string user, string organization, string serialNumber, bool isTrial)
		{
			_LicenseKey = licenseKey;
			User = user;
			Organization = organization;
			SerialNumber = serialNumber;
			IsTrial = isTrial;
		}

		public override string LicenseKey { get { return _LicenseKey; } }
		public string User { get; private set; }
		public string Organization { get; private set; }
		public string SerialNumber { get; private set; }
		public bool IsTrial { get; private set; }

		public override void Dispose()
		{
		}
	}
}
