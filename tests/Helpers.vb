Imports System.Reflection

''' <summary>What the tests need to start the program as its users do and to answer its dialogs.</summary>
Module Helpers
    Public Function dataFile(ByVal sName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    Private ReadOnly sIniFile As String = Path.ChangeExtension(GetType(Trimble.TPS.Tools.IniFile).Assembly.Location, "ini")

    Public Sub writeIni(ByVal sText As String)
        File.WriteAllText(sIniFile, sText.Replace("|", vbLf))
    End Sub

    ''' <summary>Starts the program with this ini file, its lines separated by "|".</summary>
    Public Function startProgram(ByVal sIni As String) As FM_ESRI_Bkgnd.frmMain
        writeIni(sIni)
        Dim frm As New FM_ESRI_Bkgnd.frmMain
        frm.Show()
        Return frm
    End Function

    Public Function readIni() As String
        Return File.ReadAllText(sIniFile)
    End Function

    Public Function newFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName().Replace(".", ""))).FullName
    End Function

    Public Function field(ByVal obj As Object, ByVal sName As String) As Object
        Return obj.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function

    ''' <summary>Calls a method that is not public, such as a timer's handler or a control's OnKeyDown.</summary>
    Public Sub invoke(ByVal obj As Object, ByVal type As Type, ByVal sName As String, ByVal ParamArray args() As Object)
        type.GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(obj, args)
    End Sub

    ''' <summary>Gives an argument as if the program had been started with NAME=value.</summary>
    Public Sub setArgument(ByVal frm As FM_ESRI_Bkgnd.frmMain, ByVal sName As String, ByVal sValue As String)
        CType(field(field(frm, "cmd"), "values"), Dictionary(Of String, String))(sName) = sValue
    End Sub

    ''' <summary>Runs the action while answering the dialogs it opens: message boxes are closed and
    ''' their texts returned; the file dialog is given the file names and opened.</summary>
    Public Function answerDialogs(ByVal action As Action, Optional ByVal sFileNames As String = "") As String
        Dim sMessages As String = ""
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     Dim msg As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                     If msg IsNot Nothing Then
                                         sMessages &= msg.GetValue(f) & vbLf
                                         f.Close()
                                     ElseIf f.Text = "Open" Then
                                         f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFileNames
                                         f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Dispose()
        End Try
        Return sMessages
    End Function

    ''' <summary>Lets the form's timers and events run.</summary>
    Public Sub pump(ByVal dSeconds As Double)
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(dSeconds)
        Do While DateTime.Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Module
