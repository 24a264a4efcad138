' Sends the non-empty lines of send.txt to a TCP server on port 7028, using the address on the
' first line of ip.txt; both files sit in the executable's folder. Main checks that both files
' exist, connects, then builds one message and writes it in a single call. It reports the outcome
' in a message box. A separate resource module creates one ResourceManager on first use, caches it
' and stores an optional culture.
Imports System.Net.Sockets
Imports System.Text
Imports System.IO


Module ppcsend

	Public Sub Main()
		' Both input files are found from the assembly's folder, not from the working directory.
		Dim curpath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
		Dim ipfile = (curpath & "\ip.txt")
		Dim datafile = (curpath & "\send.txt")
		If Not File.Exists(ipfile) Then
			MsgBox("未找到文件" & ipfile & "。", MsgBoxStyle.OkOnly, "错误CF2")
			Exit Sub
		End If
		If Not File.Exists(datafile) Then
			MsgBox("未找到文件" & datafile & "。", MsgBoxStyle.OkOnly, "错误CF2")
			Exit Sub
		End If
		Dim ip As String = ""
		Dim sendcount As Int32
		Dim remoteTCP As TcpClient = Nothing
		Dim fs As StreamReader = Nothing
		Try
			Dim fsip As StreamReader = File.OpenText(ipfile)
			ip = fsip.ReadLine
			' Len of Nothing is 0, so an empty ip.txt also falls back to the loopback address.
			If Len(ip) > 0 Then
				ip = Trim(ip)
			Else
				ip = "127.0.0.1"
			End If
			fsip.Close()
			remoteTCP = New TcpClient
			' The connection opens before send.txt is read, so an unreachable server fails before
			' any data is read.
			remoteTCP.Connect(ip, 7028)

			fs = File.OpenText(datafile)
			Dim content As String
			Dim senddata As String = ""
			While fs.Peek >= 0
				content = fs.ReadLine
				' Each line ends with "#": lines "a" and "b" give the payload
				' "a#b#{sendcompleted}".
				If Len(content) > 0 Then senddata &= (content & "#") : sendcount += 1
			End While
			' When send.txt has no non-empty lines, nothing is written, yet the success message
			' still reports 0.
			If sendcount > 0 Then
				senddata &= "{sendcompleted}"
				Dim byData As Byte()
				' Encoding.Default is the system's ANSI code page, so the receiver must decode
				' with that same page.
				byData = System.Text.Encoding.Default.GetBytes(senddata)
				remoteTCP.GetStream.Write(byData, 0, byData.Length)
			End If
			fs.Close()
			remoteTCP.Close()
			MsgBox("向服务器" & ip & "发送" & Str(sendcount) & "条数据完毕。", MsgBoxStyle.OkOnly, "提示CF2")

		Catch ex As Exception
			' Any failure, whether on connect or on write, closes what was opened and shows one
			' generic error.
			If fs IsNot Nothing Then fs.Close()
			If remoteTCP IsNot Nothing Then remoteTCP.Close()
			MsgBox("向服务器" & ip & "发送数据失败,请开启后台数据接收或检查网络配置。", MsgBoxStyle.OkOnly, "错误CF2")
		End Try
	End Sub

End Module

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources
        Private _resMgr As System.Resources.ResourceManager
        Private _resCulture As System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <System.ComponentModel.EditorBrowsableAttribute( _
         System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() _
                As System.Resources.ResourceManager
            Get
                ' The manager is built on first access and reused after that.
                If _resMgr Is Nothing Then
                    _resMgr = New System.Resources.ResourceManager( _
                        "ppcsend.Resources", GetType(Resources).Assembly)
                End If
                Return _resMgr
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property
        '  for all resource lookups using this strongly
        '  typed resource class.
        '</summary>
        <System.ComponentModel.EditorBrowsableAttribute( _
         System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As System.Globalization.CultureInfo
            Get
                Return _resCulture
            End Get
            Set(ByVal Value As  _
                            System.Globalization.CultureInfo)
                _resCulture = Value
            End Set
        End Property

    End Module

End Namespace
