/*
 * Static helpers that turn EDML models and scenes into runnable objects and store them in a
 * database. The CodeDom generators build override members for generated classes, and
 * GenerateTypeCastExpression, using GetTypeFromName and IsTypeParsable, decides how an untyped
 * value becomes a typed property. The compile routines pass generated source to a CodeDom
 * provider, which writes an assembly to the OutputAssembly path set by GenerateCompileParameters;
 * some overloads then create "EDMLClasses." plus the model ID from that assembly. The persistence
 * routines read and write the EDMLModels table through any IDbConnection, opening it when closed
 * and never closing it. Each definition is stored as plain text or gzip-compressed, depending on
 * whether ColumnExists finds a CompressedDefinition column.
 */
#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using WeltaRia;
using WeltaRia.PKLibrary;
using static WeltaRia.PKLibrary.SharedLibrary;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Scene;
using Microsoft.CSharp;
using Microsoft.VisualBasic;

#endregion

namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// A class that contains core routines to allow EDML modeling.
    /// </summary>
    public partial class CoreRoutines
	{
		#region Base Routines

		/// <summary>
		/// Gets the version of the EDML Core library.
		/// </summary>
		/// <returns>The current version of the EDML Core library.</returns>
		public static Version GetCoreVersion()
		{
			// Reads the version of the assembly that contains this code, not the version of the
			// host executable.
			return Assembly.GetExecutingAssembly().GetName().Version;
		}

		/// <summary>
		/// Get the ParadigmPlus application version.
		/// </summary>
		/// <returns>The current version of the ParadigmPlus application.</returns>
		public static string GetAppVersion()
		{
			// Reads a version file stored next to this assembly. Only its first line is returned
			// and later lines are ignored; a missing file gives the fixed text below rather than
			// an exception.
			string VersionFileName = "FENMERO_App.ver";
			string VersionLocalDrive;

			//Get Current Location of the executing Assembly
			string VersionCurrentLoc = Assembly.GetExecutingAssembly().Location;
			VersionCurrentLoc = Path.GetDirectoryName(VersionCurrentLoc);

			//Create Version File Name
			VersionLocalDrive = Path.Combine(VersionCurrentLoc, VersionFileName);

			//Open and Read Version File
			if (File.Exists(VersionLocalDrive))
			{
				// The reader is closed right after the single ReadLine. For an empty file ReadLine
				// returns null, and that null is returned as is.
				System.IO.StreamReader srVersionFile = new StreamReader(VersionLocalDrive);
				string VersionInfoLine = srVersionFile.ReadLine();
				srVersionFile.Close();
				return VersionInfoLine;
			}
			else
			{
				return "Info is Missing";
			}
		}

		/// <summary>
		/// Gets all of the standard type names.
		/// </summary>
		/// <returns>All of the standard type names</returns>
		public static string[] GetAllStandardTypeNames()
		{
			// Each of these three names resolves in GetTypeFromName. Single and Double also pass
			// IsTypeParsable, so GenerateTypeCastExpression emits Parse calls for them and a plain
			// cast for String.
			return new string[] { "String", "Single", "Double" };
		}

		/// <summary>
		/// Gets the corresponding type for the specified type name.
		/// </summary>
		/// <param name="TypeName">The name of the type to resolve.</param>
		/// <returns>The corresponding type for the specified name.</returns>
		public static Type GetTypeFromName(String TypeName)
		{
			// Matching is case-sensitive and only the listed spellings resolve: "Integer" gives
			// int, but "int" or "integer" gives null, while "Single", "single" and "float" all
			// give float. Any other name, including null, falls through to the null return, which
			// GenerateTypeCastExpression treats as an unknown type name.
			switch (TypeName)
			{
				case "String":
					return typeof (string);
				case "Integer":
					return typeof (int);
				case "Double":
					return typeof (double);
				case "Boolean":
					return typeof (bool);
				case "Object":
					return typeof (object);
				case "string":
					return typeof (string);
				case "double":
					return typeof (double);
				case "float":
					return typeof (float);
				case "single":
					return typeof (float);
				case "Single":
					return typeof (float);
				case "bool":
					return typeof (bool);
				case "object":
					return typeof (object);
			}
			return null;
		}

		/// <summary>
		/// Determines if the specified type name is parsable.
		/// </summary>
		/// <param name="TypeName">The name of the type to check.</param>
		/// <returns>True if the specified type is parsable, otherwise false.</returns>
		public static bool IsTypeParsable(String TypeName)
		{
			// Exactly five spellings count as parsable, all of them floating-point, and each also
			// resolves in GetTypeFromName. "String", "Integer" and "Boolean" return false, so
			// values of those types are cast rather than parsed.
			if ((TypeName == "single") || (TypeName == "Single") || (TypeName == "float") || (TypeName == "double") ||
			    (TypeName == "Double"))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Converts the specified expression to the given type.
		/// </summary>
		/// <param name="SourceValue">The source value being converted.</param>
		/// <param name="SourceType">The type to convert the source to.</param>
		/// <returns>The converted expression.</returns>
		public static CodeExpression GenerateTypeCastExpression(CodeExpression SourceValue, String SourceType)
		{
			// Resolving the name first lets the generated code reference a real Type where one is
			// known; otherwise the raw name is written into the code as a type reference.
			Type TargetType = GetTypeFromName(SourceType);
			// Parsable types are converted through their text: for "Double" the generated
			// expression is double.Parse(value.ToString()), so both a string such as "2.5" and a
			// boxed number convert.
			if (IsTypeParsable(SourceType))
			{
				if (TargetType != null)
				{
					return
						new
							CodeMethodInvokeExpression(
							new CodeTypeReferenceExpression(TargetType),
							"Parse", new CodeMethodInvokeExpression(SourceValue, "ToString"));
				}
				return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(SourceType), "Parse",
				                                      new CodeMethodInvokeExpression(SourceValue, "ToString"));
			}
			else
			{
				// A non-parsable name produces a direct cast: "String" yields (string)value. An
				// unresolved name such as "MyType" yields a cast to a type reference named MyType,
				// which compiles only if the generated source can see such a type.
				if (TargetType != null)
				{
					return new CodeCastExpression(new CodeTypeReference(TargetType), SourceValue);
				}
				return new CodeCastExpression(SourceType, SourceValue);
			}
		}

		#endregion

		#region Standalone Script Generators

		/// <summary>
		/// Generates the recalculate method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateRecalculateMethod()
		{
			// Builds a public override Recalculate that takes two AAdvacnedDrawingParametric
			// values and a RecalculationDirections value. Its body clears this.Components and then
			// calls base.Recalculate with the first argument, the instance itself in place of
			// LastRecalculationSource, and the direction. The base call therefore starts with an
			// empty Components collection.
			var cmm = new CodeMemberMethod();
			cmm.Name = "Recalculate";
			cmm.Attributes
				= MemberAttributes.Override | MemberAttributes.Public;
			cmm.Parameters.Add(new CodeParameterDeclarationExpression("AAdvacnedDrawingParametric",
			                                                          "RecalculationSource"));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression("AAdvacnedDrawingParametric",
			                                                          "LastRecalculationSource"));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression("RecalculationDirections",
			                                                          "RecalculationDirection"));
			cmm.Statements.Add(new CodeMethodInvokeExpression(
			                   	new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), "Components"), "Clear"));
			cmm.Statements.Add(new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "Recalculate",
			                                                  new CodeArgumentReferenceExpression("RecalculationSource"),
			                                                  new CodeThisReferenceExpression(),
			                                                  new CodeArgumentReferenceExpression("RecalculationDirection")));
			return cmm;
		}

		/// <summary>
		/// Generates the recalculate properties from components method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateRecalculatePropertiesFromComponentsMethod()
		{
			// Builds an override that only forwards to the base
			// RecalcuatePropertiesFromComponents. The name is spelled as shown and must match the
			// base member exactly for the generated override to compile.
			var cmm = new CodeMemberMethod();
			cmm.Name = "RecalcuatePropertiesFromComponents";
			cmm.Attributes
				= MemberAttributes.Override | MemberAttributes.Public;
			cmm.Statements.Add(new CodeMethodInvokeExpression(
			                   	new CodeBaseReferenceExpression(), "RecalcuatePropertiesFromComponents"));
			return cmm;
		}

		/// <summary>
		/// Generates the draw me layers method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateDrawMeLayersMethod()
		{
			// Builds only the signature: a public override returning ArrayList, with oALLayers
			// passed by reference. No statements are added here.
			var cmm = new CodeMemberMethod();
			cmm.Name = "DrawMeLayers";
			cmm.Attributes
				= MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference("ArrayList");
			var cpde = new CodeParameterDeclarationExpression("ArrayList", "oALLayers");
			cpde.Direction = FieldDirection.Ref;
			cmm.Parameters.Add(cpde);
			return cmm;
		}

		/// <summary>
		/// Generates the GetAllEDMLPropertyNames method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateGetAllEDMLPropertyNamesMethod()
		{
			// Builds only the signature: a public override with no parameters that returns
			// string[]. No statements are added here.
			var cmm = new CodeMemberMethod();
			cmm.Name = "GetAllEDMLPropertyNames";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (string[]));
			return cmm;
		}

		/// <summary>
		/// Generates the SetPropertyValue method.
		/// </summary>
		/// <param name="SourceProperties"></param>
		/// <returns></returns>
		public static CodeMemberMethod GenerateSetPropertyValueMethod(AProperty[] SourceProperties)
		{
			// Builds SetPropertyValue(string PropertyName, object PropertyValue), which returns
			// bool. Each property in SourceProperties adds one condition on
			// PropertyName.Equals(ID). Its assignment converts PropertyValue with
			// GenerateTypeCastExpression using that property's ValueType, so a "Double" property
			// gets a double.Parse of the value's text.
			var cmm = new CodeMemberMethod();
			cmm.Name = "SetPropertyValue";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (bool));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (string), "PropertyName"));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (object), "PropertyValue"));
			// All conditions go inside one try block. Its catch clause for Exception has no
			// statements, so a failed cast or Parse in the generated code is swallowed and
			// execution continues to the final return false.
			var cst = new CodeTryCatchFinallyStatement();
			// Conditions are emitted in array order. An empty array gives an empty try block and a
			// method that returns false.
			foreach (AProperty aproperty in SourceProperties)
			{
				var cas = new CodeAssignStatement();
				cas.Left = new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), aproperty.ID);
				cas.Right = GenerateTypeCastExpression(new CodeVariableReferenceExpression("PropertyValue"),
				                                       aproperty.ValueType);
				var ccs =
					new CodeConditionStatement(
						new CodeMethodInvokeExpression(
							new CodeMethodReferenceExpression(new CodeVariableReferenceExpression("PropertyName"),
							                                  "Equals"),
							new CodePrimitiveExpression(aproperty.ID)),
						cas,
						new CodeMethodReturnStatement(new CodePrimitiveExpression(true)));
				cst.TryStatements.Add(ccs);
			}
			cst.CatchClauses.Add(new CodeCatchClause("e", new CodeTypeReference(typeof (Exception))));
			cmm.Statements.Add(cst);
			cmm.Statements.Add(new CodeMethodReturnStatement(new CodePrimitiveExpression(false)));
			return cmm;
		}

		/// <summary>
		/// Generates the GetPropertyValue method.
		/// </summary>
		/// <param name="SourceProperties"></param>
		/// <returns></returns>
		public static CodeMemberMethod GenerateGetPropertyValueMethod(AProperty[] SourceProperties)
		{
			// Builds GetPropertyValue(string PropertyName), which returns string, with one if per
			// property in array order; each returns this.<ID>.ToString() when the name equals that
			// ID. string.Equals makes the match case-sensitive, and with duplicate IDs the first
			// match returns. A name that matches no property reaches the final return.
			var cmm = new CodeMemberMethod();
			cmm.Name = "GetPropertyValue";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (string));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (string), "PropertyName"));
			foreach (AProperty aproperty in SourceProperties)
			{
				var cmrs =
					new CodeMethodReturnStatement(
						new CodeMethodInvokeExpression(
							new CodePropertyReferenceExpression(new CodeThisReferenceExpression(), aproperty.ID),
							"ToString"));
				var ccs =
					new CodeConditionStatement(
						new CodeMethodInvokeExpression(
							new CodeMethodReferenceExpression(new CodeVariableReferenceExpression("PropertyName"),
							                                  "Equals"),
							new CodePrimitiveExpression(aproperty.ID)),
						cmrs);
				cmm.Statements.Add(ccs);
			}
			cmm.Statements.Add(new CodeMethodReturnStatement(new CodePrimitiveExpression("")));
			return cmm;
		}

		/// <summary>
		/// Generates the GetAllComponents method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateGetAllComponentsMethod()
		{
			// Builds only the signature: a public override taking a System.Drawing Matrix and
			// returning a List of WeltaRia.PKLibrary.IComponent. The full name avoids a clash with
			// System.ComponentModel.IComponent, which is also imported.
			var cmm = new CodeMemberMethod();
			cmm.Name = "GetAllComponents";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (List<WeltaRia.PKLibrary.IComponent>));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (Matrix), "SourceMatrix"));
			return cmm;
		}

		/// <summary>
		/// Generates the GetAllAnchorPoints method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateGetAllAnchorPointsMethod()
		{
			// Builds only the signature, which returns name and point pairs as
			// List<KeyValuePair<string, PointD>> for the given Matrix. GetAllConnectionPoints
			// below has the same shape under another name.
			var cmm = new CodeMemberMethod();
			cmm.Name = "GetAllAnchorPoints";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (List<KeyValuePair<string, PointD>>));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (Matrix), "SourceMatrix"));
			return cmm;
		}

		/// <summary>
		/// Generates the GetAllConnectionPoints method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateGetAllConnectionPointsMethod()
		{
			var cmm = new CodeMemberMethod();
			cmm.Name = "GetAllConnectionPoints";
			cmm.Attributes = MemberAttributes.Override | MemberAttributes.Public;
			cmm.ReturnType = new CodeTypeReference(typeof (List<KeyValuePair<string, PointD>>));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression(typeof (Matrix), "SourceMatrix"));
			return cmm;
		}

		/// <summary>
		/// Generates the translate override method.
		/// </summary>
		/// <returns></returns>
		public static CodeMemberMethod GenerateTranslateOverrideMethod()
		{
			// Builds an override that passes ReferencePoint and DestinationPoint straight to
			// base.Translate, in that order.
			var cmm = new CodeMemberMethod();
			cmm.Name = "Translate";
			cmm.Attributes
				= MemberAttributes.Override | MemberAttributes.Public;
			cmm.Parameters.Add(new CodeParameterDeclarationExpression("PointD", "ReferencePoint"));
			cmm.Parameters.Add(new CodeParameterDeclarationExpression("PointD", "DestinationPoint"));
			cmm.Statements.Add(new CodeMethodInvokeExpression(new CodeBaseReferenceExpression(), "Translate",
			                                                  new CodeArgumentReferenceExpression("ReferencePoint"),
			                                                  new CodeArgumentReferenceExpression("DestinationPoint")));
			return cmm;
		}

		#endregion

		#region EDMLCon Converter

		/// <summary>
		/// Gets the deepest child element in the specified element.
		/// </summary>
		/// <param name="SourceElement">The element to check.</param>
		/// <returns>The deepest child element.</returns>
		public static XmlElement GetDeepestChild(XmlElement SourceElement)
		{
			if ((SourceElement.ChildNodes.Count > 0) && (SourceElement.ChildNodes[0] is XmlElement))
			{
				// Only the first child is followed at each level, and it must be an element. A
				// text or comment node first, as in <a>text</a>, ends the descent at this element.
				return GetDeepestChild((XmlElement) SourceElement.ChildNodes[0]);
			} // End If
			else
			{
				return SourceElement;
			} // End If Else
		}

		/// <summary>
		/// Generates an array of prime containers from the specified drawing file path.
		/// </summary>
		/// <param name="DXFPath"></param>
		/// <returns></returns>
		public static ArrayList GeneratePrimeContainersFromDXF(string DXFPath)
		{
			// All DXF reading is delegated to DrawingHelpers. The returned ArrayList is the input
			// that GenerateEDMLComponentsFromPrimeContainers expects.
			return DrawingHelpers.LoadDXFToPrimeContainer(DXFPath);
		}

		/// <summary>
		/// Generates an array of EDML components from the specified prime containers.
		/// </summary>
		/// <param name="SourceContainers"></param>
		/// <returns></returns>
		public static AComponent[] GenerateEDMLComponentsFromPrimeContainers(ArrayList SourceContainers)
		{
			// Walks three levels, keeping the order in which items are met: containers, then their
			// layers, then each layer's drawing items. Items for which
			// AComponent.GetFromZALDETIAPrime returns null are dropped, so five items with one
			// null conversion give a four-element array, and an empty list gives an empty array.
			// The foreach casts each element of SourceContainers to PrimeContainer, so any other
			// element type throws InvalidCastException.
			List<AComponent> acRetVal = new List<AComponent>();
			foreach (ZALDETIA.Controls.RenderControl.Primes.PrimeContainer oPC in SourceContainers)
			{
				foreach (ZALDETIA.Controls.RenderControl.Primes.LayerContainer oLC in oPC.oLayers)
				{
					foreach (ZALDETIA.Controls.RenderControl.Primes.IDrawItems oAP in oLC.oPrimes)
					{
						AComponent oComp = AComponent.GetFromZALDETIAPrime(oAP);
						if (oComp != null)
						{
							acRetVal.Add(oComp);
						} // End If
					}
				}
			} // Next oPC
			return acRetVal.ToArray();
		} // End Function GenerateEDMLComponentsFromPrimeContainers

		#endregion

		#region Helper Routines

		/// <summary>
		/// Determines if the specified property name is used in the standard EDML property list. 
		/// This is primarily used to alert the user that adding a property name will overridde 
		/// a field on the EDML classes.
		/// </summary>
		/// <param name="SourcePropertyName">The property name to check.</param>
		/// <returns>True if the property name is used in the standard EDML property list, otherwise false.</returns>
		public static bool IsPropertyNameUsed(string SourcePropertyName)
		{
			// Case-sensitive match against four layout names: "Width" returns true, but "width"
			// returns false.
			switch (SourcePropertyName)
			{
				case "StartX":
					return true;
				case "StartY":
					return true;
				case "Width":
					return true;
				case "Height":
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Determines if the specified property name is used in the overridable EDML property list. 
		/// This is primarily used to alert the user that they cannot set the value for 
		/// the specified property name.
		/// </summary>
		/// <param name="SourcePropertyName">The property name to check.</param>
		/// <returns>True if the property name is used in the overridable EDML property list, otherwise false.</returns>
		public static bool IsPropertyNameOverridable(string SourcePropertyName)
		{
			// Uses the same four names and the same case rule as IsPropertyNameUsed, so the two
			// methods give the same answer for every input.
			switch (SourcePropertyName)
			{
				case "StartX":
					return true;
				case "StartY":
					return true;
				case "Width":
					return true;
				case "Height":
					return true;
				default:
					return false;
			}
		}

		public static Matrix InvertMatrix(Matrix SourceMatrix)
		{
			// Inverts a clone, so SourceMatrix keeps its values and the caller owns the new
			// Matrix.
			Matrix mRetVal = SourceMatrix.Clone();
			mRetVal.Invert();
			return mRetVal;
		}

		public static T[] ConvertBindingListToArray<T>(BindingList<T> SourceList)
		{
			// Copies items by index into a new array of the same length, keeping list order. An
			// empty list gives a zero-length array, and later changes to the list do not reach the
			// array.
			T[] aAry = new T[SourceList.Count];
			for (int n = 0; n < SourceList.Count; n++)
			{
				aAry[n] = (T) SourceList[n];
			}
			return aAry;
		}

		#endregion

		#region RunTime Plug-In Routines

		/// <summary>
		/// Generates the compiler parameters given the specified source assemblies and executable name.
		/// </summary>
		/// <param name="CompileLocation"></param>
		/// <returns></returns>
		public static CompilerParameters GenerateCompileParameters(string CompileLocation)
		{
			// The assembly is written to CompileLocation rather than kept in memory. The
			// CompileEDMLModel overloads rely on this because they load it with Assembly.LoadFile
			// from OutputAssembly, and LoadFile needs an absolute file path.
			CompilerParameters cp = new CompilerParameters();
			string sApplicationFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

			cp.GenerateInMemory = false;
			cp.GenerateExecutable = false;

			cp.WarningLevel = 1; //Maximum;
			cp.OutputAssembly = CompileLocation;
			cp.IncludeDebugInformation = true;

			// The last three references are relative paths, so they resolve against the directory
			// the compiler runs in. CompileScene and CompileModel arrange this by switching the
			// current directory to Application.StartupPath around the compile.
			cp.ReferencedAssemblies.Add("System.dll");
			cp.ReferencedAssemblies.Add("System.Data.dll");
			cp.ReferencedAssemblies.Add("System.Drawing.dll");
			cp.ReferencedAssemblies.Add("System.Xml.dll");
			cp.ReferencedAssemblies.Add("EDMLLibraries.PK1.dll");
			cp.ReferencedAssemblies.Add("EDMLLibraries.PK3.dll");
			cp.ReferencedAssemblies.Add(".\\Configurators\\PP\\PP1\\Interface.dll");
			// ESSENTIAL TO MAKE SURE THIS ASSEMBLY EXISTS!
			return cp;
		}

		public static AEDMLElement CompileEDMLModel(string sVBScript, string ModelID,
		                                            CompilerParameters SourceCompileParameters,
		                                            out CompilerResults Results)
		{
			// Results always receives the compiler output, so the caller can read the errors when
			// null is returned.
			AEDMLElement aRetVal = null;
			Results = null;
			CSharpCodeProvider cscp = new CSharpCodeProvider();
			CompilerResults cr = cscp.CompileAssemblyFromSource(SourceCompileParameters, sVBScript);
			// CompilerResults.Errors holds warnings as well as errors, so a single warning at the
			// set WarningLevel skips loading and the method returns null. When loading goes ahead,
			// the instance is of type EDMLClasses.<ModelID>, for example EDMLClasses.Door for
			// ModelID "Door". If that class is absent, CreateInstance returns null and so does
			// this method.
			if (cr.Errors.Count <= 0)
			{
				aRetVal =
					(AEDMLElement)
					(Assembly.LoadFile(SourceCompileParameters.OutputAssembly).CreateInstance("EDMLClasses." + ModelID));
			}

			Results = cr;
			return aRetVal;
		}

		/// <summary>
		/// Compiles the specified EDML definition into a IEDMLElement instance.
		/// </summary>
		/// <param name="SourceModel"></param>
		/// <param name="SourceCompileParameters"></param>
		/// <param name="ScriptGenerationParameters"></param>
		/// <returns></returns>
		public static AEDMLElement CompileEDMLModel(AModel SourceModel, CompilerParameters SourceCompileParameters,
		                                            ScriptGenerationParameters ScriptGenerationParameters,
		                                            out CompilerResults Results)
		{
			// A null SourceModel returns null and leaves Results null, so callers must check
			// Results before reading Errors. Otherwise the model generates its own source through
			// the same provider that compiles it. Loading then follows the same warning rule and
			// EDMLClasses naming as the string overload, using SourceModel.ID.
			AEDMLElement aRetVal = null;
			Results = null;
			if (SourceModel != null)
			{
				CSharpCodeProvider cscp = new CSharpCodeProvider();
				CompilerResults cr =
					cscp.CompileAssemblyFromSource(SourceCompileParameters,
					                               SourceModel.GenerateStandaloneScript(cscp, ScriptGenerationParameters));
				if (cr.Errors.Count <= 0)
				{
					aRetVal =
						(AEDMLElement)
						(Assembly.LoadFile(SourceCompileParameters.OutputAssembly).CreateInstance("EDMLClasses." +
						                                                                          SourceModel.ID));
				}
				Results = cr;
			} // End If
			return aRetVal;
		}

		public static AEDMLElement CompileEDMLModel(AScene SourceScene, AModel SourceModel,
		                                            CompilerParameters SourceCompileParameters,
		                                            ScriptGenerationParameters ScriptGenerationParameters,
		                                            out CompilerResults Results)
		{
			AEDMLElement aRetVal = null;
			Results = null;
			if (SourceModel != null)
			{
				// Compiles with a VB provider set to CompilerVersion v3.5. The source comes from
				// SourceScene, but the class created is named after SourceModel.ID, so the scene's
				// generated source must contain a class EDMLClasses.<SourceModel.ID>.
				VBCodeProvider vbp = new VBCodeProvider(new Dictionary<string, string> {{"CompilerVersion", "v3.5"}});
				CompilerResults cr =
					vbp.CompileAssemblyFromSource(SourceCompileParameters,
					                              SourceScene.GenerateStandaloneScript(vbp, ScriptGenerationParameters));
				if (cr.Errors.Count <= 0)
				{
					aRetVal =
						(AEDMLElement)
						(Assembly.LoadFile(SourceCompileParameters.OutputAssembly).CreateInstance("EDMLClasses." +
						                                                                          SourceModel.ID));
				}
				Results = cr;
			}
			return aRetVal;
		}

		public static bool CompileScene(AScene SourceScene, CodeDomProvider CodeProvider,
		                                CompilerParameters SourceCompileParameters,
		                                ScriptGenerationParameters ScriptGenerationParameters, out CompilerResults Results)
		{
			// Compiles with whichever provider the caller passes and only reports success; nothing
			// is loaded. A null scene gives false and leaves Results null.
			Results = null;
			if (SourceScene != null)
			{
				// The current directory is shared by the whole process. It is switched to the
				// startup folder so relative references in the compiler parameters resolve there,
				// then restored after compiling.
				string sCurrentDir = Directory.GetCurrentDirectory();
				Directory.SetCurrentDirectory(Application.StartupPath);
				Results =
					CodeProvider.CompileAssemblyFromSource(SourceCompileParameters,
					                                       SourceScene.GenerateStandaloneScript(
					                                       	CodeProvider, ScriptGenerationParameters));
				Directory.SetCurrentDirectory(sCurrentDir);
				// Warnings count in Errors here as well, so any warning makes this return false
				// even if an assembly was written.
				if (Results.Errors.Count <= 0)
				{
					return true;
				}
			} // End If

			return false;
		} // End Function CompileScene

		public static bool CompileModel(AModel SourceModel, CodeDomProvider CodeProvider,
		                                CompilerParameters SourceCompileParameters,
		                                ScriptGenerationParameters ScriptGenerationParameters, out CompilerResults Results)
		{
			// Follows the same flow as CompileScene for a single model, which produces its own
			// source for the given provider.
			Results = null;
			string sCurrentDir = Directory.GetCurrentDirectory();
			Directory.SetCurrentDirectory(Application.StartupPath);
			Results =
				CodeProvider.CompileAssemblyFromSource(SourceCompileParameters,
				                                       SourceModel.GenerateStandaloneScript(CodeProvider,
				                                                                            ScriptGenerationParameters));
			Directory.SetCurrentDirectory(sCurrentDir);
			if (Results.Errors.Count <= 0)
			{
				return true;
			}

			return false;
		} // End Function CompileModel

		#endregion

		#region Persistence

		/// <summary>
		/// Loads a scene from the database.
		/// </summary>
		/// <param name="SourceScene"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool LoadSceneFromDB(AScene SourceScene, IDbConnection SourceConnection)
		{
			// Fills SourceScene.Models with one SimpleModel per EDMLModels row of every Type. Each
			// model carries only BackendID and the Name as its ID; definitions are not read.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT ID, Name FROM EDMLModels";
				var dr = cmd.ExecuteReader();
				// The list is cleared only once a first row exists, so an empty table leaves the
				// existing models in place and returns false.
				if (dr.Read())
				{
					SourceScene.Models.Clear();
					do
					{
						var mdl = new SimpleModel();
						mdl.BackendID = dr.GetInt32(dr.GetOrdinal("ID"));
						mdl.ID = dr.GetString(dr.GetOrdinal("Name"));
						SourceScene.Models.Add(mdl);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		/// <summary>
		/// Loads all of the simple model overviews from the specified database connection.
		/// </summary>
		/// <param name="SourceModels"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool LoadSimpleModelOverviewsFromDB(ICollection<ModelOverview> SourceModels,
		                                                  IDbConnection SourceConnection)
		{
			// Works like LoadSceneFromDB, but filters to the integer value of
			// ModelTypes.SimpleModel and sorts by Name. It produces lightweight ModelOverview
			// entries with just ID and Name; an empty result leaves SourceModels unchanged and
			// returns false.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT ID, Name FROM EDMLModels WHERE Type = " + ((int) ModelTypes.SimpleModel) +
				                  " ORDER BY Name";
				var dr = cmd.ExecuteReader();
				if (dr.Read())
				{
					SourceModels.Clear();
					do
					{
						var mo = new ModelOverview();
						mo.ID = dr.GetInt32(dr.GetOrdinal("ID"));
						mo.Name = dr.GetString(dr.GetOrdinal("Name"));
						SourceModels.Add(mo);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		/// <summary>
		/// Loads all of the complex model overviews from the specified database connection.
		/// </summary>
		/// <param name="SourceModels"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool LoadComplexModelOverviewsFromDB(ICollection<ModelOverview> SourceModels,
		                                                   IDbConnection SourceConnection)
		{
			// Works the same way as the simple overview loader, filtered to
			// ModelTypes.ComplexModel.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT ID, Name FROM EDMLModels WHERE Type = " + ((int) ModelTypes.ComplexModel) +
				                  " ORDER BY Name";
				var dr = cmd.ExecuteReader();
				if (dr.Read())
				{
					SourceModels.Clear();
					do
					{
						var mo = new ModelOverview();
						mo.ID = dr.GetInt32(dr.GetOrdinal("ID"));
						mo.Name = dr.GetString(dr.GetOrdinal("Name"));
						SourceModels.Add(mo);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		public static bool LoadUncompressedModelOverviewsFromDB(ICollection<ModelOverview> SourceModels,
		                                                        ModelTypes ModelType, IDbConnection SourceConnection)
		{
			// Lists models of the given type whose CompressedDefinition is NULL, the rows the
			// loaders read from the plain Definition column. If the table has no
			// CompressedDefinition column, the query is not run, SourceModels is untouched and
			// false is returned.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if ((SourceConnection.State == ConnectionState.Open) &&
			    (ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition")))
			{
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT ID, Name FROM EDMLModels WHERE CompressedDefinition IS NULL AND Type = " +
				                  ((int) ModelType).ToString() + " ORDER BY Name";
				var dr = cmd.ExecuteReader();
				if (dr.Read())
				{
					SourceModels.Clear();
					do
					{
						var mo = new ModelOverview();
						mo.ID = dr.GetInt32(dr.GetOrdinal("ID"));
						mo.Name = dr.GetString(dr.GetOrdinal("Name"));
						SourceModels.Add(mo);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		/// <summary>
		/// Loads all simple models from the specified database connection.
		/// </summary>
		/// <param name="SourceModels"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool LoadSimpleModelsFromDB(ICollection<SimpleModel> SourceModels, IDbConnection SourceConnection)
		{
			// Reads full rows of simple models and rebuilds each one from its EDML definition.
			// Every row yields one model even when its definition is empty, and the collection is
			// cleared only when at least one row is found.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				// ColumnExists runs its own command, so it is called once before the reader opens
				// rather than inside the loop.
				bool bCompressedDefinitionExists = ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition");
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT * FROM EDMLModels WHERE Type = " + ((int) ModelTypes.SimpleModel);
				var dr = cmd.ExecuteReader();
				if (dr.Read())
				{
					SourceModels.Clear();
					do
					{
						var mdl = new SimpleModel();
						mdl.BackendID = dr.GetInt32(dr.GetOrdinal("ID"));
						string sDefinition = String.Empty;
						// The compressed column is used whenever it exists and is not NULL; its
						// bytes are gunzipped and read as text. Otherwise the plain Definition
						// column is read.
						if ((bCompressedDefinitionExists) && (!(dr.IsDBNull(dr.GetOrdinal("CompressedDefinition")))))
						{
							var oSR =
								new StreamReader(new GZipStream(new MemoryStream((byte[]) dr.GetValue(dr.GetOrdinal("CompressedDefinition"))),
								                                CompressionMode.Decompress));
							sDefinition = oSR.ReadToEnd();
							oSR.Close();
						} // End If
						else
						{
							sDefinition = dr.GetString(dr.GetOrdinal("Definition"));
						} // End If
						// An empty definition skips XML parsing and leaves the model with only
						// BackendID and the name.
						if (sDefinition != String.Empty)
						{
							var xmlDoc = new XmlDocument();
							xmlDoc.LoadXml(sDefinition);

							// Loads the first SimpleModel element found at any depth in the
							// document. A definition without one leaves the model unloaded rather
							// than failing.
							XmlNodeList xnl = xmlDoc.GetElementsByTagName("SimpleModel");
							if (xnl.Count > 0)
							{
								mdl.LoadFromEDML((XmlElement) xnl[0]);
							} // End If
						}
						// ID is set after LoadFromEDML, so the row's Name column is the final ID
						// whatever the definition contains.
						mdl.ID = dr.GetString(dr.GetOrdinal("Name"));
						SourceModels.Add(mdl);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		/// <summary>
		/// Loads all complex models from the specified database connection.
		/// </summary>
		/// <param name="SourceModels"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool LoadComplexModelsFromDB(ICollection<ComplexModel> SourceModels, IDbConnection SourceConnection,
		                                           IEnumerable<SimpleModel> SimpleModels)
		{
			// Handles rows the same way as LoadSimpleModelsFromDB, but for complex models, with
			// one extra step that links children to already loaded simple models.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				bool bCompressedDefinitionExists = ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition");
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT * FROM EDMLModels WHERE Type = " + ((int) ModelTypes.ComplexModel);
				var dr = cmd.ExecuteReader();
				if (dr.Read())
				{
					SourceModels.Clear();
					do
					{
						var mdl = new ComplexModel();
						mdl.BackendID = dr.GetInt32(dr.GetOrdinal("ID"));
						string sDefinition = String.Empty;
						if ((bCompressedDefinitionExists) && (!(dr.IsDBNull(dr.GetOrdinal("CompressedDefinition")))))
						{
							var oSR =
								new StreamReader(new GZipStream(new MemoryStream((byte[]) dr.GetValue(dr.GetOrdinal("CompressedDefinition"))),
								                                CompressionMode.Decompress));
							sDefinition = oSR.ReadToEnd();
							oSR.Close();
						} // End If
						else
						{
							sDefinition = dr.GetString(dr.GetOrdinal("Definition"));
						} // End If
						if (sDefinition != String.Empty)
						{
							var xmlDoc = new XmlDocument();
							xmlDoc.LoadXml(sDefinition);

							XmlNodeList xnl = xmlDoc.GetElementsByTagName("ComplexModel");
							if (xnl.Count > 0)
							{
								mdl.LoadFromEDML((XmlElement) xnl[0]);
								// Each child detail is linked to the first simple model whose
								// BackendID equals its ModelBackendID; for example, a child with
								// ModelBackendID 7 gets the model from row 7. A child with no
								// match keeps whatever Model it had after LoadFromEDML, and a null
								// SimpleModels skips linking entirely.
								if (SimpleModels != null)
								{
									foreach (ComplexModelChildModelDetail pair in mdl.Models)
									{
										foreach (SimpleModel sm in SimpleModels)
										{
											if (sm.BackendID == pair.ModelBackendID)
											{
												pair.Model = sm;
												break;
											}
										}
									}
								}
							} // End If
						}
						mdl.ID = dr.GetString(dr.GetOrdinal("Name"));
						SourceModels.Add(mdl);
					} while (dr.Read());
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		public static bool LoadSimpleModelFromDB(SimpleModel SourceModel, IDbConnection SourceConnection, int ID)
		{
			// Loads the one row whose ID matches into the caller's model, using SingleRow since
			// the ID selects a single model. When no row matches, SourceModel is left unchanged
			// and false is returned.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				bool bCompressedDefinitionExists = ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition");
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT * FROM EDMLModels WHERE ID = " + ID;
				var dr = cmd.ExecuteReader(CommandBehavior.SingleRow);
				if (dr.Read())
				{
					SourceModel.BackendID = dr.GetInt32(dr.GetOrdinal("ID"));
					string sDefinition = String.Empty;
					if ((bCompressedDefinitionExists) && (!(dr.IsDBNull(dr.GetOrdinal("CompressedDefinition")))))
					{
						var oSR =
							new StreamReader(
								new GZipStream(
									new MemoryStream((byte[])
									                 dr.GetValue(dr.GetOrdinal("CompressedDefinition"))),
									CompressionMode.Decompress));
						sDefinition = oSR.ReadToEnd();
						oSR.Close();
					} // End If
					else
					{
						sDefinition = dr.GetString(dr.GetOrdinal("Definition"));
					} // End If
					if (sDefinition != String.Empty)
					{
						var xmlDoc = new XmlDocument();
						xmlDoc.LoadXml(sDefinition);

						XmlNodeList xnl = xmlDoc.GetElementsByTagName("SimpleModel");
						if (xnl.Count > 0)
						{
							SourceModel.LoadFromEDML((XmlElement) xnl[0]);
						} // End If
					}
					SourceModel.ID = dr.GetString(dr.GetOrdinal("Name"));
					bRetVal = true;
				}
				dr.Close();
			}
			return bRetVal;
		}

		public static SimpleModel LoadSimpleModelFromDB(int ModelID)
		{
			// Opens its own SqlConnection from the current system settings and closes it in
			// finally, even if loading throws. The Boolean result is discarded, so a missing ID
			// returns an empty new SimpleModel rather than null.
			var oSQLConn = new SqlConnection(CoreSettings.CurrentSystemSettings.ParadigmPlusDatabaseConnectionString);
			var retVal = new SimpleModel();
			try
			{
				LoadSimpleModelFromDB(retVal, oSQLConn, ModelID);
			}
			finally
			{
				oSQLConn.Close();
			}
			return retVal;
		} // End Function LoadSimpleModel

		public static bool LoadComplexModelFromDB(ComplexModel SourceModel, IDbConnection SourceConnection, int ID)
		{
			// Loads the complex model row as LoadSimpleModelFromDB does, then loads every child
			// simple model through the same connection.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				bool bCompressedDefinitionExists = ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition");
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "SELECT * FROM EDMLModels WHERE ID = " + ID;
				var dr = cmd.ExecuteReader(CommandBehavior.SingleRow);
				if (dr.Read())
				{
					SourceModel.BackendID = dr.GetInt32(dr.GetOrdinal("ID"));
					string sDefinition = String.Empty;
					if ((bCompressedDefinitionExists) && (!(dr.IsDBNull(dr.GetOrdinal("CompressedDefinition")))))
					{
						var oSR =
							new StreamReader(
								new GZipStream(
									new MemoryStream((byte[])
									                 dr.GetValue(dr.GetOrdinal("CompressedDefinition"))),
									CompressionMode.Decompress));
						sDefinition = oSR.ReadToEnd();
						oSR.Close();
					} // End If
					else
					{
						sDefinition = dr.GetString(dr.GetOrdinal("Definition"));
					} // End If
					if (sDefinition != String.Empty)
					{
						var xmlDoc = new XmlDocument();
						xmlDoc.LoadXml(sDefinition);

						XmlNodeList xnl = xmlDoc.GetElementsByTagName("ComplexModel");
						if (xnl.Count > 0)
						{
							SourceModel.LoadFromEDML((XmlElement) xnl[0]);
						} // End If
					}
					SourceModel.ID = dr.GetString(dr.GetOrdinal("Name"));
					bRetVal = true;
				}
				// The reader is closed before the child loop, which issues further commands on the
				// same connection.
				dr.Close();
				// Each child gets a fresh SimpleModel loaded by its ModelBackendID. A child whose
				// row is missing is set back to null and makes the whole call return false, while
				// the other children still load. For example, with children 3 and 9 and row 9
				// gone, the call returns false with only the first child filled.
				foreach (ComplexModelChildModelDetail child in SourceModel.Models)
				{
					child.Model = new SimpleModel();
					if (!(LoadSimpleModelFromDB((SimpleModel) child.Model, SourceConnection, child.ModelBackendID)))
					{
						child.Model = null;
						bRetVal = false;
					}
				}
			}
			return bRetVal;
		}

		public static ComplexModel LoadComplexModelFromDB(int ModelID)
		{
			// Uses a new connection from the system settings and closes it afterwards. Like the
			// simple version, it returns the model object whether or not loading succeeded.
			var oSQLConn = new SqlConnection(CoreSettings.CurrentSystemSettings.ParadigmPlusDatabaseConnectionString);
			var retVal = new ComplexModel();
			LoadComplexModelFromDB(retVal, oSQLConn, ModelID);
			oSQLConn.Close();
			return retVal;
		} // End Function LoadComplexModel

		/// <summary>
		/// Saves the specified model to the specified database connection.
		/// </summary>
		/// <param name="SourceModel"></param>
		/// <param name="SourceConnection"></param>
		/// <returns></returns>
		public static bool SaveModelToDB(AModel SourceModel, IDbConnection SourceConnection)
		{
			// Saves by ID. It first tries an UPDATE of the row whose ID equals BackendID; only
			// when no row changes does it insert a new row and write the definition in a second
			// step.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				// When this column exists, the definition is stored only gzipped and Definition is
				// set to NULL. Without it, the plain text goes to Definition.
				bool bCompressedDefinitionExists = ColumnExists(SourceConnection, "EDMLModels", "CompressedDefinition");
				var cmd = SourceConnection.CreateCommand();

				IDbDataParameter idbpName = cmd.CreateParameter();
				idbpName.ParameterName = "@Name";
				idbpName.DbType = DbType.String;
				idbpName.Size = 255;

				IDbDataParameter idbpType = cmd.CreateParameter();
				idbpType.ParameterName = "@Type";
				idbpType.DbType = DbType.Int32;

				IDbDataParameter idbpDef = cmd.CreateParameter();
				idbpDef.ParameterName = "@Definition";
				idbpDef.DbType = DbType.AnsiString;
				// Setting Size to int.MaxValue tells the provider how long a value to expect, so
				// the whole definition can go as one parameter.
				idbpDef.Size = int.MaxValue;

				IDbDataParameter idbpID = cmd.CreateParameter();
				idbpID.ParameterName = "@ID";
				idbpID.DbType = DbType.Int32;

				IDbDataParameter idbpCompressedDefinition = cmd.CreateParameter();
				idbpCompressedDefinition.ParameterName = "@CompressedDefinition";
				idbpCompressedDefinition.DbType = DbType.Binary;

				// The compressed parameter is added only when its column exists, the same test
				// that picks the UPDATE text using it.
				cmd.Parameters.Add(idbpName);
				cmd.Parameters.Add(idbpType);
				cmd.Parameters.Add(idbpDef);
				cmd.Parameters.Add(idbpID);

				idbpName.Value = SourceModel.ID;
				idbpType.Value = (int) SourceModel.Type;
				idbpDef.Value = GetModelEDMLDefinition(SourceModel);
				idbpID.Value = SourceModel.BackendID;

				if (bCompressedDefinitionExists)
				{
					cmd.Parameters.Add(idbpCompressedDefinition);
					// The text is written through a StreamWriter into a GZipStream over a
					// MemoryStream. Closing the writer flushes and closes the gzip stream, which
					// completes the compressed data, and ToArray still works on the closed
					// MemoryStream.
					var oMS = new MemoryStream();
					var oSW = new StreamWriter(new GZipStream(oMS, CompressionMode.Compress));
					oSW.Write(idbpDef.Value);
					oSW.Close();
					idbpCompressedDefinition.Value = oMS.ToArray();
					idbpDef.Value = DBNull.Value;
				} // End If Else

				if (bCompressedDefinitionExists)
				{
					cmd.CommandText =
						"UPDATE EDMLModels SET Name = @Name, Type = @Type, Definition = @Definition, CompressedDefinition = @CompressedDefinition WHERE ID = @ID";
				} // End If Else
				else
				{
					cmd.CommandText = "UPDATE EDMLModels SET Name = @Name, Type = @Type, Definition = @Definition WHERE ID = @ID";
				} // End If Else
				// Zero affected rows means no row has this BackendID, for example a new model
				// whose BackendID was never assigned or a row deleted since loading.
				if (cmd.ExecuteNonQuery() > 0)
				{
					bRetVal = true;
				} // End If
				else
				{
					// The INSERT writes only Name and Type and returns the new key through OUTPUT
					// INSERTED.ID, a SQL Server clause that ExecuteScalar reads as a single value.
					// The other parameters stay attached but this statement does not reference
					// them.
					idbpDef.Value = String.Empty;
					cmd.CommandText = "INSERT INTO EDMLModels (Name, Type) OUTPUT INSERTED.ID VALUES (@Name, @Type)";
					var iNewID = (int) cmd.ExecuteScalar();
					// The new key is stored on the model before the definition is generated again,
					// so the definition comes from the model with its new BackendID. For example,
					// an insert returning 42 sets BackendID and @ID to 42 before the second UPDATE
					// writes the definition to row 42.
					SourceModel.BackendID = iNewID;
					idbpID.Value = iNewID;
					idbpDef.Value = GetModelEDMLDefinition(SourceModel);
					// Compress the value here.
					if (bCompressedDefinitionExists)
					{
						// The definition is compressed the same way as in the UPDATE path because
						// it was just regenerated.
						var oMS = new MemoryStream();
						var oSW = new StreamWriter(new GZipStream(oMS, CompressionMode.Compress));
						oSW.Write(idbpDef.Value);
						oSW.Close();
						idbpCompressedDefinition.Value = oMS.ToArray();
						idbpDef.Value = DBNull.Value;
					} // End If Else
					// END COMPRESS
					if (bCompressedDefinitionExists)
					{
						cmd.CommandText =
							"UPDATE EDMLModels SET Definition = @Definition, CompressedDefinition = @CompressedDefinition WHERE ID = @ID";
					} // End If
					else
					{
						cmd.CommandText = "UPDATE EDMLModels SET Definition = @Definition WHERE ID = @ID";
					} // End If Else
					// The result of this second UPDATE is not checked; the method reports success
					// once the insert has returned a key.
					cmd.ExecuteNonQuery();
					bRetVal = true;
				}
			}
			return bRetVal;
		} // End Function SaveModelToDB

		private static string GetModelEDMLDefinition(AModel Model)
		{
			// Serializes the element returned by GenerateEDML as indented XML into a string.
			var sw = new StringWriter();
			var doc = new XmlDocument();
			var xw = new XmlTextWriter(sw);
			xw.Formatting = Formatting.Indented;
			Model.GenerateEDML(doc, doc.DocumentElement).WriteTo(xw);
			sw.Close();
			return sw.ToString();
		} // End Function GetModelEDMLDefinition

		public static bool RemoveModelFromDB(IDbConnection SourceConnection, int TargetID)
		{
			// Deletes by ID and returns true only if at least one row was removed, so an unknown
			// ID gives false.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			if (SourceConnection.State == ConnectionState.Open)
			{
				var cmd = SourceConnection.CreateCommand();
				cmd.CommandText = "DELETE FROM EDMLModels WHERE ID = " + TargetID;
				if (cmd.ExecuteNonQuery() > 0)
				{
					bRetVal = true;
				}
			}
			return bRetVal;
		} // End Function RemoveModelFromDB

		public static List<string> GetSimpleRuleIDsFromModelID(IDbConnection sourceConnection, int modelID)
		{
			// Finds rules whose drawing actions refer to this model. The join goes from the
			// model's ID to its Name and then to RuleActions_Drawing.EDMLModelName, so rules are
			// linked by model name, not by ID. WITH (NOLOCK) reads without shared locks, so
			// results can include uncommitted changes.
			var retVal = new List<string>();
			if (sourceConnection.State != ConnectionState.Open)
			{
				sourceConnection.Open();
			}
			if (sourceConnection.State == ConnectionState.Open)
			{
				IDbCommand command = sourceConnection.CreateCommand();
				command.CommandText =
					"SELECT Rules.RuleID FROM Rules WITH (NOLOCK) INNER JOIN RuleActions_Drawing WITH (NOLOCK) ON Rules.RuleID = RuleActions_Drawing.RuleID INNER JOIN EDMLModels WITH (NOLOCK) ON EDMLModels.Name = RuleActions_Drawing.EDMLModelName WHERE EDMLModels.ID = @ModelID";
				// Adding a SqlParameter requires the command to come from SqlClient. The ID is
				// passed as text and converted by the server during the comparison.
				var paremeter = new SqlParameter {ParameterName = "@ModelID", Value = modelID.ToString()};
				command.Parameters.Add(paremeter);
				IDataReader reader = command.ExecuteReader();
				while (reader.Read())
				{
					// Each value is turned into text with ToString; a query with no matches yields
					// an empty list.
					retVal.Add(reader[0].ToString());
				}
				reader.Close();
			}
			return retVal;
		}

		/// <summary>
		/// Gets the maximum model ID in the EDMLModels table.
		/// </summary>
		/// <param name="SourceConnection"></param>
		/// <param name="MaxID">int</param>
		/// <returns></returns>
		private static bool GetMaxModelID(IDbConnection SourceConnection, out int MaxID)
		{
			bool bRetVal = false;
			// Unlike the public loaders, this assumes the connection is already open. MaxID stays
			// -1 when no row is read.
			MaxID = -1;
			var cmd = SourceConnection.CreateCommand();
			cmd.CommandText = "SELECT MAX(ID) FROM EDMLModels";
			var dr = cmd.ExecuteReader(CommandBehavior.SingleRow);
			if (dr.Read())
			{
				MaxID = dr.GetInt32(0);
				bRetVal = true;
			}
			dr.Close();
			return bRetVal;
		} // End Function GetMaxModelID

		public static String MakeStringSQLCompatable(String SourceString)
		{
			// Doubles each single quote so the text can sit inside a SQL string literal: it's
			// becomes it''s.
			return SourceString.Replace("'", "''");
		}

		private static bool ColumnExists(IDbConnection SourceConnection, string TableName, string ColumnName)
		{
			// Uses SQL Server's COL_LENGTH, which returns NULL when the table or the column does
			// not exist, so a missing table also gives false. Both names are quote-escaped because
			// they go inside string literals.
			bool bRetVal = false;
			if (SourceConnection.State != ConnectionState.Open)
			{
				SourceConnection.Open();
			}
			var cmd = SourceConnection.CreateCommand();
			cmd.CommandText = "SELECT COL_LENGTH('" + MakeStringSQLCompatable(TableName) + "', '" +
			                  MakeStringSQLCompatable(ColumnName) + "')";
			IDataReader dr = cmd.ExecuteReader();
			if (dr.Read())
			{
				if (!(dr.IsDBNull(0)))
				{
					bRetVal = true;
				}
			}
			dr.Close();
			return bRetVal;
		}

		#endregion Persistence

		#region Properties

		public static bool IsNumeric(string value)
		{
			// Uses double.TryParse with the current culture, so "12.5" gives true and "abc" gives
			// false; the parsed value is discarded.
			double result = 0;
			return double.TryParse(value, out result);
		}

		#endregion
	}
}
