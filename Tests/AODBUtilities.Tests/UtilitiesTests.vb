' xUnit tests for ctree.RDBInterface.SplitImages, Misc.CheckBit and the Lookup name tables. The
' image test writes Entry records into a fresh temp folder, splits them there and compares the
' output files byte for byte; the other tests share no state.
Imports System.IO
Imports Xunit

Public Class UtilitiesTests

    ''' <summary>
    ''' Builds one archive record: four filler bytes of 9, the ident as a little-endian Int32, a
    ''' length field, twelve zero bytes, then the image.
    ''' </summary>
    Private Shared Function Entry(ByVal ident As Integer, ByVal image As Byte()) As Byte()
        Dim stream As New MemoryStream
        Dim writer As New BinaryWriter(stream)
        writer.Write(New Byte() {9, 9, 9, 9})
        writer.Write(ident)
        ' The length counts the twelve zero bytes plus the image, so the 14-byte JPEG gives 26.
        writer.Write(image.Length + 12)
        writer.Write(New Byte(11) {})
        writer.Write(image)
        writer.Flush()
        Return stream.ToArray()
    End Function

    <Fact>
    Public Sub SplitImages_WritesEachEntryByItsIdent_AsJfifOrPng()
        ' The trailing separator is needed because the file paths below are built by plain string
        ' concatenation.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(folder)
        Dim jpeg As Byte() = {&HFF, &HD8, &HFF, &HE0, 0, 16, AscW("J"c), AscW("F"c), AscW("I"c), AscW("F"c), 0, 1, 2, 3}
        Dim png As Byte() = {&H89, AscW("P"c), AscW("N"c), AscW("G"c), 13, 10, 26, 10, 0, 0, 0, 13, 7}
        Dim input As New MemoryStream
        input.Write(Entry(101, jpeg), 0, Entry(101, jpeg).Length)
        input.Write(Entry(202, png), 0, Entry(202, png).Length)
        File.WriteAllBytes(folder & "images.bin", input.ToArray())

        Call New ctree.RDBInterface().SplitImages(folder & "images.bin", folder)

        Assert.Equal(jpeg, File.ReadAllBytes(folder & "101.jfif"))
        Assert.Equal(png, File.ReadAllBytes(folder & "202.png"))
        ' Three files means the input plus exactly one output per record.
        Assert.Equal(3, Directory.GetFiles(folder).Length)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CheckBit_TellsWhetherABitIsSet_UpToBit31()
        Dim misc As New Misc
        ' 5 is binary 101, so bits 0 and 2 are set and bit 1 is not.
        Assert.True(misc.CheckBit(5, 0))
        Assert.False(misc.CheckBit(5, 1))
        Assert.True(misc.CheckBit(5, 2))
        ' Unsuffixed &H80000000 is the Integer -2147483648, whose only set bit is bit 31.
        Assert.True(misc.CheckBit(&H80000000, 31))
        Assert.False(misc.CheckBit(&H7FFFFFFFL, 31))
        ' Although -1 has every bit set, a position past 31 still reports False.
        Assert.False(misc.CheckBit(-1, 32))
    End Sub

    <Fact>
    Public Sub Lookup_FindsTheAttributesThePagesAskFor_ByNameAndNumber()
        Dim lookup As New Lookup
        Dim names As String() = {"Profession", "Breed", "Side", "VisualProfession", "MaxHealth", "MaxNanoEnergy", "Strength", "Agility", "Stamina", "Intelligence", "Sense", "Psychic"}
        Dim numbers As Integer() = {60, 4, 33, 368, 1, 221, 16, 17, 18, 19, 20, 21}
        For i As Integer = 0 To names.Length - 1
            Assert.Equal(numbers(i), lookup.AttributeNum(names(i)))
            Assert.Equal(names(i), lookup.AttributeName(numbers(i)))
        Next
        ' Level maps one way only: its number resolves to the name, but the name gives -1.
        Assert.Equal(-1, lookup.AttributeNum("Level"))
        Assert.Equal("Level", lookup.AttributeName(54))
        ' A number with no name falls back to "Attr_" plus the number, as OpName does with "Op_".
        Assert.Equal("Attr_40", lookup.AttributeName(40))
    End Sub

    <Fact>
    Public Sub Lookup_NamesValuesAndOperators_AsTheTooltipsShowThem()
        Dim lookup As New Lookup
        Assert.Equal("Doctor", lookup.AttributeValue(60, 10))
        Assert.Equal("Nano-Technician", lookup.AttributeValue(368, 11))
        Assert.Equal("Nanomage", lookup.AttributeValue(4, 3))
        Assert.Equal("Omni", lookup.AttributeValue(33, 2))
        ' Values with no name, such as breed 9 or attribute 152, come back as their digits.
        Assert.Equal("9", lookup.AttributeValue(4, 9))
        Assert.Equal("Pistol", lookup.AttributeValue(339, 112))
        Assert.Equal("PVP, Moving", lookup.AttributeValue(224, 5))
        Assert.Equal("250", lookup.AttributeValue(152, 250))
        Assert.Equal("Greater Than", lookup.OpName(2))
        Assert.Equal("Not Equal To", lookup.OpName(24))
        Assert.Equal("Op_80", lookup.OpName(80))
    End Sub

End Class
