''' <summary>
''' Enumerations for measurements, shapes, orientations, comparison and conjunction operators,
''' component locations and kinds, parametric types and dimension settings. Most members take
''' implicit values counting up from 0 or from the previous explicit value, so inserting or
''' reordering a member changes the integer of every later member in that run. The explicitly
''' numbered blocks in ExtendedMeasurementTypes and ExtendedShapes keep their values whatever sits
''' before them.
''' </summary>
Public Enum ExtendedMeasurementTypes
  Width                         ' 0
  Height                        ' 1
  Other                         ' 2
  CalloutWidth                  ' 3
  CalloutHeight                 ' 4
  Radius                        ' 5
  ShortSide                     ' 6
  HeadLength                    ' 7
  Face                          ' 8
  CalloutFace                   ' 9
  SashSplit                     ' 10
  ''' <summary>
  ''' The trailing value comments stop at 10; counting continues implicitly, so CustomSashSplit is
  ''' 11, FacingDirection 12 and so on up to HorizontalDistance at 31.
  ''' </summary>
  CustomSashSplit
  FacingDirection
  MinorRadius
  MajorRadius
  MinorAngle
  MajorAngle
  XAxis
  YAxis
  RadiusPointOffset
  RoofPitchEntry
  RoofPitchRise
  RoofPitchRun
  PitchOffset
  PitchAngle
  PitchedHeadLength
  SideLength
  AngleOfDeflection
  Projection
  LocationEntry
  Location
  HorizontalDistance
  ''' <summary>
  ''' The explicit 10000 restarts numbering, so members added after HorizontalDistance keep StartX
  ''' and StartY unchanged as long as the implicit count stays below 10000.
  ''' </summary>
  StartX = 10000
  StartY = 10001

  ''' <summary>
  ''' The head block (11000 to 11002) and the sill block (11100 to 11102) sit 100 apart, each with
  ''' its Minor member one above its plain radius and its Major member two above.
  ''' </summary>
  HeadRadius = 11000
  HeadMinorRadius = 11001
  HeadMajorRadius = 11002

  SillRadius = 11100
  SillMinorRadius = 11101
  SillMajorRadius = 11102
End Enum
''' <summary>Types of sash splits</summary>
Public Enum BisectionSplitOptions
  StileSplitsRail
  RailSplitsStile
End Enum
Public Enum GeneralOrientations
  Horizontal
  Vertical
  NotSpecified
End Enum
''' <summary>
''' NotSpecified is 0 and Rectangle is 1, so each "Rectangle * n" below evaluates to n, for example
''' ExtendedRightTriangle = 3 and Hexagon = 29.
''' </summary>
Public Enum ExtendedShapes
  NotSpecified
  Rectangle
  ''' <summary>
  ''' RightTriangle (5) and ExtendedOgeeEyebrow (37) are plain literals among the multiples; checked
  ''' one by one, no two members of this block share a value.
  ''' </summary>
  RightTriangle = 5
  ExtendedRightTriangle = Rectangle * 3
  IsoscelesTriangle = Rectangle * 11
  ExtendedIsoscelesTriangle = Rectangle * 4
  ClippedCorner = Rectangle * 6
  DoubleClippedCorner = Rectangle * 7
  Hexagon = Rectangle * 29
  Octagon = Rectangle * 8

  HalfRound = Rectangle * 12
  ExtendedHalfRound = Rectangle * 14
  QuarterRound = Rectangle * 13
  ExtendedQuarterRound = Rectangle * 15
  Eyebrow = Rectangle * 18
  ExtendedEyebrow = Rectangle * 16
  QuarterEyebrow = Rectangle * 19
  ExtendedQuarterEyebrow = Rectangle * 17
  ThreeRadiusEllipse = Rectangle * 21
  ExtendedThreeRadiusEllipse = Rectangle * 22
  QuarterEllipse = Rectangle * 23
  ExtendedQuarterEllipse = Rectangle * 24
  GothicEyebrow = Rectangle * 26
  ExtendedGothicEyebrow = Rectangle * 27
  FullCircle = Rectangle * 20
  FullOval = Rectangle * 25
  Diamond = Rectangle * 30
  ExtendedOgeeEyebrow = 37

  ExtendedInverseEyebrow = 1000
  ''' <summary>
  ''' Members below are StandardRect plus an offset whose last digit follows the name pattern, for
  ''' example OgeeOutOgeeIn = 10061, OgeeOutRectIn = 10062 and RectOutOgeeIn = 10063.
  ''' </summary>
  StandardRect = 10000
  ArchOutArchIn = StandardRect + 1
  ArchOutRectIn = StandardRect + 2
  RectOutArchIn = StandardRect + 3
  InvArchOutInvArchIn = StandardRect + 11
  InvArchOutRectIn = StandardRect + 12
  RectOutInvArchIn = StandardRect + 13
  ArchOutInvArchIn = StandardRect + 21
  InvArchOutArchIn = StandardRect + 22
  QuarterArchOutQuarterArchIn = StandardRect + 31
  QuarterArchOutRectIn = StandardRect + 32
  RectOutQuarterArchIn = StandardRect + 33
  InvQuarterArchOutInvQuarterArchIn = StandardRect + 41
  InvQuarterArchOutRectIn = StandardRect + 42
  RectOutInvQuarterArchIn = StandardRect + 43
  QuarterArchOutInvQuarterArchIn = StandardRect + 51
  InvQuarterArchOutQuarterArchIn = StandardRect + 52
  OgeeOutOgeeIn = StandardRect + 61
  OgeeOutRectIn = StandardRect + 62
  RectOutOgeeIn = StandardRect + 63
  InvOgeeOutInvOgeeIn = StandardRect + 71
  InvOgeeOutRectIn = StandardRect + 72
  RectOutInvOgeeIn = StandardRect + 73
  OgeeOutInvOgeeIn = StandardRect + 81
  InvOgeeOutOgeeIn = StandardRect + 82
  HalfOgeeOutHalfOgeeIn = StandardRect + 91
  HalfOgeeOutRectIn = StandardRect + 92
  RectOutHalfOgeeIn = StandardRect + 93
  InvHalfOgeeOutInvHalfOgeeIn = StandardRect + 101
  InvHalfOgeeOutRectIn = StandardRect + 102
  RectOutInvHalfOgeeIn = StandardRect + 103
  HalfOgeeOutInvHalfOgeeIn = StandardRect + 111
  InvHalfOgeeOutHalfOgeeIn = StandardRect + 112
  GothicOutGothicIn = StandardRect + 121
  GothicOutRectIn = StandardRect + 122
  RectOutGothicIn = StandardRect + 123
  InvGothicOutInvGothicIn = StandardRect + 131
  InvGothicOutRectIn = StandardRect + 132
  RectOutInvGothicIn = StandardRect + 133
  GothicOutInvGothicIn = StandardRect + 141
  InvGothicOutGothicIn = StandardRect + 142
  QuarterGothicOutQuarterGothicIn = StandardRect + 151
  QuarterGothicOutRectIn = StandardRect + 152
  RectOutQuarterGothicIn = StandardRect + 153
  InvQuarterGothicOutInvQuarterGothicIn = StandardRect + 161
  InvQuarterGothicOutRectIn = StandardRect + 162
  RectOutInvQuarterGothicIn = StandardRect + 163
  QuarterGothicOutInvQuarterGothicIn = StandardRect + 171
  InvQuarterGothicOutQuarterGothicIn = StandardRect + 172
  BulletRail = StandardRect + 181
  StandardVerticalRect = StandardRect + 191
  StandardHorizontalRect = StandardRect + 192
  FrenchOgeeOutFrenchOgeeIn = StandardRect + 201
  FrenchOgeeOutRectIn = StandardRect + 202
  RectOutFrenchOgeeIn = StandardRect + 203
  TrueCircleRail = StandardRect + 211
  PeakedOutInvPeakedIn = StandardRect + 221
  ScallopOutInvScallopIn = StandardRect + 231
  RectOutDoubleArchIn = StandardRect + 243

  ''' <summary>
  ''' Only this member is numbered; each following one takes the previous value plus 1, so
  ''' ArchSillCut is 15002 and Separate, 63 members later, is 15064, and inserting a name anywhere
  ''' in this run renumbers everything after it.
  ''' </summary>
  ArchDefRectOutArchDefRectIn = 15001
  ArchSillCut
  Blank
  Chevron
  Circle
  Custom
  CustomGeometric
  CustomRadius
  DoubleRadDblArch
  DoubleRadInvArch
  DoubleRadInvVert
  DoubleRadVert
  Ellipse
  ExtendedRadius
  EyebrowNoLegs
  Gable
  GeneralShapeParametric
  Gothic
  GothicNoLegs
  GSEllipse
  GSEllipseLegs
  GsHalfCircleNoLegs
  GSQuarterCircleHorizontal
  GSQuarterCircleVertical
  HalfCircle
  HalfEllipse
  IsoTriangle
  LeftPentagon
  LeftRake
  NarrowStory
  None
  NURB
  Oval
  Parallelogram
  Pentagon
  Pentoid
  Polygon
  QuarterCircle
  QuarterSegment
  QuarterSegmentNoLegs
  RadiusBoth
  RadiusCorners
  RadiusLeftAndRight
  RectAngledSillCuts
  RectangleHead
  RectangleSidelite
  RectangleTransom
  RectangleTriangle
  RectArch
  RightPentagon
  RightRake
  Segment
  SegmentNoLegs
  Shape_None
  Square
  ssPitchedParallelogram
  ssUser
  Trapezoid
  Trapezon
  Triangle
  Tudor
  Unknown
  VertRectArch
  Separate
End Enum

Public Enum ExtendedTwoDimensionalShapes
  Square
  Rectangle
  RightTriangle
  EquilateralTriangle
  IsocelesTriangle
  ScaleneTriangle
End Enum
Public Enum CompairOperators
  ' This order cannot be changed as we are persisting the integer version of this enumeration.
  DoesEqual
  DoesNotEqual
  LessThan
  LessThanOrEquals
  GreaterThan
  ''' <summary>
  ''' A stored 0 reads back as DoesEqual and a stored 5 as GreaterThanOrEqual, so any new operator
  ''' has to go after this member to leave those values unchanged.
  ''' </summary>
  GreaterThanOrEqual
End Enum
Public Enum ConjunctionOperators
  AndOperator
  OrOperator
End Enum
''' <summary>
''' This enumeration contains a list of possible component locations for setting manager parameters.
''' </summary>
Public Enum ComponentLocations
  ''' <summary>
  ''' NotSpecified is the zero value and is what an unassigned location field holds.
  ''' </summary>
  NotSpecified
  LeftSide
  RightSide
  Head
  Sill
  LeftHead
  RightHead
  LeftSill
  RightSill
  Left
  ''' <summary>
  ''' OSMHeight sits between Left and Right, so Left is 9, OSMHeight 10, Right 11 and
  ''' SubUnitLeftWidth 12.
  ''' </summary>
  OSMHeight
  Right
  SubUnitLeftWidth
End Enum
''' <summary>
''' This enumeration contains a list of preset rectangle sizes.
''' </summary>
Public Enum PresetRectangleSizes
  ''' <summary>
  ''' PlaceHolder is the only member and has the value 0.
  ''' </summary>
  PlaceHolder
End Enum
''' <summary>
''' List of parametric types for Extended shapes and components
''' </summary>
Public Enum ELMParametricTypes
  NotSpecified
  Standard
  Dynamic
  ELMChain
End Enum
Public Enum ContainerParametricTypes
  'Containers
  NotSpecified
  GenericContainer
  GridItem
  GridLayout
End Enum

Public Enum DrawingDirections
  Clockwise
  CounterClockwise
End Enum
Public Enum ComponentTypes
  Line
  Radius
  Text
  Region
  Arc
  Circle
  Ellipse
  eRadiusComponent
  Solid
  Spiral
End Enum
Public Enum CappingOptions
  Standard
  Extend
End Enum
''' <summary>
''' Options for defining how a function is derived</summary>
Public Enum FunctionDefinitionTypes
  NotSpecified
  StandardFunction
  ReflectedFunction
End Enum
Public Enum ComponentPairingDetailPairingMethods
  Standard
  Mitered
End Enum
Public Enum DimensionTextOrientations
  MatchAngle
End Enum
Public Enum DimensionReportingTypes
  Length
  Width
  Height
  Radius
  SweepAngle
End Enum
