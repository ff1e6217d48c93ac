Imports System.Reflection

' The forms, the working folder and the files of these tests are shared, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestSupport

    Function NewTempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dicomtest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ReadOnly Property Latin1 As System.Text.Encoding
        Get
            Return System.Text.Encoding.GetEncoding(28591)
        End Get
    End Property

    ''' <summary>Runs a program to its end and returns what it printed, one character a byte.</summary>
    Function Run(ByVal file As String, ByVal args As String) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.StandardOutputEncoding = Latin1
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>
    ''' dcmdump's value of one tag in a file, e.g. "P001" or "3". Text in ISO 2022 IR 13 / IR 87 is decoded:
    ''' JIS X 0201 bytes, and JIS X 0208 between ESC $ B and ESC ( B or ESC ( J.
    ''' </summary>
    Function DumpValue(ByVal file As String, ByVal tag As String) As String
        Dim line As String = Run("dcmdump", "-Un +L +P " & tag & " """ & file & """")
        Dim open As Integer = line.IndexOf("[")
        If open < 0 Then Return line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(2)
        Dim value As String = ""
        For Each part As String In line.Substring(open + 1, line.LastIndexOf("]") - open - 1).Split(ChrW(27))
            If part.StartsWith("$B") Then
                value &= System.Text.Encoding.GetEncoding("iso-2022-jp").GetString(Latin1.GetBytes(ChrW(27) & part & ChrW(27) & "(B"))
            Else
                value &= System.Text.Encoding.GetEncoding("shift_jis").GetString(Latin1.GetBytes(If(part.StartsWith("("), part.Substring(2), part)))
            End If
        Next
        Return value
    End Function

    ''' <summary>Runs action, answering each message box it shows, and returns their texts.</summary>
    Function AnswerMessageBoxes(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
                        If f.GetType().Name = "MessageBoxForm" Then
                            texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                            f.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>Raises a protected On... event method of a control, as a key or a click would.</summary>
    Sub Raise(ByVal control As Control, ByVal method As String, ByVal args As EventArgs)
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(control, {args})
    End Sub

End Module
