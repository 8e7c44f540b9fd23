' Stand-in for the CRM host's SDK, which can't be had. Its database is a plain-text file: the first
' line names the group fields, each further line is one group, values separated by tabs. The first
' field is the group's name.
Namespace Act.Framework

	''' <summary>
	''' A database session: LogOn reads the groups and group fields of the database file for the
	''' user; this stand-in keeps no users, so any user name logs on.
	''' </summary>
	Public Class ActFramework
		Private m_Fields As Groups.GroupFieldDescriptor()
		Private m_Groups As New Groups.GroupList()

		Public Sub LogOn(ByVal DatabasePath As String, ByVal UserName As String)
			Dim Lines As String() = IO.File.ReadAllLines(DatabasePath)
			Dim Names As String() = Lines(0).Split(ControlChars.Tab)
			ReDim m_Fields(Names.Length - 1)
			For i As Integer = 0 To Names.Length - 1
				m_Fields(i) = New Groups.GroupFieldDescriptor(Names(i))
			Next
			m_Groups.Clear()
			For Each Line As String In Lines.Skip(1)
				If Line.Trim() = "" Then Continue For
				Dim Values As String() = Line.Split(ControlChars.Tab)
				Dim G As New Groups.Group With {.Name = Values(0)}
				For i As Integer = 0 To Math.Min(Names.Length, Values.Length) - 1
					m_Fields(i).SetValue(G, Values(i))
				Next
				m_Groups.Add(G)
			Next
		End Sub

		Public ReadOnly Property Groups() As Groups.GroupList
			Get
				Return m_Groups
			End Get
		End Property

		Public ReadOnly Property GroupFields() As Groups.GroupFieldDescriptor()
			Get
				Return m_Fields
			End Get
		End Property

		Public Function GetGroupField(ByVal DisplayName As String) As Groups.GroupFieldDescriptor
			Return m_Fields.FirstOrDefault(Function(F) F.DisplayName = DisplayName)
		End Function
	End Class

End Namespace

Namespace Act.Framework.Groups

	''' <summary>A group with its field values; a field that the group has no value for is missing.</summary>
	Public Class Group
		Friend ReadOnly Values As New Dictionary(Of String, Object)

		Friend Name As String

		Public Overrides Function ToString() As String
			Return Name
		End Function
	End Class

	''' <summary>The groups of the database, bindable to controls.</summary>
	Public Class GroupList
		Inherits BindingList(Of Group)
	End Class

	''' <summary>A group field: reads and writes its value in a group.</summary>
	Public Class GroupFieldDescriptor
		Private m_Name As String

		Public Sub New(ByVal DisplayName As String)
			m_Name = DisplayName
		End Sub

		Public ReadOnly Property DisplayName() As String
			Get
				Return m_Name
			End Get
		End Property

		Public Function GetValue(ByVal G As Group) As Object
			Dim V As Object = Nothing
			G.Values.TryGetValue(m_Name, V)
			Return V
		End Function

		Public Sub SetValue(ByVal G As Group, ByVal Value As Object)
			G.Values(m_Name) = Value
		End Sub

		Public Overrides Function ToString() As String
			Return m_Name
		End Function
	End Class

End Namespace

Namespace Act.Framework.Database

	''' <summary>The kinds of field data a bound control can ask for.</summary>
	Public Enum FieldDataType
		Character
		Number
	End Enum

End Namespace
