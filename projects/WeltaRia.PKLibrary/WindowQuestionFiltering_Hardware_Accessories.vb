Imports WeltaRia.CommonLibrary
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.Interface
Imports WeltaRia.POSUtility

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
  Inherits WeltaRia.VSAPKLibrary

End Class
