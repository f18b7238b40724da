Module CommModule
    ''' <summary>
    ''' Returns the text between the first start tag and the next end tag, or "" when either tag is
    ''' missing.
    ''' </summary>
    Public Function GetElement(ByVal m_string, ByVal m_starttag, ByVal m_endtag) As String
        Dim mStart, mEnd As Integer
        mStart = InStr(m_string & "", m_starttag)
        If mStart <= 0 Then Return ""
        mStart = mStart + Len(m_starttag)
        mEnd = InStr(mStart, m_string & "", m_endtag)
        If mEnd <= 0 Then Return ""
        Return Mid(m_string, mStart, mEnd - mStart)
    End Function
End Module
