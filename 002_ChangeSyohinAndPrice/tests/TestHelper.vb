Imports System.Data.Odbc
Imports System.IO
Imports System.Reflection

''' <summary>
''' テストの共通部分: サンプルデータの読み直しと読み出し、画面のメッセージの記録、
''' FrmStart の接続 (F9) と同じ手順のログイン、画面の非公開メンバーの呼び出し。
''' </summary>
Friend Module TestHelper
    ''' <summary>
    ''' Includes public, non-public, instance and static members, so Private handlers and fields can
    ''' be reached.
    ''' </summary>
    Friend Const ANY_MEMBER As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>start.sh --reset: データベースを schema.sql と data.sql から作り直す</summary>
    Friend Sub GS_ResetDatabase()
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test output to the folder holding All.sln, and the reset script is
        ' found relative to that folder.
        Do Until File.Exists(Path.Combine(dir.FullName, "All.sln"))
            dir = dir.Parent
        Loop
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(dir.FullName, "002_ChangeSyohinAndPrice", "db", "start.sh") & """ --reset") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Standard output is read to the end before WaitForExit, so a full pipe cannot block
            ' the script.
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' A nonzero exit code from the reset fails the test at once.
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    ''' <summary>データベースを直接読む (値は ? のパラメータで渡す)</summary>
    Friend Function GF_Table(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
        Using cn As New OdbcConnection("DSN=DMC For Access"), cmd As New OdbcCommand(sql, cn)
            For Each a As Object In args
                ' ODBC binds positional ? markers, so the names p0, p1 and so on only need to
                ' differ, and args bind in the order given.
                cmd.Parameters.AddWithValue("p" & cmd.Parameters.Count, a)
            Next
            Dim dt As New DataTable
            cn.Open()
            ' The reader is fully loaded into the table before End Using closes the connection.
            dt.Load(cmd.ExecuteReader())
            Return dt
        End Using
    End Function

    ''' <summary>action の間に出たメッセージボックスの本文 (blnWithTitle なら 表題|本文) を記録し、answer で閉じる</summary>
    Friend Function GF_Messages(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK, Optional ByVal blnWithTitle As Boolean = False) As List(Of String)
        Dim found As New List(Of String)
        ' The 100 ms timer fires on the UI thread inside the modal box's message loop, so it can
        ' see and answer boxes that action opens.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                    ' MessageBoxForm and msgbox_text are members of Mono's message
                                    ' box form, and the DialogResult None check records each box
                                    ' only once.
                                    If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None Then
                                        found.Add(If(blnWithTitle, f.Text & "|", "") & CStr(f.GetType().GetField("msgbox_text", ANY_MEMBER).GetValue(f)))
                                        ' Setting DialogResult closes the modal box with that
                                        ' answer.
                                        f.DialogResult = answer
                                    End If
                                Next
                            End Sub
        tm.Start()
        Try
            action()
        Finally
            ' The timer is stopped in Finally so it cannot answer boxes after action returns.
            tm.Stop()
            tm.Dispose()
        End Try
        Return found
    End Function

    ''' <summary>FrmStart の接続 (F9 / 接続ボタンの PS_F9Run) と同じ手順でログインする</summary>
    Friend Function GF_Login(Optional ByVal user As String = "dmcadmin", Optional ByVal dataSource As String = "DMC For SQLServer") As Boolean
        Using frm As New FrmStart
            GF_Call(frm, "FrmStart_Load", frm, EventArgs.Empty)
            CType(GF_Member(frm, "cmbConnect"), ComboBox).SelectedItem = dataSource
            CType(GF_Member(frm, "txtUserID"), TextBox).Text = user
            Return CBool(GF_Call(frm, "PS_F9Run"))
        End Using
    End Function

    Friend Function GF_Member(ByVal o As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(name, ANY_MEMBER)
        If p IsNot Nothing Then Return p.GetValue(o, Nothing)
        Return o.GetType().GetField(name, ANY_MEMBER).GetValue(o)
    End Function

    Friend Function GF_Call(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, ANY_MEMBER).Invoke(o, args)
    End Function
End Module
