' Stand-in for the CRM host's SDK: the component that hands a layout's group list to its bound
' controls, the interfaces and attributes that the host reads off a plug-in control, and the base of
' a layout control's designer.
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace Act.Framework.ComponentModel

	''' <summary>The layout's group list. The host connects it to a database session, which raises Connected.</summary>
	Public Class GroupListComponent
		Inherits Component

		Private m_List As Groups.GroupList

		Public Event Connected()

		Public ReadOnly Property GroupList() As Groups.GroupList
			Get
				Return m_List
			End Get
		End Property

		Public Sub Connect(ByVal Framework As ActFramework)
			m_List = Framework.Groups
			RaiseEvent Connected()
		End Sub
	End Class

	''' <summary>A control that shows one group field of the layout's current group.</summary>
	Public Interface IGroupFieldBoundControl
		Property GroupListComponent() As GroupListComponent
		Property GroupFieldDescriptor() As Groups.GroupFieldDescriptor
		Function GetFieldTypeFilter() As Database.FieldDataType()
	End Interface

	Public Interface IUpdateableComponent
		Sub UpdateValue()
	End Interface

End Namespace

Namespace Act.Shared.ComponentModel

	''' <summary>Marks a control that the layout designer offers in its toolbox.</summary>
	<AttributeUsage(AttributeTargets.Class)>
	Public Class CustomControlAttribute
		Inherits Attribute

		Public Sub New(ByVal Value As Boolean)
		End Sub
	End Class

	''' <summary>Marks a control that takes part in the layout's tab order.</summary>
	<AttributeUsage(AttributeTargets.Class)>
	Public Class TabableAttribute
		Inherits Attribute

		Public Sub New(ByVal Value As Boolean)
		End Sub
	End Class

	''' <summary>Marks a control whose toolbox name is its shared LayoutToolboxFriendlyName property.</summary>
	<AttributeUsage(AttributeTargets.Class)>
	Public Class LayoutToolboxItemFriendlyNameAttribute
		Inherits Attribute
	End Class

	''' <summary>The designer of a control placed in the layout designer.</summary>
	Public Class LayoutControlDesigner
		Inherits ControlDesigner

		' A control dropped from the toolbox gets its defaults here. Mono's ComponentDesigner
		' throws NotImplementedException in InitializeNewComponent, so this does the host's part.
		Public Overrides Sub InitializeNewComponent(ByVal defaultValues As IDictionary)
#Disable Warning BC40000
			OnSetComponentDefaults()
#Enable Warning BC40000
		End Sub
	End Class

End Namespace
