''' <summary>
''' Edits the settings that the program reads and saves them with My.Settings.Save. The port is
''' read at the next start; the other settings at the next call that reads them.
''' </summary>
Public Class Settings

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        nudPort.Value = My.Settings.Port
        txtPathToExchange.Text = My.Settings.PathToExchange
        txtTCUPathToExchange.Text = My.Settings.TCUPathToExchange
        txtTCUConnectionString.Text = My.Settings.TCUConnectionString
        cmbTCUConnectionType.SelectedIndex = My.Settings.TCUConnectionType
        chkAutomaticallyApproveCustomerOrders.Checked = My.Settings.AutomaticallyApproveCustomerOrders
        ' The working hours are times of day kept as OADate numbers.
        dtpGpsStartTime.Value = Date.FromOADate(My.Settings.GpsStartTime)
        dtpGpsEndTime.Value = Date.FromOADate(My.Settings.GpsEndTime)
        txtBingKey.Text = My.Settings.BingKey
        chkAutoRun.Checked = GetAutoRun()
        txtAdminLogin.Text = My.Settings.AdminLogin
        txtAdminPassword.Text = My.Settings.AdminPassword
    End Sub

    ''' <summary>
    ''' The data-link dialog edits the string; the string of the connection it opens is kept.
    ''' </summary>
    Private Sub btnConnection_Click(sender As Object, e As EventArgs) Handles btnConnection.Click
        Try
            Dim MyConnection As ADODB.Connection = OpenConnectionDialog(txtTCUConnectionString.Text)
            If MyConnection IsNot Nothing Then
                txtTCUConnectionString.Text = MyConnection.ConnectionString
                MyConnection.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        My.Settings.Port = CInt(nudPort.Value)
        My.Settings.PathToExchange = txtPathToExchange.Text
        My.Settings.TCUPathToExchange = txtTCUPathToExchange.Text
        My.Settings.TCUConnectionString = txtTCUConnectionString.Text
        My.Settings.TCUConnectionType = cmbTCUConnectionType.SelectedIndex
        My.Settings.AutomaticallyApproveCustomerOrders = chkAutomaticallyApproveCustomerOrders.Checked
        My.Settings.GpsStartTime = dtpGpsStartTime.Value.TimeOfDay.TotalDays
        My.Settings.GpsEndTime = dtpGpsEndTime.Value.TimeOfDay.TotalDays
        My.Settings.BingKey = txtBingKey.Text
        My.Settings.AdminLogin = txtAdminLogin.Text
        My.Settings.AdminPassword = txtAdminPassword.Text
        My.Settings.Save()
        If chkAutoRun.Checked <> GetAutoRun() Then SetAutoRun(chkAutoRun.Checked)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
