Imports Fenmelix.Group_ChartBar

Public Class SupportTests

	<Fact>
	Public Sub CryptoRoundTripsStringsAndFiles()
		Dim Encrypted As String = Crypto.EncryptString("Group ChartBar 2026")
		Assert.NotEqual("Group ChartBar 2026", Encrypted)
		' Throws unless the encrypted text is valid Base64.
		Convert.FromBase64String(Encrypted)
		Assert.Equal("Group ChartBar 2026", Crypto.DecryptString(Encrypted))
		Assert.Equal("", Crypto.EncryptString(""))

		Dim Plain As String = IO.Path.GetTempFileName(), Secret As String = Plain & ".enc", Back As String = Plain & ".dec"
		Try
			' 1000 bytes of the values 0 to 250, repeating.
			Dim Data As Byte() = Enumerable.Range(0, 1000).Select(Function(I) CByte(I Mod 251)).ToArray()
			IO.File.WriteAllBytes(Plain, Data)
			Dim C As New Crypto
			' Longer files already at both targets are replaced, not partly overwritten.
			IO.File.WriteAllBytes(Secret, New Byte(2999) {})
			IO.File.WriteAllBytes(Back, New Byte(2999) {})
			C.EncryptFile(Plain, Secret)
			Assert.NotEqual(Data, IO.File.ReadAllBytes(Secret))
			C.DecryptFile(Secret, Back)
			Assert.Equal(Data, IO.File.ReadAllBytes(Back))
		Finally
			For Each F As String In {Plain, Secret, Back}
				IO.File.Delete(F)
			Next
		End Try
	End Sub

	<Fact>
	Public Sub Rot13ShiftsLettersOnly()
		Dim C As New Crypto
		' ROT13 is its own inverse: letters keep their case, while digits, spaces and punctuation
		' pass unchanged.
		Assert.Equal("Uryyb, Jbeyq! 42", C.EncryptDecryptRot13("Hello, World! 42"))
		Assert.Equal("Hello, World! 42", C.EncryptDecryptRot13("Uryyb, Jbeyq! 42"))
	End Sub

	<Fact>
	Public Sub FileInfoExtGivesTheFilesParts()
		Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "fileinfoext")
		Dim Path As String = IO.Path.Combine(Folder, "report.pdf")
		IO.Directory.CreateDirectory(Folder)
		IO.File.WriteAllText(Path, "x")
		Dim F As New FileInfoExt(Path)
		Assert.Equal("report", F.CoreFileName)
		Assert.Equal("report.pdf", F.Name)
		Assert.Equal(".pdf", F.Extension)
		Assert.Equal(Path, F.Fullname)
		Assert.Equal(Folder, F.DirectoryName)
		' For this path the test expects no drive letter, so FullNameWithoutDriveLetter is the
		' whole path.
		Assert.Null(F.GetDriveLetter)
		Assert.Equal(Path, F.FullNameWithoutDriveLetter)
		Assert.True(F.Exists)
		' A name with no extension is its own core name.
		Assert.Equal("README", New FileInfoExt(IO.Path.Combine(Folder, "README")).CoreFileName)
		F.Delete()
		' A new FileInfoExt is used to check that the file is gone after Delete.
		Assert.False(New FileInfoExt(Path).Exists)
		IO.Directory.Delete(Folder)
	End Sub

	<Fact>
	Public Sub RegistrationCodeIsCheckedAgainstTheUserName()
		' "Ann B" gives "ann", whose digits with offset 40 are 7, 0, 0; the order asks for the second
		' and the first, with an ignored slot between them.
		Dim Info As New FenmelixRegistrationInfo(40, 4, 1, "2,?,1", "xyz") With {.Username = "Ann B"}
		Info.RegCode = "0x7z"
		Assert.True(Info.Registered)
		' A wrong first digit fails, as does a code one character too short and no code at all;
		' none of these throws.
		Info.RegCode = "1x7z"
		Assert.False(Info.Registered)
		Info.RegCode = "0x7"
		Assert.False(Info.Registered)
		Info.RegCode = Nothing
		Assert.False(Info.Registered)
	End Sub

End Class
