''' <summary>
''' Form for choosing asset types: clicking initialiseModel copies all four checkbox states into the
''' shared SimPara.Instance settings, then closes the form with DialogResult.OK.
''' </summary>
Public Class AssetTypeSelect
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub initialiseModel_Click(sender As Object, e As EventArgs) Handles initialiseModel.Click

        SimPara.Instance.SelectABS = CheckBox_ABS.Checked
        SimPara.Instance.SelectLCorp = CheckBox_LCorp.Checked
        SimPara.Instance.SelectSMECorp = CheckBox_SMECorp.Checked
        SimPara.Instance.SelectPF = CheckBox_PF.Checked


        ' Callers can test for OK; closing the form any other way leaves the SimPara settings
        ' unchanged.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub CheckBox_PF_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_PF.CheckedChanged

    End Sub

    Private Sub CheckBox_LCorp_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_LCorp.CheckedChanged

    End Sub
End Class
