' Runs the built ppcsend.exe under mono on an X display. All cases are in one class, so they don't
' run in parallel on the fixed port.
Public Class PpcsendTests

	Private Shared ReadOnly Exe As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../src/bin/Debug/net48/ppcsend.exe"))

	' Starts a copy of ppcsend.exe in a new folder with the given ip.txt and send.txt (Nothing: no such
	' file) and returns the title of its message box and what a listener on 127.0.0.1:7028 received
	' (Nothing: no connection arrived).
	Private Shared Function Run(ip As String, send As String, Optional listen As Boolean = True) As (Title As String, Received As String)
		Dim folder As String = Directory.CreateTempSubdirectory.FullName
		File.Copy(Exe, Path.Combine(folder, "ppcsend.exe"))
		If ip IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "ip.txt"), ip)
		If send IsNot Nothing Then File.WriteAllText(Path.Combine(folder, "send.txt"), send)
		Dim listener As New TcpListener(IPAddress.Loopback, 7028)
		If listen Then listener.Start()
		Dim app As Process = Process.Start("mono", Path.Combine(folder, "ppcsend.exe"))
		Try
			Dim title As String = ""
			For i As Integer = 1 To 60
				Dim search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name CF2 getwindowname") With {.RedirectStandardOutput = True})
				title = search.StandardOutput.ReadToEnd.Trim
				search.WaitForExit()
				If title <> "" Then Exit For
				Threading.Thread.Sleep(500)
			Next
			If Not (listen AndAlso listener.Pending) Then Return (title, Nothing)
			Using client As TcpClient = listener.AcceptTcpClient, reader As New StreamReader(client.GetStream)
				Return (title, reader.ReadToEnd)
			End Using
		Finally
			app.Kill()
			app.WaitForExit()
			listener.Stop()
			Directory.Delete(folder, True)
		End Try
	End Function

	<Fact>
	Public Sub SendsNonEmptyLinesToTrimmedAddress()
		Assert.Equal(("提示CF2", "a#b#{sendcompleted}"), Run(" 127.0.0.1 ", "a" & vbLf & vbLf & "b" & vbLf))
	End Sub

	<Fact>
	Public Sub WithNoRecordsSendsNothingToLoopback()
		Assert.Equal(("提示CF2", ""), Run("", vbLf & vbLf))
	End Sub

	<Fact>
	Public Sub MissingFileIsReportedBeforeConnecting()
		Assert.Equal(("错误CF2", Nothing), Run(Nothing, "a"))
		Assert.Equal(("错误CF2", Nothing), Run("127.0.0.1", Nothing))
	End Sub

	<Fact>
	Public Sub UnreachableServerIsReported()
		Assert.Equal("错误CF2", Run("127.0.0.1", "a", listen:=False).Title)
	End Sub

End Class
