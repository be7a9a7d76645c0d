' Builds the list of detail drawing sections for one window in the configurator and leaves
' parametric naming and parameter lookup to the base drawing logic. GetDetailDrawings starts from
' the base class's section list. It wraps the window and its related objects in small holder
' classes, and WindowInfo_GDD reads the product type and five question answers once at
' construction. Fixed string comparisons on those answers, together with a client grouping check,
' then decide which sections get appended. Product type chooses two 3D drawing-page sections, and
' the answers choose at most one exterior and one interior flat image section, each pointing at a
' PNG under the configurator image path.
Option Explicit On

Imports ZALDETIA.ProgrammingInterfaces.CompanyDefinitions
Imports TormeVex
Imports System.Security.Cryptography
Imports System.Web.UI
Imports ZALDETIA.CoreLibrary.ConfiguratorLogicSupport
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports System.CodeDom.Compiler
Imports System.Math
Imports System.Web

Imports ZALDETIA.ProgrammingInterfaces.CoreLibrary
Imports ZALDETIA.ProgrammingInterfaces.CompanyDefinitions.Records
Imports WeltaRia
Imports TormeVex.ReturnTypes
Imports ZALDETIA.Controls.RenderControl.Primes

''' <summary>
''' Drawing logic for one product configuration, derived from the base drawing logic so that only
''' the detail drawing list is changed here.
''' </summary>
Public Class GeneratedScript_Drawing
    Inherits WeltaRia.PKLibrary.NonCS_DrawingLogic

    ''' <summary>
    ''' Adds nothing of its own: the parametric name comes entirely from the base implementation,
    ''' with DrawingInfo passed by reference so the base can fill or replace it.
    ''' </summary>
    Public Overrides Sub GetParametricName(ByVal SourceWindow As WeltaRia.AWindow, ByRef DrawingInfo As DrawingInformation)
        MyBase.GetParametricName(SourceWindow, DrawingInfo)
    End Sub

    ''' <summary>
    ''' Pure pass-through to the base class, forwarding the same DetailDrawingID unchanged, so
    ''' detail IDs 10 to 13 added by GetDetailDrawings get their parameters from the base as well.
    ''' </summary>
    Public Overrides Sub GetParameters(ByVal SourceWindow As WeltaRia.AWindow, ByRef DrawingInfo As DrawingInformation, ByVal DetailDrawingID As Integer)
        MyBase.GetParameters(SourceWindow, DrawingInfo, DetailDrawingID)
    End Sub

#Region "Detail Drawings"


    ''' <summary>
    ''' Returns the base sections plus any added here, so an override that only appends must start
    ''' from the base list. Sections are appended in block order. DisplayOrder (10, 20, 30, 40) is
    ''' set separately, so the position of a block in the method does not decide the intended
    ''' display order.
    ''' </summary>
    Public Overrides Function GetDetailDrawings(ByVal SourceWindow As WeltaRia.AWindow) As WeltaRia.DrawingSectionList

        ' Locals for the window hierarchy. Only winInfo, built from the window, and the inherited
        ' clientInfo feed the conditions below.
        Dim oWindow As WeltaRia.AWindow = Nothing 'Use this variable to refer to the current window
        Dim oWrap As WeltaRia.AVSAWrapping = Nothing 'Use this variable to refer to the current window's wrapping
        Dim ga As WeltaRia.AGrilleApp = Nothing
        Dim gaInfo As GrilleAppInfo_GDD
        Dim blnDebugMode As Boolean
        Dim dsList As WeltaRia.DrawingSectionList
        Dim newSection As WeltaRia.DrawingSection

        Dim oWindowSet As WeltaRia.AWindowset = Nothing
        Dim oWindowGroup As WeltaRia.AWindowGroup = Nothing


        ' SourceWindow is dereferenced directly for its wrapping, grille app and window set, so a
        ' Nothing window fails here with a null reference before any section is built.
        oWindow = SourceWindow
        oWrap = SourceWindow.ParentWrapping
        ga = SourceWindow.Grilleapp
        blnDebugMode = DebugMode
        oWindowSet = SourceWindow.ParentWindowset
        ' A window with no window set leaves oWindowGroup as Nothing, and the group holder below
        ' is then built around Nothing.
        If oWindowSet IsNot Nothing Then
            oWindowGroup = oWindowSet.ParentWindowGroup

        End If

        ' Building WindowInfo_GDD runs the question lookup immediately, so every answer string
        ' used in the conditions is fixed at this point and is not read again from the window.
        Dim winInfo As New WindowInfo_GDD(oWindow)
        Dim wrapInfo As New WrapInfo_GDD(oWrap)
        gaInfo = New GrilleAppInfo_GDD(ga)
        ' These holders only store the reference they are given, which may be Nothing for the
        ' window set and group.
        Dim windowSetInfo As New WindowSetInfo_GDD(oWindowSet)
        Dim windowGroupInfo As New WindowGroupInfo_GDD(oWindowGroup)

        'Start the creation of the section list
        dsList = MyBase.GetDetailDrawings(SourceWindow)

        ' The base may return no list at all. Creating an empty one keeps the Add calls below from
        ' failing and guarantees a non-Nothing return value.
        If dsList Is Nothing Then
            dsList = New WeltaRia.DrawingSectionList
        End If


#Region "SadaFoldedPapers"
        ' Or evaluates all nine comparisons without short-circuiting. The result is simply whether
        ' the product type is one of these nine. If the window was Nothing inside WindowInfo_GDD,
        ' iPType keeps the enum's default value and this test depends on whether that value is in
        ' the list.
        If winInfo.iPType = WeltaRia.ProductTypes.RoundTop Or
            winInfo.iPType = WeltaRia.ProductTypes.SlidingPatioDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.FrenchPatioDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.Multi_SlideDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.BayBowWindow Or
            winInfo.iPType = WeltaRia.ProductTypes.Wedge Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHINTERIOR Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHEXTERIOR Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHCOMBO Then


            ' First of the two 3D drawing-page sections that every listed product type receives,
            ' whatever the question answers are.
            newSection = New WeltaRia.DrawingSection(0, "Exterior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            ' DetailsDrawingsID 10 is the ID the base GetParameters receives later for this
            ' section, paired with 11 for the interior page.
            newSection.DetailsDrawingsID = 10
            newSection.Type = WeltaRia.DrawingSectionType.DrawingPages
            newSection.DisplayOrder = 10 '        'Adding the Window we are currently working on
            ' The section is added to the list first and configured afterwards. Every property set
            ' after Add acts on the same section object the list holds.
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Drawing-page sections render in 3D and run the parametric step, unlike the image
            ' sections below, which turn both off.
            newSection.Is3D = True
            newSection.RunParametric = True
            newSection.IsWeb3D = False


        End If

#End Region
#Region "SadaVinylWindowStandard"
        ' Uses exactly the same product-type test as the block above, so the Exterior and Interior
        ' pages are always added together or not at all.
        If winInfo.iPType = WeltaRia.ProductTypes.RoundTop Or
            winInfo.iPType = WeltaRia.ProductTypes.SlidingPatioDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.FrenchPatioDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.Multi_SlideDoor Or
            winInfo.iPType = WeltaRia.ProductTypes.BayBowWindow Or
            winInfo.iPType = WeltaRia.ProductTypes.Wedge Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHINTERIOR Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHEXTERIOR Or
            winInfo.iPType = WeltaRia.ProductTypes.FWHCOMBO Then


            ' Interior page, created with the same constructor flags as the Exterior page but with
            ' DetailsDrawingsID 11 and DisplayOrder 20, so it sorts after the exterior page.
            newSection = New WeltaRia.DrawingSection(0, "Interior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 11
            newSection.Type = WeltaRia.DrawingSectionType.DrawingPages
            newSection.DisplayOrder = 20 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            newSection.Is3D = True
            newSection.RunParametric = True
            newSection.IsWeb3D = False


        End If

#End Region
        ' AndAlso binds tighter than OrElse, so this is two alternatives that differ only in
        ' height (6' 8" or 8' 0"). Both also need the size answer, a 36" width, the client
        ' grouping and the exterior colour. Example: size "Between 10 - 90 lbs", width 36", height
        ' 8' 0", grouping present, exterior "Mystic Ivy" fails the first group on height and
        ' passes the second, so the section is added. With a 7' 0" height neither group passes.
        ' The clientInfo and Groupings null checks come before Contains so that Contains is never
        ' called on Nothing.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Mystic Ivy" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Mystic Ivy" Then
#Region "Exterior_Mystic Ivy_Blue"

            ' Exterior image sections pass True as the constructor's second argument, while the
            ' interior image sections and the drawing pages pass False. That is the only
            ' constructor difference between exterior and interior image sections.
            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            ' All six exterior colour blocks share DetailsDrawingsID 12 and DisplayOrder 30. The
            ' colour answer holds a single value, so at most one of them can match, and the list
            ' gets at most one exterior image.
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' ImageName starts with a backslash and is appended to the images path as is. No
            ' separator is added or removed, so the base path must be in a form that works with a
            ' leading backslash.
            newSection.ImageName = "\Product Tree\myQPetPortalMysticIvy.png"
            ' The path is computed from the window's data access each time, so the same image name
            ' resolves against whatever images location that window reports.
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            ' The PNG is wrapped as a single DrawImage prime inside a layer container named
            ' "DrawingImage", and that container becomes the section's image.
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            ' An image section is static: no 3D and no parametric run, so its content is only the
            ' picture loaded above.
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False


#End Region
        End If

        ' Same size, width, height and grouping test as the Mystic Ivy block. Only the exterior
        ' colour literal "Sapphire" and the image file differ.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Sapphire" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Sapphire" Then
#Region "Exterior_Sapphire_Blue"

            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Each exterior colour maps to its own PNG here. Natural Cotton, Steel Gray, Midnight
            ' and Ultra Pure White reuse the same files as their interior counterparts.
            newSection.ImageName = "\Product Tree\myQPetPortalSapphire.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False


#End Region
        End If

        ' Exterior Natural Cotton, using the same two-height structure, so either a 6' 8" or an 8'
        ' 0" height selects it when all other conditions hold.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Natural Cotton" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Natural Cotton" Then
#Region "Exterior_Natural Cotton_Green"

            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Same file as the interior Natural Cotton section. When both colour answers are
            ' Natural Cotton, the exterior section (ID 12) and the interior section (ID 13) show
            ' the same image.
            newSection.ImageName = "\Product Tree\myQPetPortalNaturalCotton.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False


#End Region
        End If

        ' Interior blocks test the QV6 interior colour answer instead of QV5. The exterior and
        ' interior choices are independent, so one exterior and one interior section can both be
        ' added in the same call.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Natural Cotton" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Natural Cotton" Then
#Region "Interior_Natural Cotton_Green"

            ' Interior image sections use DetailsDrawingsID 13 and DisplayOrder 40 and pass False
            ' as the second constructor argument. All four interior colour blocks share these
            ' values.
            newSection = New WeltaRia.DrawingSection(0, "myQ Interior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 13
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 40 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            newSection.ImageName = "\Product Tree\myQPetPortalNaturalCotton.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False


#End Region
        End If

        ' Four alternatives: two heights times two colours. An interior answer of "Primed" gives
        ' the same Ultra Pure White image as "Ultra Pure White". Example: height 6' 8" with
        ' "Primed" passes the second group.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Ultra Pure White" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Primed" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Ultra Pure White" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Primed" Then
#Region "Interior_Ultra Pure White"

            newSection = New WeltaRia.DrawingSection(0, "myQ Interior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 13
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 40 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' "Primed" has no image of its own, so it is shown with this file.
            newSection.ImageName = "\Product Tree\myQPetPortalUltraPureWhite.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False


#End Region
        End If

        ' Interior Steel Gray, matched for either height, with the same grouping and size
        ' requirements as the other colour blocks.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Steel Gray" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Steel Gray" Then
#Region "Interior_Steel Gray"

            newSection = New WeltaRia.DrawingSection(0, "myQ Interior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 13
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 40 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Same PNG as the exterior Steel Gray block further down.
            newSection.ImageName = "\Product Tree\myQPetPortalSteelGray.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False

#End Region
        End If
        ' Interior Midnight. An interior colour that none of the four interior blocks lists adds
        ' no interior image section at all.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Midnight" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = "Midnight" Then
#Region "Interior_Midnight_Black"

            newSection = New WeltaRia.DrawingSection(0, "myQ Interior", False, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 13
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 40 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            newSection.ImageName = "\Product Tree\myQPetPortalMidnight.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False

#End Region
        End If

        ' Exterior Steel Gray sits after the interior blocks in the method, so it is appended
        ' after them. Its DisplayOrder of 30 still groups it with the other exterior images.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Steel Gray" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Steel Gray" Then
#Region "Exterior_Steel Gray"

            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Reuses the interior Steel Gray file.
            newSection.ImageName = "\Product Tree\myQPetPortalSteelGray.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False

#End Region
        End If

        ' Exterior Midnight, under the same two-height rule.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Midnight" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Midnight" Then
#Region "Exterior_Midnight_Black"

            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30 '        'Adding the Window we are currently working on
            dsList.Add(newSection)
            newSection.Windows.Add(SourceWindow)
            ' Same file as the interior Midnight section.
            newSection.ImageName = "\Product Tree\myQPetPortalMidnight.png"
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName
            Dim simpleImage As New DrawImage(strPath)
            Dim partImage As New LayerContainer("DrawingImage")
            partImage.AddPrime(simpleImage)
            newSection.Image = partImage
            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False

#End Region
        End If

        ' Mirrors the interior Ultra Pure White block: four alternatives, with "Primed" on the
        ' exterior also shown as Ultra Pure White.
        If winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Ultra Pure White" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "6' 8""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Primed" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Ultra Pure White" OrElse
            winInfo.QV2_myQPetPortal_WhatsizeisyourpoochAnswer = "Between 10 - 90 lbs" AndAlso
            winInfo.QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = "36""" AndAlso
            winInfo.QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = "8' 0""" AndAlso
            clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing AndAlso
            clientInfo.Groupings.Contains(New Guid("e05c0937-03f4-4f08-b363-791eb080410c"), "CGIMYQ", "") AndAlso
            winInfo.QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = "Primed" Then
#Region "Exterior_Ultra Pure White"


            newSection = New WeltaRia.DrawingSection(0, "myQ Exterior", True, False, True, False, False)
            newSection.DesignPointDetail = False
            newSection.DetailsDrawingsID = 12
            newSection.Type = WeltaRia.DrawingSectionType.Image
            newSection.DisplayOrder = 30  '        'Adding the Window we are currently working on

            ' Added before the image is attached. The returned list holds this section with the
            ' image set by the steps below.
            dsList.Add(newSection)

            newSection.Windows.Add(SourceWindow)
            newSection.ImageName = "\Product Tree\myQPetPortalUltraPureWhite.png"


            ' The same path is built here, by concatenating the images path with the
            ' leading-backslash name.
            Dim strPath As String = SourceWindow.DataAccess.ConfiguratorImagesRelativePath & newSection.ImageName


            Dim simpleImage As New DrawImage(strPath)


            Dim partImage As New LayerContainer("DrawingImage")


            partImage.AddPrime(simpleImage)
            ' The container is the only image content. Is3D and RunParametric are turned off next,
            ' as in the other image sections.
            newSection.Image = partImage

            newSection.Is3D = False
            newSection.RunParametric = False
            newSection.IsWeb3D = False

#End Region
        End If

        ' When neither the product type nor any answer set matches, the result is exactly the base
        ' list, or an empty list if the base returned Nothing.
        Return dsList '        'Done creating the sections.  Return the DrawingSection list we have created
    End Function

#End Region

    ''' <summary>
    ''' Holder that only keeps the window reference it is given. Nothing in this class reads it.
    ''' </summary>
    Private Class WindowInfo_GPN
        Public oWindow As WeltaRia.AWindow

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
    End Class

    ''' <summary>
    ''' Holder that only stores the grille app reference.
    ''' </summary>
    Private Class GrilleAppInfo_GPN
        Public ga As WeltaRia.AGrilleApp

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    ''' <summary>
    ''' Holder that only stores the wrapping reference.
    ''' </summary>
    Private Class WrapInfo_GPN
        Public oWrap As WeltaRia.AVSAWrapping

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    ''' <summary>
    ''' Holder that only stores the window set reference, which may be Nothing.
    ''' </summary>
    Private Class WindowSetInfo_GPN
        Public windowSet As WeltaRia.AWindowset

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

    ''' <summary>
    ''' Holder that only stores the window group reference, which may be Nothing.
    ''' </summary>
    Private Class WindowGroupInfo_GPN
        Public windowGroup As WeltaRia.AWindowGroup

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
    End Class

    ''' <summary>
    ''' Second holder set with the same shape as the one above: each class stores the single
    ''' reference passed to its constructor and does no other work.
    ''' </summary>
    Private Class WindowInfo_GPS
        Public oWindow As WeltaRia.AWindow

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the grille app reference.
    ''' </summary>
    Private Class GrilleAppInfo_GPS
        Public ga As WeltaRia.AGrilleApp

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the wrapping reference.
    ''' </summary>
    Private Class WrapInfo_GPS
        Public oWrap As WeltaRia.AVSAWrapping

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the window set reference.
    ''' </summary>
    Private Class WindowSetInfo_GPS
        Public windowSet As WeltaRia.AWindowset

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the window group reference.
    ''' </summary>
    Private Class WindowGroupInfo_GPS
        Public windowGroup As WeltaRia.AWindowGroup

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of the one window's product type and its five question answers, taken once in the
    ''' constructor. The answers are the backend names of the current answers, which are the strings
    ''' GetDetailDrawings compares against.
    ''' </summary>
    Private Class WindowInfo_GDD
        Public oWindow As WeltaRia.AWindow
        ''' <summary>
        ''' Assigning Nothing to an enum gives its default value. The field keeps that value when
        ''' the window is Nothing.
        ''' </summary>
        Public iPType As WeltaRia.ProductTypes = Nothing
        Public Group1_myQPetPortal As WeltaRia.QuestionGroup
        Public Q2_myQPetPortal_Whatsizeisyourpooch As WeltaRia.Question
        ''' <summary>
        ''' Each answer string stays Nothing when its question is never found. In VB string
        ''' comparison Nothing equals "", so any condition testing that answer against a non-empty
        ''' literal is False and no section is added.
        ''' </summary>
        Public QV2_myQPetPortal_WhatsizeisyourpoochAnswer As String
        Public Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup As WeltaRia.Question
        Public QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer As String
        Public Q4_myQPetPortal_Howtallisthedooryouarereplacing As WeltaRia.Question
        Public QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer As String
        Public Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR As WeltaRia.Question
        Public QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer As String
        Public Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR As WeltaRia.Question
        Public QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer As String

        ''' <summary>
        ''' Returns early on a Nothing window, so iPType keeps its default instead of throwing.
        ''' </summary>
        <WeltaRia.JitInPKCaching()>
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then
                Exit Sub
            End If
            iPType = oWindow.ProductType
        End Sub

        ''' <summary>
        ''' Looks questions up by exact group and question text. A change in wording on the window's
        ''' question definitions would leave the matching field Nothing.
        ''' </summary>
        <WeltaRia.JitInPKCaching()>
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then
                Exit Sub
            End If
            ' The group is looked up on this window first. If it is missing, the five question
            ' fields stay Nothing and only the parent-window fallback below can fill them.
            Group1_myQPetPortal = oWindow.QuestionGroups("myQ Pet Portal")
            If Group1_myQPetPortal IsNot Nothing Then
                Q2_myQPetPortal_Whatsizeisyourpooch = Group1_myQPetPortal.Questions("What size is your pooch?")
                Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup = Group1_myQPetPortal.Questions("How wide is the door you are replacing? (round up)")
                Q4_myQPetPortal_Howtallisthedooryouarereplacing = Group1_myQPetPortal.Questions("How tall is the door you are replacing?")
                Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR = Group1_myQPetPortal.Questions("What color would you like for the door EXTERIOR?")
                Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR = Group1_myQPetPortal.Questions("What color would you like for the door INTERIOR?")
            End If
            ' Fallback for each question not found on the window itself: it asks the parent
            ' window, by the same group and question text, and only for fields that are still
            ' Nothing. A question found locally is never replaced by the parent's.
            If oWindow.ParentWindow IsNot Nothing Then
                ' foundGroup is only an output slot for FindQuestion and is reused for every call.
                ' Its value is overwritten and never read afterwards.
                Dim foundGroup As WeltaRia.QuestionGroup = Nothing
                If Q2_myQPetPortal_Whatsizeisyourpooch Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("myQ Pet Portal", "What size is your pooch?", foundGroup, Q2_myQPetPortal_Whatsizeisyourpooch)
                End If
                If Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("myQ Pet Portal", "How wide is the door you are replacing? (round up)", foundGroup, Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup)
                End If
                If Q4_myQPetPortal_Howtallisthedooryouarereplacing Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("myQ Pet Portal", "How tall is the door you are replacing?", foundGroup, Q4_myQPetPortal_Howtallisthedooryouarereplacing)
                End If
                If Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("myQ Pet Portal", "What color would you like for the door EXTERIOR?", foundGroup, Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR)
                End If
                If Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("myQ Pet Portal", "What color would you like for the door INTERIOR?", foundGroup, Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR)
                End If
            End If
            ' Runs after both lookup passes, so an answer can come from this window or from the
            ' parent. Each answer is copied only when its question object exists.
            If Q2_myQPetPortal_Whatsizeisyourpooch IsNot Nothing Then
                QV2_myQPetPortal_WhatsizeisyourpoochAnswer = Q2_myQPetPortal_Whatsizeisyourpooch.CurrentAnswerBackendName
            End If
            If Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup IsNot Nothing Then
                QV3_myQPetPortal_HowwideisthedooryouarereplacingroundupAnswer = Q3_myQPetPortal_Howwideisthedooryouarereplacingroundup.CurrentAnswerBackendName
            End If
            If Q4_myQPetPortal_Howtallisthedooryouarereplacing IsNot Nothing Then
                QV4_myQPetPortal_HowtallisthedooryouarereplacingAnswer = Q4_myQPetPortal_Howtallisthedooryouarereplacing.CurrentAnswerBackendName
            End If
            If Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR IsNot Nothing Then
                QV5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIORAnswer = Q5_myQPetPortal_WhatcolorwouldyoulikeforthedoorEXTERIOR.CurrentAnswerBackendName
            End If
            If Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR IsNot Nothing Then
                QV6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIORAnswer = Q6_myQPetPortal_WhatcolorwouldyoulikeforthedoorINTERIOR.CurrentAnswerBackendName
            End If
        End Sub

        ''' <summary>
        ''' oWindow must be assigned before the two init calls because both read it, and both return
        ''' early when it is Nothing.
        ''' </summary>
        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the grille app reference. GetDetailDrawings builds it but bases no decision on
    ''' it.
    ''' </summary>
    Private Class GrilleAppInfo_GDD
        Public ga As WeltaRia.AGrilleApp

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
        End Sub
    End Class

    ''' <summary>
    ''' Stores only the window's wrapping reference.
    ''' </summary>
    Private Class WrapInfo_GDD
        Public oWrap As WeltaRia.AVSAWrapping

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
            Me.oWrap = oWrap
        End Sub
    End Class

    ''' <summary>
    ''' Stores the window set reference, which is Nothing when the window has no parent window set.
    ''' </summary>
    Private Class WindowSetInfo_GDD
        Public windowSet As WeltaRia.AWindowset

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowSet As WeltaRia.AWindowset)
            Me.windowSet = windowSet
        End Sub
    End Class

    ''' <summary>
    ''' Stores the window group reference, which is Nothing whenever the window set or its parent
    ''' group is missing.
    ''' </summary>
    Private Class WindowGroupInfo_GDD
        Public windowGroup As WeltaRia.AWindowGroup

        <WeltaRia.JitInPKCaching()>
        Public Sub New(ByVal windowGroup As WeltaRia.AWindowGroup)
            Me.windowGroup = windowGroup
        End Sub
    End Class

End Class

'namespace
