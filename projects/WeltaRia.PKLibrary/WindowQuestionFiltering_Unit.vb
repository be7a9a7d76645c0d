Imports System.Data.SqlClient
Imports ZALDETIA.UserClass
Imports ZALDETIA.LookupClass
Imports ZALDETIA.DataLayer
Imports ZALDETIA.ProjectClass
Imports ZALDETIA.ReportGenerator
Imports WeltaRia.VSAPKLibrary

'**************************************************************************************************************
'*  Partial Class WindowQuestionFiltering_Unit
'**************************************************************************************************************
Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Public Methods"

#End Region

End Class
