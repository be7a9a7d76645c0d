''' <summary>
''' Plain value types with only public fields and no behaviour: UnitDims and ScreenBreakDown each
''' describe one unit or screen located by row, unit and position, with Boolean flags marking the
''' ends of a row, while the description structures group sub-descriptions. The property enums give
''' numeric indexes for bay, bow and garden window measurements. Because these are structures, their
''' fields start at Nothing, zero or False until they are set.
''' </summary>
Public Structure UnitDims
    Public Size As String
    Public Hardware As String
    Public Desc As String
    Public WindowName As String
    Public Row As Integer
    Public Unit As Integer
    Public UnitNumberOfDO As Integer
    Public Rowposition As Integer
    Public DoNum As Integer
    Public DOLocation As String
    ''' <summary>
    ''' Both flags default to False, so a unit that is neither first nor last in its row needs no
    ''' assignment.
    ''' </summary>
    Public RowFirstUnit As Boolean
    Public RowLastUnit As Boolean
End Structure

Public Structure ScreenBreakDown
    Public Color As String
    Public Mesh As String
    Public Type As String
    Public ShippedSeparate As String
    Public Desc As String
    Public Row As Integer
    Public Unit As Integer
    Public UnitNumberOfDO As Integer
    Public Rowposition As Integer
    Public RowFirstUnit As Boolean
    Public RowLastUnit As Boolean
    Public RowFirstScreen As Boolean
    Public RowLastScreen As Boolean
End Structure

Public Structure SashBreakDown
    Public Egress As String
    Public Drywall As String
End Structure

Public Enum StandardBayProperties
    NumberWide = 0
    AngleOfDeflection = 1
    Projection = 2
    OverallOpeningWidth = 3
    OverallOpeningHeight = 4
    OverallFrameWidth = 5
    OverallFrameHeight = 6
    FlankerUnitOpeningWidth = 7
    FlankerUnitOpeningHeight = 8
    FlankerUnitFrameWidth = 9
    FlankerUnitFrameHeight = 10
    CenterUnitOpeningWidth = 11
    CenterUnitOpeningHeight = 12
    CenterUnitFrameWidth = 13
    CenterUnitFrameHeight = 14
    ''' <summary>
    ''' Values from here on are implicit and continue from 14, so FlankerUnitsFrameHeight is 15,
    ''' FlankerUnitsFrameWidth 16, FlankerUnitsOpeningWidth 17 and None 18.
    ''' </summary>
    FlankerUnitsFrameHeight
    FlankerUnitsFrameWidth
    FlankerUnitsOpeningWidth
    None
End Enum

Public Enum StandardBowProperties
    NumberWide = 0
    AngleOfDeflection = 1
    Projection = 2
    OverallOpeningWidth = 3
    OverallOpeningHeight = 4
    OverallFrameWidth = 5
    OverallFrameHeight = 6
    UnitOpeningWidth = 7
    UnitOpeningHeight = 8
    UnitFrameWidth = 9
    UnitFrameHeight = 10
End Enum

Public Enum StandardGardenWindowProperties
    NumberWide = 0
    OverallFrameWidth = 1
    OverallFrameHeight = 2
    OverallFlankerWidth = 3
    FlankerUnitsFrameWidth = 4
    FlankerUnitsFrameHeight = 5
    FlankerShortSideHeight = 6
    CenterUnitsFrameWidth = 7
    CenterUnitsFrameHeight = 8
    TransomCenterUnitFrameHeight = 9
    TransomCenterUnitFrameWidth = 10
    GardenWindowSlope = 11
    ''' <summary>
    ''' Implicit values continue after GardenWindowSlope = 11, giving CenterUnitHeight 12 through
    ''' TransomWidth 18.
    ''' </summary>
    CenterUnitHeight
    CenterUnitsShortSideHeight
    CenterUnitWidth
    FlankerHeight
    FlankerWidth
    SideExtrusionsHeight
    TransomWidth
End Enum

Public Structure Struct_Description_Settings
    Public Duplicate_Removal_Method As DuplicateRemovalMethod
End Structure

Public Structure Struct_DescriptionGroup
    Public SortBy As Desc_Sort
    Public Indentifier_Glass As String
    Public Identifier_Unit As String
    ''' <summary>
    ''' Both arrays are Nothing until assigned, and copying this structure copies only the array
    ''' references, so the copies share the same elements.
    ''' </summary>
    Public DescList() As Struct_SubDescriptions
    Public DescList_Unique() As Struct_SubDescriptions
    Public Desc_Formatted As String
    Public Type As OptionGroups
    Public Order As Integer
    Public ShowHeaderName As Boolean
    Public HeaderName As String
    Public Report_Column As Integer
    Public Do_Not_Remove_Duplicates As Boolean
    Public Do_Not_Report_Identifiers As Boolean
End Structure

Public Structure Struct_SubDescriptions
    Public Desc As String
    Public Location As Location
    Public ID As Integer
    Public IDString As String
    Public Unique_IDs As String
End Structure
