''' <summary>
''' Abstract base for one door panel; Width and Depth throw until a subclass overrides them.
''' </summary>
Public MustInherit Class AMultiPanelDoorPanelHelper
	Inherits AProductTypeHelper

	Public Overridable ReadOnly Property Width As Single
		Get
			Throw New NotImplementedException
		End Get
	End Property

	Public Overridable ReadOnly Property Depth As Single
		Get
			Throw New NotImplementedException
		End Get
	End Property

End Class
