/*
 * Provides a base class of overridable hooks whose defaults do nothing. Initialize stores the
 * config in a protected field for subclasses, the menu hook returns an empty list, and the
 * deactivate, delete and delete-visibility hooks return false unless overridden.
 */
using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
  public class PKToolsCustomLogic
  {
    protected WeltaRia.PKToolsConfig PKToolsConfig;

    public PKToolsCustomLogic()
    {

    }

    public virtual void Initialize(WeltaRia.PKToolsConfig PKToolsConfig)
    {
      this.PKToolsConfig = PKToolsConfig;
    }

    public virtual void AfterInitialization() { }

    public virtual void ApplyCustomRule(ManufacturerProductCodeRuleData Data, ManufacturerProductCodeRule Rule) { }

    public virtual List<CustomPKToolMenuOption> GetPKToolCustomMenuOptions(GetCustomPKToolMenuOptionsParameters parameters)
    {
      return new List<CustomPKToolMenuOption>();
    }

    public virtual Boolean PerformCustomDeactivate(PerformCustomDeactivateParameters parameters)
    {
      return false;
    }

    public virtual Boolean PerformCustomDelete(PerformCustomDeleteParameters parameters)
    {
      return false;
    }

    public virtual Boolean IsDeleteVisible(IsDeleteEnabledParameters parameters)
    {
      return false;
    }
  }

  /// <summary>
  /// Carries the EditorAppObject to GetPKToolCustomMenuOptions overrides.
  /// </summary>
  public class GetCustomPKToolMenuOptionsParameters
  {
    public EditorAppObject AppObject { get; set; }
  }
}
