/*
 * Gathers everything known about one error into a single object that the contact, environment and
 * report views read from. The exception collection and the assembly information are created with
 * the instance and exposed read-only. The general, environment and configuration parts start null
 * and must be assigned before a view dereferences them.
 */
namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// This class represents the error information of a given error.
	/// </summary>
	internal class ErrorInformation
	{
		// Constructor
		public ErrorInformation()
		{
		}

		#region Fields
		/// <summary>
		/// Created eagerly, so callers can add items without a null check.
		/// </summary>
		private ExceptionErrorInformationCollection m_oExceptionErrorInformations = new ExceptionErrorInformationCollection();
		private GeneralErrorInformation m_oGeneralErrorInformation;
		private AssemblyErrorInformation m_oAssemblyErrorInformations = new AssemblyErrorInformation();
		private EnvironmentErrorInformation m_oEnvironmentErrorInformation;
		private ErrorConfig m_oErrorConfigSettings;
		#endregion

		#region Properties
		public ExceptionErrorInformationCollection ExceptionErrorInformations
		{
			get{return m_oExceptionErrorInformations;}
		}
		public GeneralErrorInformation GeneralErrorInformation
		{
			get{return m_oGeneralErrorInformation;}
			set{m_oGeneralErrorInformation = value;}
		}
		public AssemblyErrorInformation AssemblyErrorInformations
		{
			get{return m_oAssemblyErrorInformations;}
		}
		public EnvironmentErrorInformation EnvironmentErrorInformation
		{
			get{return m_oEnvironmentErrorInformation;}
			set{m_oEnvironmentErrorInformation = value;}
		}
		public ErrorConfig ErrorConfigSettings
		{
			get{return m_oErrorConfigSettings;}
			set{m_oErrorConfigSettings = value;}
		}
		#endregion
	}
}
