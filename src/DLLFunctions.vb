' Loads a plug-in assembly by name from the component folder and hands it a tag-delimited
' parameter string. The plug-in either returns a string result or builds a form that is shown
' without blocking.
Imports System.Reflection

Module DLLFunctions
    Public DLLExist As Boolean = False
    Public sDLLErrMessage As String = ""
    Public sDLLNoofErrors As Integer = 0
    ''' <summary>
    ''' Looks for sComponentPath\name.dll. When the file is absent, or the name is blank, the result
    ''' is "". The form path also returns "".
    ''' </summary>
    Public Function ExecDLL(ByVal m_dllname, ByVal m_strpass, ByVal m_type) As String
        sDLLErrMessage = "" : sDLLNoofErrors = 0
        Dim DLLExist As Boolean = False
        Dim dllfile, mResult As String
        mResult = ""
        Dim dllWriteTime As DateTime
        sDLLName = m_dllname
        Dim dllAssembly As Assembly
        Dim dllType As Type
        Dim obj As Object
        Dim bytesAssembDLL As Byte()
        If Len(Trim(sDLLName)) > 0 Then
            If System.IO.File.Exists(sComponentPath & "\" & sDLLName & ".dll") Then
                DLLExist = True
            Else
                DLLExist = False
            End If
        End If
        If DLLExist Then
            dllfile = sComponentPath & "\" & sDLLName & ".dll"
            dllWriteTime = System.IO.File.GetLastWriteTime(sComponentPath & "\" & sDLLName & ".dll")
            ' Appends the DLL's last-write time as a RELDTTM tag in yyyyMMddHHmm form, so a file
            ' written at 14:07 ends in "1407".
            m_strpass = m_strpass & "<RELDTTM>" & Format(dllWriteTime, "yyyyMMddHHmm") & "</RELDTTM>"
            bytesAssembDLL = System.IO.File.ReadAllBytes(dllfile)
            ' Loading from a byte array does not tie the loaded assembly to the file on disk.
            dllAssembly = Assembly.Load(bytesAssembDLL)
            ' Type lookup is case-sensitive, so for a name "abc" the plug-in must declare
            ' "ABC.MAINCLASS". If the type is not found, Nothing is passed to CreateInstance,
            ' which throws.
            dllType = dllAssembly.GetType(UCase(sDLLName & ".MainClass"))
            obj = Activator.CreateInstance(dllType)
            ' Only "OBJECT" calls callobject. Any other type value is treated as a request for a
            ' form.
            If m_type = "OBJECT" Then
                mResult = obj.callobject(m_strpass)
            Else
                Dim DLLform As Object
                DLLform = obj.callform(m_strpass)
                DLLform.ShowInTaskbar = True
                DLLform.Show()
                obj = Nothing
                DLLform = Nothing
            End If
        End If
        Return mResult
    End Function
End Module
