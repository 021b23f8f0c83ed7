' Periodically awards points to logged-in players. The two buttons start and stop Timer1. Each
' tick reads the TblCurrentUser rows whose FirstLoginTime is over a minute old and calls
' Insert_Point for each account, which adds TextBox1's amount to that account's Point in a second
' database. Counter counts the lines logged to ListBox1.
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class Form1

    'Global Variable
    Dim Counter As Integer
    Dim con As New SqlConnection
    Dim cmd As New SqlCommand


    ''' <summary>
    ''' Shared with Insert_Point, which logs the current row's strClientID, so it is only usable
    ''' while Timer1_Tick's loop sits on a row.
    ''' </summary>
    Dim rd As SqlDataReader

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Set on every click, even if already running; CInt throws when TextBox2 is not numeric,
        ' before anything else changes.
        Timer1.Interval = CInt(TextBox2.Text)

        If Timer1.Enabled = False Then
            Counter = Counter + 1
            ListBox1.Items.Add("Timer started !")
            Timer1.Start()
            Button1.ForeColor = Color.Green
        Else
            Counter = Counter + 1
            ListBox1.Items.Add("Timer already started, Please stop first !")
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Timer1.Enabled = True Then
            Timer1.Stop()
            Counter = Counter + 1
            Button1.ForeColor = Color.Black
            ListBox1.Items.Add("Timer stoped !")
        Else
            Counter = Counter + 1
            ListBox1.Items.Add("Timer already stop !")
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        '######################################################################################

        If Counter > 30 Then
            Counter = 0
            ListBox1.Items.Clear()
        End If

        '######################################################################################

        con.ConnectionString = "Data Source=(local);Initial Catalog=Pay_gamemyth;Persist Security Info=True;Integrated Security=true;"
        cmd.Connection = con
        con.Open()
        Try


            cmd.CommandText = "SELECT * FROM  TblCurrentUser WHERE FirstLoginTime < DATEADD(MINUTE, -1, GETDATE())"
            rd = cmd.ExecuteReader


            ' Rows are re-selected every tick, so a user still listed gains points again each
            ' interval.
            While rd.Read = True

                Insert_Point(rd.Item("strClientID").ToString)

            End While

        Finally
            ' Closing the connection also closes rd. It must be closed before the next tick, even
            ' when this one fails, because ConnectionString can only be set on a closed connection.
            con.Close()
        End Try


    End Sub


    Sub Insert_Point(ByVal account As String)

        ' Local variables shadow the fields, so the update runs on its own connection while the
        ' outer reader stays open.
        Dim con As New SqlConnection
        Dim cmd As New SqlCommand

        con.ConnectionString = "Data Source=(local);Initial Catalog=youxiuser;Persist Security Info=True;Integrated Security=true;"
        cmd.Connection = con
        con.Open()
        Try

            cmd.CommandText = "UPDATE usertbl SET Point = Point + @point WHERE account = @account"
            cmd.Parameters.AddWithValue("@point", TextBox1.Text)
            cmd.Parameters.AddWithValue("@account", account)


            ' Counter and the log change only when some row matched the account.
            If cmd.ExecuteNonQuery > 0 Then
                Counter = Counter + 1
                ListBox1.Items.Add("Insert point success to account : " & rd.Item("strClientID").ToString)
            End If

        Finally
            con.Close()
        End Try

    End Sub


End Class
