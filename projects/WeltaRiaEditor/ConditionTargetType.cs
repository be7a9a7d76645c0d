namespace WeltaRiaEditor
{
    public enum ConditionTargetType
    {
        AU,
        AUS,
        AnyObject,
        AnySubObject,
        AnySubObjectOfAnyObject,
        Assembly,
        CheckMulls,
        CheckSinglePiece,
        CheckSubUnit,
        FirstObject,
        MullIntersection,
        PassIfNoMatchingTarget,
        Single,
        US,
        // One "check where" target under the names its readers use: the rule builder stores
        // FirstObject/AnySubObject/AnySubObjectOfAnyObject/AnyObject (labelled this unit or
        // subunit, any subunit in this unit, any unit subunit, any unit), the script generator
        // reads Window/UnitAndSubunits/AllUnitsSubUnits/AllUnits, the descriptions
        // Unit/Subunit/AnyUnitOrSubunit/Any, and SimpleRule's default is ThisUnitOrSubunit.
        // In this order Mono prints the rule builder's names (they are exported by name).
        ThisUnitOrSubunit = FirstObject,
        Subunit = AnySubObject,
        Window = FirstObject,
        AllUnitsSubUnits = AnySubObjectOfAnyObject,
        Any = AnyObject,
        UnitAndSubunits = AnySubObject,
        AllUnits = AnyObject,
        AnyUnitOrSubunit = AnySubObjectOfAnyObject,
        Unit = FirstObject
    }
}
