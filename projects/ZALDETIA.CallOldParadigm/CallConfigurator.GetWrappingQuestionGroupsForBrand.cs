/*
 * Forwards brand-scoped lookups to a configurator and also routes PK update requests. The lookups
 * cover wrapping question groups, questions and answers, windowset, grille, mull and dimension
 * lists, and mull types. Each lookup builds a ConfiguratorStruct from the shared oCS and
 * m_bUseLatestPK fields for the GlobalConfigurator class, then retrieves an IConfiguratorNoDomain.
 * It calls SetupConfigurator with the brand before running the matching query, then releases the
 * configurator in a finally block unless ConfiguratorCachingEnabled is set.
 * GetAssessmentGridConfiguration and GetBrands use the RetrieveConfigurator overload that yields
 * both configurator kinds plus an AppDomain, and clean up with CleanupIfNeeded. The
 * UpdatePKToLatest and UpdatePKToCurrent overloads all funnel into one params-object overload and
 * differ only in defaults and in whether the latest PK is used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZALDETIA.CommonAppObject;
using TormeVex.NameValue;
using TormeVex.Utilities;
using ZALDETIA.Globals;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using Microsoft.Win32;

namespace ZALDETIA.CallOldParadigm
{
	public partial class CallConfigurator : IDisposable
	{
		/// <summary>
		/// Because retval is created before anything else and is replaced only after setup, the
		/// result is an empty list, never null, when RetrieveConfigurator gives back null.
		/// </summary>
		public NameGuidValueList GetWrappingQuestionGroupsForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			// The struct is derived from the oCS and m_bUseLatestPK fields, so which PK the lookup
			// reads depends on the values those fields hold at call time. Every lookup in this
			// file asks for the GlobalConfigurator class.
			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not implemented");
			}
			else
			{
				// The configurator is fetched outside the try, so a failure inside
				// RetrieveConfigurator never reaches the finally block below.
				c = RetrieveConfigurator(tempCS);

				try
				{
					// A null configurator skips both setup and query, and the method then returns
					// the empty list created above.
					if (c != null)
					{
						// Setup comes before the query so the configurator is bound to tempCS and
						// BrandID when it answers. The client is Guid.Empty, every flag is false,
						// the date is DateTime.MinValue and the remaining references are null.
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetWrappingQuestionGroupsForBrand(BrandID);
					}
				}
				finally
				{
					// With caching enabled, the configurator is left alive for later calls.
					// Otherwise it is released here, and because this sits in finally, the release
					// also happens when setup or the query throws. c can still be null at this
					// point if nothing was retrieved.
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// GroupID goes only to the query, while BrandID goes to both SetupConfigurator and the
		/// query, so the setup and the lookup agree on the brand.
		/// </summary>
		public NameGuidValueList GetWrappingQuestionsForBrand(Guid GroupID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not implemented");
			}
			else
			{
				// Same retrieve, setup, query and cleanup sequence as the group lookup; only the
				// query call and its extra GroupID argument differ.
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetWrappingQuestionsForBrand(GroupID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// WrappingQuestionID is passed through unchanged to the configurator's answer lookup, and
		/// the result defaults to an empty list when no configurator is available.
		/// </summary>
		public NameGuidValueList GetWrappingAnswersForBrand(Guid WrappingQuestionID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetWrappingAnswersForBrand(WrappingQuestionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Unlike the list lookups, the default here is null rather than an empty value. A caller
		/// therefore gets null both when no configurator was retrieved and when the configurator
		/// itself reports no group.
		/// </summary>
		public Guid? GetQuestionGroupForWrappingQuestion(Guid QuestionID, int BrandID)
		{
			Guid? retval = null;

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						// QuestionID and BrandID are forwarded in that order, matching the
						// configurator method's signature.
						retval = c.GetQuestionGroupForWrappingQuestion(QuestionID,
					BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Takes only the brand. The question list comes entirely from the configurator after it
		/// has been set up for BrandID.
		/// </summary>
		public NameGuidValueList GetWindowsetQuestionsForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetWindowsetQuestionsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// QuestionID is a Guid here, as in the wrapping and grille answer lookups, and is
		/// forwarded along with the brand.
		/// </summary>
		public NameGuidValueList GetWindowsetAnswersForBrand(Guid QuestionID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetWindowsetAnswersForBrand(QuestionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Follows the common pattern: an empty list when no configurator is available, otherwise
		/// whatever the configurator returns for the brand.
		/// </summary>
		public NameGuidValueList GetGrilleAppQuestionsForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetGrilleAppQuestionsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Pairs with GetGrilleAppQuestionsForBrand by taking a question id, and is forwarded with
		/// the brand unchanged.
		/// </summary>
		public NameGuidValueList GetGrilleAppAnswersForBrand(Guid QuestionID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetGrilleAppAnswersForBrand(QuestionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Returns a NameIDList rather than a NameGuidValueList. A fresh empty NameIDList is
		/// returned when nothing is retrieved.
		/// </summary>
		public NameIDList GetGrilleAppsForBrand(int BrandID)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetGrilleAppsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Same shape as GetGrilleAppsForBrand; only the configurator query differs.
		/// </summary>
		public NameIDList GetGrillePatternsForBrand(int BrandID)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetGrillePatternsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}


		/// <summary>
		/// Orientation is passed only to the query, not to SetupConfigurator, so the configurator
		/// is prepared identically whatever orientation is asked for.
		/// </summary>
		public NameIDList GetMullsForBrand(int BrandID, int Orientation)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetMullsForBrand(BrandID, Orientation);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Returns name/guid/value entries for the brand, or an empty list when no configurator is
		/// available.
		/// </summary>
		public NameGuidValueList GetMullValuesForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetMullValuesForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Brand-only lookup returning a NameIDList. Cleanup is skipped when caching is enabled, as
		/// everywhere in this file.
		/// </summary>
		public NameIDList GetMullExtensibleQuestionsForBrand(int BrandID)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetMullExtensibleQuestionsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// QuestionID is an int here, unlike the Guid question ids taken by the wrapping, windowset
		/// and grille answer lookups.
		/// </summary>
		public NameIDList GetMullExtensibleAnswersForBrand(int QuestionID, int BrandID)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetMullExtensibleAnswersForBrand(QuestionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// BrandID is used both to set up the configurator and as the query argument.
		/// </summary>
		public NameGuidValueList GetWindowDimensionsForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetWindowDimensionsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// WindowDimensionID is forwarded with the brand; the setup ignores it.
		/// </summary>
		public NameGuidValueList GetWindowDimensionAnswersForBrand(Guid WindowDimensionID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetWindowDimensionAnswersForBrand(WindowDimensionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Same pattern as GetWindowDimensionsForBrand, but it queries windowset dimensions
		/// instead.
		/// </summary>
		public NameGuidValueList GetWindowsetDimensionsForBrand(int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);

						retval = c.GetWindowsetDimensionsForBrand(BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// DimensionID is forwarded unchanged to the windowset dimension answer query.
		/// </summary>
		public NameGuidValueList GetWindowsetDimensionAnswersForBrand(Guid DimensionID, int BrandID)
		{
			NameGuidValueList retval = new NameGuidValueList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetWindowsetDimensionAnswersForBrand(DimensionID, BrandID);
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// BrandID reaches only SetupConfigurator, because GetMullTypes on the configurator takes
		/// no arguments. Any brand dependence of the result comes through the setup state.
		/// </summary>
		public NameIDList GetMullTypes(int BrandID)
		{
			NameIDList retval = new NameIDList();

			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			bool useAppDomainInterface = UseAppDomainInterface(tempCS);
			IConfiguratorNoDomain c = null;
			if (useAppDomainInterface)
			{
				throw new Exception("Not Implemented");
			}
			else
			{
				c = RetrieveConfigurator(tempCS);

				try
				{
					if (c != null)
					{
						SetupConfigurator(c, tempCS, Guid.Empty, false, false, false, false, DateTime.MinValue, BrandID, false, false, null, null, false);
						retval = c.GetMullTypes();
					}
				}
				finally
				{
					if (!ConfiguratorCachingEnabled)
					{
						Cleanup(c);
					}
				}
			}

			return retval;
		}

		/// <summary>
		/// Unlike the brand lookups, this sets up the configurator with the quote's client id from
		/// GetQuoteClientID and a brand of -1. The whole brands list is then handed to the query.
		/// retval starts as null, so null is returned if the query does not assign it.
		/// </summary>
		public System.Collections.Generic.List<CommonLibrary.AssessmentTQGridConfiguration> GetAssessmentGridConfiguration(System.Collections.Generic.List<int> brands)
		{
			List<CommonLibrary.AssessmentTQGridConfiguration> retval = null;

			Guid clientID = GetQuoteClientID();
			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);

			AppDomain outAppDomain;
			IConfigurator outAppDomainUser;
			IConfiguratorNoDomain outNoAppDomain;
			// This overload fills three outputs: a no-domain configurator, an app-domain
			// configurator and the AppDomain hosting it. The branch below picks the path by
			// whether the app-domain configurator is non-null.
			RetrieveConfigurator(tempCS, out outNoAppDomain, out outAppDomainUser, out outAppDomain);

			try
			{
				if (null != outAppDomainUser)
				{
					SetupConfigurator(outAppDomainUser, tempCS, clientID, false, false, false, false, DateTime.MinValue, -1, false, outAppDomain != null, null, null, false);
					outAppDomainUser.GetAssessmentGridConfigurationSerialized(brands.ToArray());
					throw new NotImplementedException("Touchquote for windows does not support app domains");
				}
				else
				{
					// The flag is set before SetupConfigurator so it is already in effect when
					// setup runs.
					outNoAppDomain.AllowChangeBrandOnEdit = true;
					SetupConfigurator(outNoAppDomain, tempCS, clientID, false, false, false, false, DateTime.MinValue, -1, false, false, null, null, false);
					retval = outNoAppDomain.GetAssessmentGridConfiguration(brands);
				}
			}
			finally
			{
				// All three retrieved objects are passed so the helper can release whichever ones
				// were actually created. Because this is in finally, it runs even if the query
				// throws.
				CleanupIfNeeded(outNoAppDomain, outAppDomainUser, outAppDomain);
			}

			return retval;
		}

		/// <summary>
		/// Setup uses the quote's client id and brand 0. With an app-domain configurator, the list
		/// is serialized, sent across, and the caller's own brands object is cleared and reloaded,
		/// so the passed-in instance changes in place. With a no-domain configurator, the reference
		/// is replaced by the returned list instead.
		/// </summary>
		public CommonLibrary.Brands.BrandList GetBrands(CommonLibrary.Brands.BrandList brands, bool allowPKModifications, bool allowNomenclatureBrands)
		{
			Guid clientID = GetQuoteClientID();
			TormeVex.ConfiguratorStruct tempCS = ObtainConfiguratorStruct(oCS, m_bUseLatestPK, TormeVex.ConfiguratorClasses.GlobalConfigurator);
			AppDomain outAppDomain;
			IConfigurator outAppDomainUser;
			IConfiguratorNoDomain outNoAppDomain;
			RetrieveConfigurator(tempCS, out outNoAppDomain, out outAppDomainUser, out outAppDomain);

			try
			{
				if (null != outAppDomainUser)
				{
					// The argument after the first false is outAppDomain != null, telling setup
					// whether the configurator lives in a separate AppDomain.
					SetupConfigurator(outAppDomainUser, tempCS, clientID, false, false, false, false, DateTime.MinValue, 0, false, outAppDomain != null, null, null, false);

					// Brands cross the AppDomain boundary only as strings, so the list is
					// serialized here and rebuilt from the returned string below.
					string serializedInput = brands.GetSerialization();
					string serializedOutput = outAppDomainUser.GetBrandsSerialized(serializedInput, allowPKModifications);
					// Clearing first keeps the old entries from being merged with those loaded
					// from serializedOutput.
					brands.Clear();
					brands.LoadSerialization(serializedOutput);
				}
				else
				{
					SetupConfigurator(outNoAppDomain, tempCS, clientID, false, false, false, false, DateTime.MinValue, 0, false, false, null, null, false);

					brands = outNoAppDomain.GetBrands(brands, allowPKModifications);
				}
				// This runs only when the branch completes, so a throwing query skips the state
				// update but still reaches cleanup.
				UpdateStateAfterConfigurator(outNoAppDomain, outAppDomainUser, false);
			}
			finally
			{
				CleanupIfNeeded(outNoAppDomain, outAppDomainUser, outAppDomain);
			}

			// Filtering happens after cleanup and only when nomenclature brands are not allowed.
			// The null check covers a configurator that returned null. For example, three brands
			// with one defining nomenclature leave two when allowNomenclatureBrands is false, and
			// all three remain when it is true.
			if (null != brands && true != allowNomenclatureBrands)
			{
				brands.RemoveAll(x => x.DefinesNomenclature);
			}

			return brands;
		}

		/// <summary>
		/// Shortest overload: it passes no transformation list and an empty, non-null rule list,
		/// which the main overload's documentation treats differently from null. forCopy is false,
		/// and the conformance results are discarded.
		/// </summary>
		public bool UpdatePKToLatest(ref TormeVex.Quotation.clsLineItemMaster oIM, ref string ChangesXML, bool KeepPrices, bool KeepCustomerPrices, bool IgnoreChangedPKData, bool bIgnoreOtherConfigTypes,
			int overriddenMinorLineNumber)
		{
			return UpdatePKToLatest(ref oIM, ref ChangesXML, KeepPrices, KeepCustomerPrices, IgnoreChangedPKData, bIgnoreOtherConfigTypes, overriddenMinorLineNumber, null, 
				new CommonLibrary.PKConformanceRules.PKConformanceRuleList(),
				out CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRuleResults, false);
		}

		/// <summary>
		/// Uses the m_bUseLatestPK field to pick the PK and never requests the nomenclature PK
		/// test, so the serialized test data is thrown away.
		/// </summary>
		public bool UpdatePKToLatest(ref TormeVex.Quotation.clsLineItemMaster oIM, ref string ChangesXML, bool KeepPrices, bool KeepCustomerPrices, bool IgnoreChangedPKData, bool bIgnoreOtherConfigTypes,
			int overriddenMinorLineNumber, CommonLibrary.Brands.TransformationPKInfoList transformationPKInfoList, 
			CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRulesToRun,
			out CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRuleResults, bool forCopy)
		{
			return UpdatePKToLatest(ref oIM, ref ChangesXML, KeepPrices, KeepCustomerPrices, IgnoreChangedPKData, bIgnoreOtherConfigTypes, overriddenMinorLineNumber, transformationPKInfoList,
				conformanceRulesToRun, out conformanceRuleResults, forCopy, false, out string serializedNomenclaturePKTestData, m_bUseLatestPK);
		}

		/// <summary>
		/// Same arguments as the overload above, but useLatestPK is forced to false, so the update
		/// targets the current PK whatever m_bUseLatestPK holds.
		/// </summary>
		public bool UpdatePKToCurrent(ref TormeVex.Quotation.clsLineItemMaster oIM, ref string ChangesXML, bool KeepPrices, bool KeepCustomerPrices, bool IgnoreChangedPKData, bool bIgnoreOtherConfigTypes,
			int overriddenMinorLineNumber, CommonLibrary.Brands.TransformationPKInfoList transformationPKInfoList,
			CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRulesToRun,
			out CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRuleResults, bool forCopy)
		{
			return UpdatePKToLatest(ref oIM, ref ChangesXML, KeepPrices, KeepCustomerPrices, IgnoreChangedPKData, bIgnoreOtherConfigTypes, overriddenMinorLineNumber, transformationPKInfoList,
				conformanceRulesToRun, out conformanceRuleResults, forCopy, false, out string serializedNomenclaturePKTestData,false);
		}

		/// <summary>
		/// Updates the PK to the latest PK omdoels
		/// </summary>
		/// <param name="oIM">clsLineItemMaster Object</param>
		/// <param name="ChangesXML">string of change log</param>
		/// <param name="KeepPrices">Boolean variable to keep prices</param>
		/// <param name="KeepCustomerPrices">Boolean variable to keep Customer Prices</param>
		/// <param name="IgnoreChangedPKData">Boolean variable to ignore any changed PK Data</param>
		/// <param name="bIgnoreOtherConfigTypes">Boolean variable to ignore other configuration types</param>
		/// <param name="overriddenMinorLineNumber"></param>
		/// <param name="transformationPKInfoList">List of PK info (PK, pk version and modeldescriptor) that the new PK must use for QC after remount</param>
		/// <param name="conformanceRulesToRun">Rules for PKC to run after auto-remount, they are part of the full setup returned by
		/// GetTransformationPKInfoList.  If passed as null, they will run all rules (if any).
		/// However, if passed as not null, NO rules will run if PK version differs.</param>
		/// <param name="conformanceRuleResults">The results of running the rules listed in conformanceRulesToRun</param>
		/// <param name="forCopy">whether this remount is for a copy function or auto-remount</param>
		/// <param name="runNomenclaturePKTest">Run "nomenclature PK does not differ beyond nomenclature changes" Windows Client only PKC test.
		/// Note that if TQ.exe mid-version differs from the TQ.exe version in which the TQ website was built, nomenclature PK test data will not be available
		/// and thus in some cases this test will produce false positives.</param>
		/// <param name="nomenclaturePKTestData">serialized data for nomenclature PK test to be run later if the quote is saved (TQW only)</param>
		/// <param name="useLatestPK">true to use the latest PK, false to use current PK</param>
		/// <returns>Whether remounted the line item </returns>
		private bool UpdatePKToLatest(
			ref TormeVex.Quotation.clsLineItemMaster oIM,
			ref string ChangesXML,
			bool KeepPrices,
			bool KeepCustomerPrices,
			bool IgnoreChangedPKData,
			bool bIgnoreOtherConfigTypes,
			int overriddenMinorLineNumber,
			CommonLibrary.Brands.TransformationPKInfoList transformationPKInfoList,
			CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRulesToRun,
			out CommonLibrary.PKConformanceRules.PKConformanceRuleList conformanceRuleResults,
			bool forCopy, bool runNomenclaturePKTest, out string serializedNomenclaturePKTestData
			, bool useLatestPK)
		{
			// ref and out parameters cannot live in an object, so the inputs are copied into a
			// params object here and the outputs are copied back after the call.
			var mainParams = new CallConfiguratorUpdatePKToLatestParams
			{
				LineItemMaster = oIM,
				ChangesXml = ChangesXML,
				KeepPrices = KeepPrices,
				KeepCustomerPrices = KeepCustomerPrices,
				IgnoreChangedPKData = IgnoreChangedPKData,
				IgnoreOtherConfigTypes = bIgnoreOtherConfigTypes,
				OverriddenMinorLineNumber = overriddenMinorLineNumber,
				TransformationPKInfoList = transformationPKInfoList,
				ConformanceRulesToRun = conformanceRulesToRun,
				ForCopy = forCopy,
				RunNomenclaturePKTest = runNomenclaturePKTest
			};

			// The params overload receives useLatestPK explicitly, so the caller's choice
			// overrides the field.
			var retval = UpdatePKToLatest(mainParams,useLatestPK);

			// Copying back is what makes the ref parameters work: whatever the call left in
			// LineItemMaster and ChangesXml becomes the caller's values.
			oIM = mainParams.LineItemMaster;
			ChangesXML = mainParams.ChangesXml;
			// Both out parameters are assigned from the params object on every normal return, as
			// C# requires.
			conformanceRuleResults = mainParams.ConformanceRuleResults;
			serializedNomenclaturePKTestData = mainParams.SerializedNomenclaturePKTestData;

			return retval;
		}

		/// <summary>
		/// For callers that build the params object themselves and read results from it afterwards.
		/// The PK choice comes from m_bUseLatestPK.
		/// </summary>
		public bool UpdatePKToLatest(CallConfiguratorUpdatePKToLatestParams mainParams)
		{
			return UpdatePKToLatest(mainParams, m_bUseLatestPK);
		}
	}
}
