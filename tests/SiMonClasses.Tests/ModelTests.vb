Imports System.Text

Public Class ModelTests

    <Fact>
    Public Sub SetPassword_StoresASaltedHashThatOnlyThePasswordMatches()
        Dim user As New clsUser With {.Benutzername = "anna"}
        user.SetPassword("secret")
        ' Recomputes the hash with the salt, iteration count and length stored on the user, so a
        ' match proves the stored hash came from that password.
        Dim hashOf = Function(password As String) SiMonUserCrypt.GenerateHash(Encoding.UTF8.GetBytes(password), user.HashSalt, user.HashIterations, clsUser.BasicHashLength)

        Assert.Equal(hashOf("secret"), user.PasswortHash)
        ' The hash is case-sensitive: "Secret" gives a different hash.
        Assert.NotEqual(hashOf("Secret"), user.PasswortHash)
        Assert.Equal(String.Join(" ", user.PasswortHash), user.Passwort)
        Dim firstSalt = user.HashSalt
        user.SetPassword("secret")
        ' Each SetPassword call draws a new salt, even for the same password.
        Assert.NotEqual(firstSalt, user.HashSalt)

        ' The second argument limits the characters used, so with "ab" every character is a or b.
        Dim random = GenerateRandomPassword(12, "ab")
        Assert.Equal(12, random.Length)
        Assert.True(random.All(Function(c) c = "a"c OrElse c = "b"c))
        ' The fixed seed makes this 500-character check repeatable from run to run.
        Assert.Contains("V", GenerateRandomPassword(500, RngObj:=New Random(1)))
    End Sub

    <Fact>
    Public Sub DataKonfig_KeepsTypedValueTrendAndStats()
        Dim dk As New clsDataKonfig With {.sName = "Temp", .valuetyp = clsDataKonfig.DataKonfigTyp._Integer, .TimeperiodHistory = 3}
        Dim stamp As New Date(2024, 1, 1)
        ' Three values one minute apart, with TimeperiodHistory 3 keeping all of them. The last is
        ' 5 and the one before is 7, so course is -1 because the value fell. The median of 3, 5, 7
        ' is 5, with a maximum of 7 and a minimum of 3.
        For Each value In {"3", "7", "5"}
            dk.SetLastValueBasedOnValueType(value)
            dk.SetLastValueUpdate(stamp)
            stamp = stamp.AddMinutes(1)
        Next

        Assert.Equal(5L, dk.lastvalueint)
        Assert.Equal("7", dk.BeforeLastValue)
        Assert.Equal(-1, dk.course)
        Assert.Equal(5.0, dk.Median)
        Assert.Equal(7.0, dk.TimeperiodMaxValue)
        Assert.Equal(3.0, dk.TimeperiodMinValue)
        Assert.True(dk.IsNumericDK())
        Assert.True(dk.HasValueCorrectFormat("12"))
        Assert.False(dk.HasValueCorrectFormat("twelve"))

        Dim numeric As New clsDataKonfig With {.valuetyp = clsDataKonfig.DataKonfigTyp._Numeric}
        ' The serialised text "1,5" uses a comma as decimal separator and is still read as 1.5.
        numeric.SerialisationLastValue = "1,5"
        Assert.Equal(1.5, numeric.LastValue2Double)

        ' Fallback settings do not stop a string data point from storing plain text.
        Dim text As New clsDataKonfig With {.valuetyp = clsDataKonfig.DataKonfigTyp._String, .FallBackWert = 0, .FallBackZeit = 30}
        text.SetLastValueBasedOnValueType("open")
        Assert.Equal("open", text.LastValue)
    End Sub

    <Fact>
    Public Sub ShallowEquals_ReportsOnlyTheChangedProperty()
        Dim a As New clsUser With {.Benutzername = "anna", .startupSchema = "Main"}
        Dim b As New clsUser With {.Benutzername = "anna", .startupSchema = "Other"}

        Dim result = a.ShallowEquals(b)
        ' IsT1 means a difference was found, and UnequalProperties names only the property that
        ' differs; IsT0 means everything compared equal.
        Assert.True(result.IsT1)
        Assert.Equal({"startupSchema"}, result.AsT1.UnequalProperties.Select(Function(p) p.Name))
        b.startupSchema = "Main"
        Assert.True(a.ShallowEquals(b).IsT0)
    End Sub

End Class
