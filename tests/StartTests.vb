''' <summary>
''' Seeds a company, three branches and an O-type user, then drives the component through MAINCLASS
''' directly and through ExecDLL loading a copy of this assembly.
''' </summary>
Public Class StartTests
    Inherits TestDb

    Private Const mUser As String = "<CID>C1</CID><BID>1</BID><UID>u1</UID><MDES>Trips</MDES>"

    Public Sub New()
        ' The trailing space in "Acme " is expected to be trimmed from callobject's result.
        Seed("adcompany (compid, compcode, compname)", {"1", "C1", "Acme "})
        Seed("adbranches (brancode, brandesc, iscancel)", {1, "Karachi", 0}, {2, "Lahore", Nothing}, {3, "Multan", 0})
        Seed("adusers (userid, usertype)", {"u1", "O"})
        ' Links to branches 3 and 2 are live and to 1 cancelled, so the combo lists Lahore and
        ' Multan.
        Seed("aduserbrans (userid, brancode, iscancel)", {"u1", 3, 0}, {"u1", 2, Nothing}, {"u1", 1, 1})
    End Sub

    <Fact>
    Public Sub CallobjectAndCallformStartTheSession()
        Dim mMain As New MAINCLASS
        Assert.Equal("Acme", mMain.callobject(Params(mUser)))
        Using mForm As Form = mMain.callform(Params(mUser))
            ' Showing the form gives the combo a binding context, so its items fill from the
            ' branch table.
            mForm.Show()
            Dim mCombo As ComboBox = mForm.Controls(0)
            Assert.Equal("Trips", mForm.Text)
            Assert.Equal({"Lahore", "Multan"}, mCombo.Items.Cast(Of Object).Select(Function(x) mCombo.GetItemText(x)))
        End Using
    End Sub

    <Fact>
    Public Sub ExecDLLLoadsAComponentFromTheComponentPath()
        Dim mDir = Path.Combine(Path.GetTempPath(), "components" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(mDir)
        File.Copy(GetType(MAINCLASS).Assembly.Location, Path.Combine(mDir, "MODWMSTRANSTRIP.dll"))
        Seed("adsetup (brancode, componentpath)", {1, mDir})
        Para2Var(Params(mUser))
        InitSetup()
        Assert.Equal(mDir, sComponentPath)
        Assert.Equal("Acme", ExecDLL("MODWMSTRANSTRIP", Params(mUser), "OBJECT"))
        ' FORM returns "" and leaves a visible window titled Trips, found below through
        ' Application.OpenForms.
        Assert.Equal("", ExecDLL("MODWMSTRANSTRIP", Params(mUser), "FORM"))
        Dim mForm = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Trips")
        Assert.True(mForm.Visible)
        mForm.Close()
        Assert.Equal("", ExecDLL("NOSUCHCOMPONENT", Params(mUser), "OBJECT"))
        Directory.Delete(mDir, True)
    End Sub
End Class
