''' <summary>
''' Does the ERP shell's part: Host.exe "PARAMETERS" [OBJECT]. With OBJECT it prints callobject's
''' result, otherwise it runs callform's window.
''' </summary>
Module Program
    Sub Main(ByVal m_args As String())
        Dim mComponent As New MODWMSTRANSTRIP.MAINCLASS
        If m_args.Length > 1 AndAlso m_args(1) = "OBJECT" Then
            Console.WriteLine(mComponent.callobject(m_args(0)))
        Else
            Application.Run(mComponent.callform(m_args(0)))
        End If
    End Sub
End Module
