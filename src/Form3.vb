' Edits a settings file through state shared with module Hairetsu. On load, the file's lines fill
' sArrayD and set the controls. OK validates the entries, stores them in the module variables and
' sArrayD, then rewrites the file. Cancel sets Cancelflg to 1 so the caller can tell how the form
' closed.
Imports System.IO
Imports System.Text

Public Class Form3
    Private _Cancelflg As Integer
    Public Property Cancelflg() As Integer
        Get
            Return _Cancelflg
        End Get
        Set(ByVal Value As Integer)
            _Cancelflg = Value
        End Set
    End Property
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        sArrayD = File.ReadAllLines(sFilePathD, Encoding.Default)
        ' Pads a short file to nine slots (or cuts a longer one), so indexes 0 to 8 always exist;
        ' added slots are Nothing, which equals "" in the checks below.
        ReDim Preserve sArrayD(9 - 1)

        If (sArrayD(0) = "") Then
            TextBox1.Text = 300
        Else
            TextBox1.Text = sArrayD(0)
        End If

        If (sArrayD(1) = "") Then
            TextBox2.Text = 1000
        Else
            TextBox2.Text = sArrayD(1)
        End If

        If (sArrayD(2) = "") Then
            TextBox3.Text = DFLTMINWALLWDTH
        Else
            TextBox3.Text = sArrayD(2)
        End If

        If (sArrayD(3) = "") Then
            RadioButton2.Checked = True
        Else
            ' The text is converted to a number; any value other than 1 selects RadioButton2.
            If (sArrayD(3) = 1) Then
                RadioButton1.Checked = True
            Else
                RadioButton2.Checked = True
            End If
        End If

        If (sArrayD(8) = "") Then
            CheckBox1.Checked = False
        Else
            ' Only the exact text "true", as written on save, checks the box.
            If (sArrayD(8) = "true") Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Cancelflg = 1
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' Counts passed checks; the file is saved only when all four pass.
        Dim iErrflg As Integer
        iErrflg = 0
        Cancelflg = 0

        ' Val reads the leading number, so "120mm" gives 120 and empty text gives 0, which fails
        ' the range.
        If Val(TextBox1.Text) <= 500.00 And Val(TextBox1.Text) >= 50.00 Then
            MaxWallWdth = Val(TextBox1.Text)
            sArrayD(0) = MaxWallWdth
            iErrflg = iErrflg + 1
        Else
            MessageBox.Show("50から500までの数字を入力して下さい。", "入力方法")
            Me.ActiveControl = TextBox1
        End If

        If Val(TextBox2.Text) <= 5000.00 And Val(TextBox2.Text) >= 100.00 Then
            MaxClmnWdth = Val(TextBox2.Text)
            sArrayD(1) = MaxClmnWdth
            iErrflg = iErrflg + 1
        Else
            MessageBox.Show("100から5000までの数字を入力して下さい。", "入力方法")
            Me.ActiveControl = TextBox2
        End If

        If Val(TextBox3.Text) <= 400.00 And Val(TextBox3.Text) >= 10.00 Then
            MinWallWdth = Val(TextBox3.Text)
            sArrayD(2) = MinWallWdth
            iErrflg = iErrflg + 1
        Else
            MessageBox.Show("10から400までの数字を入力して下さい。", "入力方法")
            Me.ActiveControl = TextBox3
        End If

        ' If a field above failed, its module variable still holds its earlier value, so that
        ' value is compared here.
        If MaxWallWdth < MinWallWdth Then
            MessageBox.Show("最大壁厚は最小壁（柱）厚よりも大きくして下さい。", "入力方法")
            Me.ActiveControl = TextBox1
            Me.ActiveControl = TextBox3
        Else
            iErrflg = iErrflg + 1
        End If

        ' The option and checkbox are recorded in sArrayD and AreaFlg even when validation fails
        ' and nothing is saved.
        If RadioButton1.Checked = True Then
            AreaFlg = 1
            sArrayD(3) = 1
        Else
            AreaFlg = 0
            sArrayD(3) = 0
        End If

        If CheckBox1.Checked = True Then
            sArrayD(8) = "true"
        Else
            sArrayD(8) = "false"
        End If

        If iErrflg = 4 Then
            File.WriteAllLines(sFilePathD, sArrayD, Encoding.Default)
            Me.Close()
        End If

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            ' Also runs during load when slot 8 is "true", replacing the loaded TextBox2 value
            ' with TextBox1's.
            TextBox2.Text = TextBox1.Text
        End If
    End Sub
End Class
