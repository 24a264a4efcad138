' Stand-in for the receiving server, the PC-side data receiver that ppcsend sends to, which is not
' in this repository. It takes one connection after another on port 7028 and prints each record
' that ppcsend sent, then how many it received. It sends no reply and keeps no settings.
Module receiver

	Public Sub Main()
		Dim listener As New TcpListener(IPAddress.Loopback, 7028)
		listener.Start()
		While True
			Using client As TcpClient = listener.AcceptTcpClient, data As New MemoryStream
				client.GetStream.CopyTo(data)
				' ppcsend encodes with Encoding.Default, so the same code page decodes it.
				Dim records As String() = Encoding.Default.GetString(data.ToArray).Replace("{sendcompleted}", "").Split(New Char() {"#"c}, StringSplitOptions.RemoveEmptyEntries)
				For Each record As String In records
					Console.WriteLine(record)
				Next
				Console.WriteLine("received " & records.Length & " records")
			End Using
		End While
	End Sub

End Module
