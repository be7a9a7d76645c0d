'*******************************************************************************
'  File:  WindowQuestionFiltering_ClassInstance_Service.vb
'  Desc:  Question Filtering Window
'*******************************************************************************

Partial Public Class WindowQuestionFiltering_Service
    Inherits WeltaRia.VSAPKLibrary

End Class

'*******************************************************************************
'  END OF FILE:  WindowQuestionFiltering_ClassInstance_Service.vb
'*******************************************************************************
