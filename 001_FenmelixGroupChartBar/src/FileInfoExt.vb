''' <summary>
''' Thin wrapper over IO.FileInfo. Every property reads from the single FileInfo that the
''' constructor creates.
''' </summary>
Public Class FileInfoExt

	Private m_fFile As IO.FileInfo
	Public Sub New(ByVal File As String)
		m_fFile = New IO.FileInfo(File)
	End Sub
	''' <summary>
	''' Returns the filename without full path and extension
	''' </summary>
	Public ReadOnly Property CoreFileName() As String
		Get
			' Removes the directory, the extension and the separator. For example,
			' "C:\Docs\report.pdf" gives "report".
			' A name without an extension keeps its name.
			Return Replace(m_fFile.FullName.Replace(m_fFile.DirectoryName, ""), m_fFile.Extension, "").Replace(GetFolderSeparator(m_fFile.DirectoryName), "")
		End Get
	End Property
	Public Sub Delete()
		m_fFile.Delete()
	End Sub
	''' <summary>
	''' Indicates wheter the file exists or not
	''' </summary>
	Public ReadOnly Property Exists() As Boolean
		Get
			Return m_fFile.Exists()
		End Get
	End Property
	''' <summary>
	''' Returns the filename with extension
	''' </summary>
	Public ReadOnly Property Name() As String
		Get
			Return m_fFile.Name
		End Get
	End Property
	''' <summary>
	''' WARNING: This is not the default ToString method
	''' </summary>
	Public ReadOnly Property [ToString]() As String
		Get
			' This property hides Object.ToString only when called through a FileInfoExt
			' reference. Calls made through Object still get the default ToString.
			Return CoreFileName
		End Get
	End Property
	''' <summary>
	''' Returns the extension (including the .)
	''' </summary>
	Public ReadOnly Property Extension() As String
		Get
			Return m_fFile.Extension
		End Get
	End Property
	''' <summary>
	''' Returns the full path including the filename
	''' </summary>
	Public ReadOnly Property Fullname() As String
		Get
			Return m_fFile.FullName
		End Get
	End Property
	''' <summary>
	''' Returns the path only, without the filename
	''' </summary>
	Public ReadOnly Property DirectoryName() As String
		Get
			Return m_fFile.DirectoryName
		End Get
	End Property
	''' <summary>
	''' Returns the full drive letter
	''' </summary>
	Public ReadOnly Property GetDriveLetter() As String
		Get
			' Takes the first character only when a colon is present, so "C:\Docs\a.txt" gives
			' "C". Without a colon the getter returns Nothing.
			If m_fFile.FullName.IndexOf(":") > -1 Then
				Return m_fFile.FullName.Substring(0, 1)
			End If
		End Get
	End Property
	''' <summary>
	''' Returns the full path without the drive letter if any
	''' </summary>
	Public ReadOnly Property FullNameWithoutDriveLetter() As String
		Get
			If m_fFile.FullName.IndexOf(":") > -1 Then
				' Drops the first two characters, so "C:\Docs\a.txt" becomes "\Docs\a.txt".
				Return m_fFile.FullName.Substring(2)
			Else
				Return m_fFile.FullName
			End If
		End Get
	End Property

End Class
