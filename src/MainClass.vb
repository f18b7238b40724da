''' <summary>
''' The component's start. The ERP shell, like ExecDLL, creates MODWMSTRANSTRIP.MAINCLASS and calls
''' callobject or callform with a tagged parameter string.
''' </summary>
Public Class MAINCLASS
    Public Function callobject(ByVal m_strpass) As String
        Para2Var(m_strpass)
        InitSetup()
        Return sCompName
    End Function

    Public Function callform(ByVal m_strpass) As Object
        Para2Var(m_strpass)
        InitSetup()
        Dim mForm As New Form
        Dim mCombo As New ComboBox
        mForm.Text = sMenudesc
        mCombo.DisplayMember = "brandesc"
        mCombo.ValueMember = "brancode"
        mCombo.DataSource = dtbranches
        mForm.Controls.Add(mCombo)
        Return mForm
    End Function
End Class
