''' <summary>
''' Starts the program's own start path (the start form My.Application opens) and logs in, and
''' reads the SQL Server stand-in's data for the tests.
''' </summary>
Friend Module TestProgram
    Friend ReadOnly Property Forms As My.MyProject.MyForms
        Get
            Return My.MyProject.Forms
        End Get
    End Property

    Friend ReadOnly Property Main As FrmIMDataMGR
        Get
            Return Forms.FrmIMDataMGR
        End Get
    End Property

    ''' <summary>The stand-ins' data folder (stubs/up.sh).</summary>
    Friend ReadOnly StubData As String = If(Environment.GetEnvironmentVariable("STUB_DATA"), "/tmp/dorritra-stubs")

    ''' <summary>Shows the start form, which opens the login form, as My.Application does.</summary>
    Friend Sub StartProgram()
        If Ui(Function() Application.OpenForms.OfType(Of FrmStartup)().Any()) Then Return
        Ui(Sub() My.MySettings.Default.UserLoginFlag = "1")
        Ui(Sub() Forms.FrmStartup.Show())
        WaitFor(Function() Application.OpenForms.OfType(Of FrmStartup2)().Any(Function(f) f.Visible))
    End Sub

    Friend Sub LogIn(user As String, password As String, Optional asAdmin As Boolean = True)
        StartProgram()
        Ui(Sub()
               Dim login As FrmStartup2 = Forms.FrmStartup2
               login.Show()
               login.UsernameTextBox.Text = user
               login.PasswordTextBox.Text = password
               login.AdminRadioButton.Checked = asAdmin
               login.UserRadioButton.Checked = Not asAdmin
               login.LoginButton.PerformClick()
           End Sub)
    End Sub

    ''' <summary>Logs in as Admin unless the main window is already open, and waits for its load.</summary>
    Friend Sub EnsureMainWindow()
        If Ui(Function() Application.OpenForms.OfType(Of FrmIMDataMGR)().Any(Function(f) f.Visible)) Then Return
        ' A hidden main window would show again without its load: a new one is opened.
        Ui(Sub() Application.OpenForms.OfType(Of FrmIMDataMGR)().ToList().ForEach(Sub(f) f.Close()))
        SessionData.LicStatus = Nothing
        LogIn("Admin", "Admin")
        WaitFor(Function() SessionData.LicStatus = "False")
    End Sub

    ''' <summary>Raises a form's handler directly, as a click does, for controls behind the licence lock.</summary>
    Friend Sub Raise(form As Object, handler As String)
        form.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

    ''' <summary>Answers the next file dialog with a path through its own file name box and Open button,
    ''' again on each tick until that dialog has closed.</summary>
    Friend Sub AnswerFileDialog(file As String)
        Dim answer As New System.Windows.Forms.Timer With {.Interval = 100}
        Dim box As Form = Nothing
        AddHandler answer.Tick,
            Sub()
                If box Is Nothing Then box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm" AndAlso f.Visible)
                If box Is Nothing Then Return
                If Not box.Visible Then
                    answer.Dispose()
                    Return
                End If
                Dim dialog As Object = box.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                Dim part = Function(name As String) GetType(FileDialog).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)
                CType(part("fileNameComboBox"), ComboBox).Text = file
                CType(part("openSaveButton"), Button).PerformClick()
            End Sub
        answer.Start()
    End Sub

    ''' <summary>The program's connection string, pointed at another catalog.</summary>
    Friend Function ConnectionTo(catalog As String) As String
        Return New SqlConnectionStringBuilder(GlobalVariables.ConnectionString) With {.InitialCatalog = catalog}.ConnectionString
    End Function

    Friend Function Query(sql As String, ParamArray values() As Object) As DataTable
        Dim table As New DataTable()
        Using connection As New SqlConnection(GlobalVariables.ConnectionString),
              adapter As New SqlDataAdapter(sql, connection)
            For i As Integer = 0 To values.Length - 1
                adapter.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Friend Function Scalar(sql As String, ParamArray values() As Object) As Object
        Dim table As DataTable = Query(sql, values)
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function
End Module
