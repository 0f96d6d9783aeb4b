using System;
using System.Collections;

namespace DataDynamics.ActiveReports.Converter
{
	/// <summary>
	/// The loader's serialization manager. A session is open from Start until Terminate; Terminate ends it
	/// and hands the errors the session gathered to the caller's list, when one is given.
	/// </summary>
	public class DesignerSerializationManager : System.ComponentModel.Design.Serialization.DesignerSerializationManager
	{
		private IDisposable session;

		public DesignerSerializationManager(IServiceProvider provider) : base(provider) { }

		public void Start()
		{
			if (session == null)
				session = CreateSession();
		}

		public void Terminate(IList errors)
		{
			if (session == null)
				return;
			if (errors != null)
				foreach (object error in Errors)
					errors.Add(error);
			session.Dispose();
			session = null;
		}
	}
}
