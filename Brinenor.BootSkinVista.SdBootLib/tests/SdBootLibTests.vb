Imports System.Drawing
Imports System.IO

Public Class SdBootLibTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the system temp path, and Dispose deletes it with
    ''' everything in it. xUnit builds a fresh instance for every test, so tests never see each
    ''' other's files.
    ''' </summary>
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    Private Function WriteFile(ByVal name As String, ByVal bytes As Byte()) As String
        Dim filePath = Path.Combine(_folder, name)
        File.WriteAllBytes(filePath, bytes)
        Return filePath
    End Function

    <Fact>
    Public Sub GetHeaderGivesTitleAuthorAndPreview()
        ' Build always draws an 8 by 6 preview whose top-left pixel is red, so the size and colour
        ' checks below test that the image survives the write-then-read round trip.
        Dim skin = SkinFile.Build(Path.Combine(_folder, "aurora.sdboot"), "Aurora", "Jane Doe", New Byte() {1, 2, 3})

        Using header = SdBootLib.GetHeader(skin)
            Assert.Equal("Aurora", header.Title)
            Assert.Equal("Jane Doe", header.Author)
            Assert.Equal(New Size(8, 6), header.PreviewImage.Size)
            Assert.Equal(Color.Red.ToArgb(), CType(header.PreviewImage, Bitmap).GetPixel(0, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub GetHeaderRefusesFilesThatAreNotSkins()
        Dim skin = File.ReadAllBytes(SkinFile.Build(Path.Combine(_folder, "whole.sdboot"), "Title", "Author", New Byte() {1}))
        ' The clone leaves skin unchanged, so the truncated case below still cuts a valid file.
        Dim wrongVersion = CType(skin.Clone(), Byte())
        wrongVersion(3) = 2

        ' Four inputs that must each throw FormatException: an empty file, only the four leading
        ' bytes, a whole file with byte 3 altered, and a file cut off after 30 bytes. Each pass
        ' overwrites the same file name.
        For Each bytes In {New Byte() {}, System.Text.Encoding.ASCII.GetBytes("BSX" & ChrW(1)), wrongVersion, skin.Take(30).ToArray()}
            Dim notSkin = WriteFile("not.sdboot", bytes)
            Assert.Throws(Of FormatException)(Function() SdBootLib.GetHeader(notSkin))
        Next
    End Sub

    <Fact>
    Public Sub HeaderReadsBackWhatItWritesAndStopsWhereThePayloadBegins()
        Dim png As New MemoryStream()
        Using preview As New Bitmap(5, 4)
            preview.Save(png, Imaging.ImageFormat.Png)
        End Using
        Dim stream As New MemoryStream()
        Using written As New BootSkinHeader("Night", "Sam", Image.FromStream(png))
            written.WriteToStream(stream)
            ' The second header is written with Nothing title and author. The read-back below
            ' expects empty strings, so null must round-trip as empty.
            written.Title = Nothing
            written.Author = Nothing
            written.WriteToStream(stream)
        End Using
        ' A marker byte after both headers lets the last assert check that reading stops exactly
        ' at the end of the header.
        stream.WriteByte(&H5A)

        ' Writing left the position at the end, so rewind before reading.
        stream.Seek(0, SeekOrigin.Begin)
        Using read As New BootSkinHeader(), readEmpty As New BootSkinHeader()
            read.ReadFromStream(stream)
            Assert.Equal("Night", read.Title)
            Assert.Equal("Sam", read.Author)
            Assert.Equal(New Size(5, 4), read.PreviewImage.Size)
            readEmpty.ReadFromStream(stream)
            Assert.Equal("", readEmpty.Title)
            Assert.Equal("", readEmpty.Author)
        End Using
        Assert.Equal(&H5A, stream.ReadByte())
    End Sub

    <Fact>
    Public Sub UnPackWimGivesATempFileWithTheWimBytes()
        ' In VB the bound is the upper index, so this holds 100001 bytes. The fixed seed of 7
        ' makes the random content the same on every run.
        Dim wim = New Byte(100000) {}
        Dim random As New Random(7)
        random.NextBytes(wim)
        Dim skin = SkinFile.Build(Path.Combine(_folder, "aurora.sdboot"), "Aurora", "Jane Doe", wim)

        Dim unpacked = SdBootLib.UnPackWim(skin)
        Try
            Assert.Equal(wim, File.ReadAllBytes(unpacked))
        Finally
            File.Delete(unpacked)
        End Try
    End Sub

    <Fact>
    Public Sub UnPackWimRefusesAFileThatIsNotASkin()
        Dim notSkin = WriteFile("notes.sdboot", System.Text.Encoding.ASCII.GetBytes("plain text"))
        Assert.Throws(Of FormatException)(Function() SdBootLib.UnPackWim(notSkin))
    End Sub
End Class
