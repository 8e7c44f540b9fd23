Imports System.Reflection
Imports Fenmelix.Group_ChartBar

Public Class GroupChartBarTests

	''' <summary>
	''' North holds 40, South a non-numeric "abc", West -20, and East has only its name, so its
	''' Score is missing.
	''' </summary>
	Private Const Database As String = "Group Name" & vbTab & "Score" & vbLf & "North" & vbTab & "40" & vbLf & "South" & vbTab & "abc" & vbLf & "West" & vbTab & "-20" & vbLf & "East" & vbLf

	''' <summary>
	''' The bar's polling timer, read by reflection as it is not public.
	''' </summary>
	Private Shared Function TimerOf(ByVal Bar As cBar) As Timer
		Return CType(GetType(cBar).GetProperty("Timer1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Bar), Timer)
	End Function

	<Fact>
	Public Sub BarShowsTheCurrentGroupsValueAndFollowsTheCurrentGroup()
		Using Host As New BarHost(Database, "Score")
			Assert.Equal(40, Host.Bar.Value)
			Host.Manager.Position = 2
			Assert.Equal(-20, Host.Bar.Value)
			' A non-numeric value and a missing one show 0.
			Host.Manager.Position = 1
			Assert.Equal(0, Host.Bar.Value)
			' Passing through North (40) first shows that the 0 for East comes from the missing
			' value and is not left over from South.
			Host.Manager.Position = 0
			Host.Manager.Position = 3
			Assert.Equal(0, Host.Bar.Value)
			' BarHost's default turns field monitoring off, so no polling runs.
			Assert.False(TimerOf(Host.Bar).Enabled)
		End Using
	End Sub

	<Fact>
	Public Sub BarIsNeverSmallerThanFourByFour()
		Using Host As New BarHost(Database, "Score")
			Host.Bar.Size = New Size(2, 1)
			' Both sides are raised to at least 4.
			Assert.Equal(New Size(4, 4), Host.Bar.Size)
		End Using
	End Sub

	<Fact>
	Public Sub MonitoredFieldIsPolledAndAChangedValueRedrawn()
		Using Host As New BarHost(Database, "Score", Monitor:=True)
			Assert.True(TimerOf(Host.Bar).Enabled)
			Assert.Equal(1000, TimerOf(Host.Bar).Interval)
			' The value changes inside the group without any event reaching the bar, so only a
			' timer tick can pick it up; 100 pumps of 20 ms each span two seconds or more, enough
			' for at least one one-second tick.
			Host.Bar.GroupFieldDescriptor.SetValue(Host.Framework.Groups(0), "55")
			Host.Pump(100)
			Assert.Equal(55, Host.Bar.Value)
		End Using
	End Sub

	<Fact>
	Public Sub ExpiredTrialKeepsTheBarAtZeroAndStopsPolling()
		' Prepare runs after the registry is cleaned and before the bar connects: a first run 40
		' days back exceeds the 30-day trial, and a last run yesterday is not in the future.
		Using Host As New BarHost(Database, "Score", Monitor:=True, Prepare:=Sub() BarHost.WriteTrialDates(Now.AddDays(-40), Now.AddDays(-1)))
			Assert.Equal(0, Host.Bar.Value)
			' The first tick finds the trial expired and stops the polling.
			Host.Pump(100)
			Assert.False(TimerOf(Host.Bar).Enabled)
			Host.Manager.Position = 2
			' Moving to West (-20) still shows 0 after expiry.
			Assert.Equal(0, Host.Bar.Value)
		End Using
	End Sub

	<Fact>
	Public Sub TamperedTrialDataAndAClockSetBackThrow()
		Try
			BarHost.CleanRegistry()
			' A last-run date with no first run is rejected, and so is a first run with no last
			' run.
			BarHost.WriteTrialDates(Nothing, Now.AddDays(-1))
			Assert.Throws(Of RegistrationException)(Function() New clsLock(cAppName, cSoftwareCode))
			BarHost.CleanRegistry()
			BarHost.WriteTrialDates(Now.AddDays(-3), Nothing)
			Assert.Throws(Of RegistrationException)(Function() New clsLock(cAppName, cSoftwareCode))
			' The first run is kept, and a last run two days ahead of now makes the clock look set
			' back.
			BarHost.WriteTrialDates(Now.AddDays(-3), Now.AddDays(2))
			Assert.Throws(Of RegistrationException)(Function() New clsLock(cAppName, cSoftwareCode))
		Finally
			BarHost.CleanRegistry()
		End Try
	End Sub

End Class
