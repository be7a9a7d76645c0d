' The shared functions' constants the unit filters name and no project holds, written from their callers.
Public NotInheritable Class CSSharedConsts

    ''' <summary>The myQ Pet Portal's question group, as the filters and the drawing script name it.</summary>
    Public Const myQ_PetPortalQuestionGroupName As String = "myQ Pet Portal"

    ''' <summary>The myQ Pet Portal's site verification question group.</summary>
    Public Const myQ_PetPortalSiteVerificationQuestionGroupName As String = "myQ Pet Portal Site Verification"

End Class
