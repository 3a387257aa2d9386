''' <summary>
''' Drives the 読込条件 dialog as the program does: Show runs Form3_Load, the buttons are clicked,
''' and DATA4.ini, pointed at a file of the test's own, is read back.
''' </summary>
Public Class Form3Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own empty
    ''' temporary file, and Dispose deletes it afterwards.
    ''' </summary>
    Private ReadOnly ini As String = Path.GetTempFileName()

    Private Function Open(ParamArray lines() As String) As Form3
        ' The form takes its settings path from this shared variable, so it has to be set before
        ' the form is constructed and loaded.
        sFilePathD = ini
        ' When called with no lines, this leaves the file empty, which is how the tests reach the
        ' form's default values.
        File.WriteAllLines(sFilePathD, lines)
        Dim form As New Form3()
        ' Show raises Load, so the controls already hold the values read from the file when the
        ' form is returned.
        form.Show()
        Return form
    End Function

    Private Function Find(form As Form3, name As String) As Control
        ' Searches nested containers too; a misspelt name throws here rather than returning
        ' Nothing.
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Clicks OK and returns the text of each 入力方法 message box, closing it as it comes up
    ''' (under Mono the box is a form in Application.OpenForms that keeps its text in msgbox_text).
    ''' </summary>
    Private Function ClickOk(form As Form3) As List(Of String)
        Dim shown As New List(Of String)
        ' PerformClick does not return while a message box is open. This timer ticks every 50 ms
        ' on the UI thread, through the box's own message loop, records the box's text and closes
        ' it so the click can finish.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' ToList takes a snapshot first, because closing a box changes
                    ' Application.OpenForms while it is being enumerated.
                    For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Text = "入力方法").ToList()
                        shown.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                        box.Close()
                    Next
                End Sub
            timer.Start()
            ' The Using block stops and disposes the timer once the click returns, so no tick can
            ' fire during later assertions.
            CType(Find(form, "Button1"), Button).PerformClick()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub Opening_shows_the_stored_entries_and_defaults_for_empty_ones()
        Dim stored = Open("250", "800", "40", "1", "", "", "", "", "true")
        ' "true" checks 壁厚と同じ, which copies the wall thickness over the stored 800.
        Assert.Equal({"250", "250", "40"}, {"TextBox1", "TextBox2", "TextBox3"}.Select(Function(n) Find(stored, n).Text))
        Assert.True(CType(Find(stored, "RadioButton1"), RadioButton).Checked)
        Assert.True(CType(Find(stored, "CheckBox1"), CheckBox).Checked)

        Dim empty = Open()
        Assert.Equal({"300", "1000", "50"}, {"TextBox1", "TextBox2", "TextBox3"}.Select(Function(n) Find(empty, n).Text))
        Assert.True(CType(Find(empty, "RadioButton2"), RadioButton).Checked)
        Assert.False(CType(Find(empty, "CheckBox1"), CheckBox).Checked)
    End Sub

    <Fact>
    Public Sub Ok_with_valid_values_keeps_and_writes_them_and_closes()
        Dim form = Open()
        Find(form, "TextBox1").Text = "250"
        Find(form, "TextBox2").Text = "800"
        Find(form, "TextBox3").Text = "40"
        CType(Find(form, "RadioButton1"), RadioButton).Checked = True

        Assert.Empty(ClickOk(form))
        ' These are shared globals, so a later test can see values left from this one.
        Assert.Equal({250.0F, 800.0F, 40.0F}, {MaxWallWdth, MaxClmnWdth, MinWallWdth})
        Assert.Equal(1, AreaFlg)
        Assert.Equal({"250", "800", "40", "1", "", "", "", "", "false"}, File.ReadAllLines(sFilePathD))
        Assert.True(form.IsDisposed)
        Assert.Equal(0, form.Cancelflg)
    End Sub

    ''' <summary>
    ''' In the last case the default maximum of 300 is below a minimum of 400, so each value passes
    ''' its own range check and only the comparison between them fails.
    ''' </summary>
    <Theory>
    <InlineData("TextBox1", "501", "50から500までの数字を入力して下さい。")>
    <InlineData("TextBox2", "99", "100から5000までの数字を入力して下さい。")>
    <InlineData("TextBox3", "abc", "10から400までの数字を入力して下さい。")>
    <InlineData("TextBox3", "400", "最大壁厚は最小壁（柱）厚よりも大きくして下さい。")>
    Public Sub Ok_with_an_invalid_value_says_why_writes_nothing_and_stays_open(box As String, text As String, message As String)
        Dim form = Open()
        Find(form, box).Text = text

        Assert.Contains(message, ClickOk(form))
        ' The file began empty, so a length of zero shows the form wrote nothing.
        Assert.Equal(0, New FileInfo(sFilePathD).Length)
        Assert.True(form.Visible)
        ' The form is closed here so that it does not stay open into the next test.
        form.Close()
    End Sub

    <Fact>
    Public Sub Cancel_sets_Cancelflg_and_closes_without_writing()
        Dim form = Open()
        CType(Find(form, "Button2"), Button).PerformClick()

        Assert.Equal(1, form.Cancelflg)
        Assert.True(form.IsDisposed)
        Assert.Equal(0, New FileInfo(sFilePathD).Length)
    End Sub

    <Fact>
    Public Sub Same_as_wall_thickness_copies_it_into_the_column_width()
        Dim form = Open()
        Find(form, "TextBox1").Text = "123"
        CType(Find(form, "CheckBox1"), CheckBox).Checked = True

        Assert.Equal("123", Find(form, "TextBox2").Text)
        form.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test, once the form has finished with the file.
        File.Delete(ini)
    End Sub
End Class
