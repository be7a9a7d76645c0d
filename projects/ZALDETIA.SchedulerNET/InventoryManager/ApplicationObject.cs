/*
 * Builds the application's business logic object at run time. Initialize loads the configuration,
 * then creates the object by reflection from the assembly and class names that the configuration
 * holds. It then passes the object the configured connection strings and databases, together with
 * the scheduler configuration. Both properties return null until Initialize has run.
 */
using System;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
	public class ApplicationObject
	{
		private IBusinessLogic		m_oBusinessLogic;
		private ApplicationConfiguration	m_oAppConfig;

		public ApplicationObject()
		{

		}

		public void Initialize( SchedulerConfiguration oSchedulerConfig )
		{
			m_oAppConfig = new ApplicationConfiguration();			
			m_oAppConfig.Initialize();

			// The configuration must be initialized first, because it supplies the assembly and
			// class names used here.
			m_oBusinessLogic = CreateBusinessLogicObject( 
				m_oAppConfig.BusinessLogicAssembly,
				m_oAppConfig.BusinessLogicClass );
	
			m_oBusinessLogic.Initialize(
				m_oAppConfig.SqlServerConnectionString,
				m_oAppConfig.SchedulerConnectionString,
				m_oAppConfig.SchedulerDatabase,
				m_oAppConfig.BraberenConnectionString,
				m_oAppConfig.BraberenDatabase,
				TransactionSources.None,
				oSchedulerConfig
				);
		}
		
		/// <summary>
		/// Gets the BusinessLogicObject
		/// </summary>
		public IBusinessLogic BusinessLogic
		{
			get { return m_oBusinessLogic; }
		}
		
		/// <summary>
		/// Gets the AppConfig
		/// </summary>
		public ApplicationConfiguration AppConfig
		{
			get { return m_oAppConfig; }
		}

		private IBusinessLogic CreateBusinessLogicObject( string AssemblyName, string ClassName )
		{
			IBusinessLogic oBusinessLogicObject=null;				
			System.Reflection.Assembly oAssembly=null;

			// load the Assembly
			oAssembly = System.Reflection.Assembly.Load( AssemblyName );

			// create the BusinessLogic object 
			if ( oAssembly != null )
			{
				// The class name is matched ignoring case. A type that does not implement
				// IBusinessLogic makes the cast throw InvalidCastException, while a class that is
				// not found yields null and the exception below.
				oBusinessLogicObject = (IBusinessLogic) oAssembly.CreateInstance(ClassName, true);

				if (oBusinessLogicObject == null)
				{
					throw new System.ApplicationException("Could not create IBusinessLogic object " + AssemblyName + "." + ClassName);
				}
			}
			return oBusinessLogicObject;
		}
	}
}
